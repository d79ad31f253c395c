' Opens a 16-bit stereo 44100 Hz wave file, checks its header, and hands out its audio data in
' chunks of interleaved Int16 samples. The constructor reads a fixed 44-byte header straight into
' a packed structure, which also leaves the stream positioned at the first data byte.
' DataEndPosition then marks where the data chunk ends. ReadData and EndReached both work from the
' stream position, so callers read chunks until EndReached turns True, then Dispose closes the
' file.
Imports System.IO
Imports System.Runtime.InteropServices

Public Class WaveFileReader
    Implements IDisposable

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi, Pack:=1)> _
    Private Structure WAVEFILEFORMAT
        Dim lRiff As UInteger
        Dim lFileSize As UInteger
        Dim lWaveTag As UInteger
        Dim lFormatTag As UInteger
        Dim lFmtChunkSize As UInteger
        Dim wCompFormatTag As UShort
        Dim nChannels As UShort
        Dim nSamplesPerSec As UInteger
        Dim nAvgBytesPerSec As Integer
        Dim nBlockAlign As UShort
        Dim wBitsPerSample As UShort
        Dim lDataTag As UInteger
        Dim lDataLengthBYTES As UInteger
    End Structure

    Private Structure WAVEFORMATEX
        Dim wCompFormatTag As Short
        Dim nChannels As Short
        Dim nSamplesPerSec As Integer
        Dim nAvgBytesPerSec As Integer
        Dim nBlockAlign As Short
        Dim wBitsPerSample As Short
        Dim cbSize As Short
    End Structure
    ''' <summary>
    ''' The four tags are compared as raw 32-bit values read from the header.
    ''' </summary>
    Const Check_lRiffValue As UInteger = 1179011410 ' RIFF
    Const Check_lWaveValue As UInteger = 1163280727 '"WAVE"
    Const Check_lFormatTag As UInteger = 544501094 '"fmt " (end with space)
    Const Check_lDataTag As UInteger = 1635017060 '"data"

    Private fileHeader As WAVEFILEFORMAT
    Private wStream As FileStream
    Private DataEndPosition As UInteger

    ''' <summary>
    ''' Throws rather than returning False on the failures it checks: a file-open error is rethrown,
    ''' and a bad tag or unsupported format closes the stream before raising an Exception.
    ''' </summary>
    Private Function LoadFile(ByVal filepath As String) As Boolean

        Try
            wStream = New FileStream(filepath, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            Throw ex
        End Try

        Dim nWFXSize As Integer = Runtime.InteropServices.Marshal.SizeOf(fileHeader)
        Dim Buffer(nWFXSize) As Byte
        wStream.Read(Buffer, 0, nWFXSize)

        'Get structure from Buffer
        Dim pinnedHandle As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
        'with interop, changing the structure contents will change the buffer contents
        Dim addrHandle As IntPtr = pinnedHandle.AddrOfPinnedObject
        ' Copies the pinned bytes into fileHeader; the handle is freed right after so the buffer
        ' does not stay pinned.
        fileHeader = Runtime.InteropServices.Marshal.PtrToStructure(addrHandle, GetType(WAVEFILEFORMAT))
        pinnedHandle.Free()


        'Check file coherency
        If Not (fileHeader.lRiff = Check_lRiffValue AndAlso _
            fileHeader.lWaveTag = Check_lWaveValue AndAlso _
            fileHeader.lFormatTag = Check_lFormatTag AndAlso _
            fileHeader.lDataTag = Check_lDataTag) Then
            wStream.Close()
            Throw New Exception("Invalid Wave file format")
        End If

        'Check specific format: stereo 44.1 Khz 16 bits 
        If fileHeader.nChannels <> 2 OrElse _
            fileHeader.wBitsPerSample <> 16 OrElse _
            fileHeader.nSamplesPerSec <> 44100 _
        Then
            wStream.Close()
            Throw New Exception("Invalid audio format, should be: Stereo 44100 KHz 16 bits")
        End If

        ' After the header read the stream sits at the first data byte, so this is the absolute
        ' offset just past the audio data; e.g. 176400 data bytes give 176444.
        DataEndPosition = CUInt(wStream.Position + fileHeader.lDataLengthBYTES)

        Return True
    End Function

    Public ReadOnly Property TotalSamples() As UInteger
        Get
            ' Counts stereo frames of 4 bytes each (two 16-bit channels), so 176400 bytes is 44100
            ' frames, one second.
            Return fileHeader.lDataLengthBYTES \ 4
        End Get
    End Property
    ''' <summary>
    ''' TotalSamples here means stereo frames; the result holds twice as many Int16 values, left and
    ''' right interleaved.
    ''' </summary>
    Public Function ReadData(ByVal TotalSamples As Integer) As Int16()
        Dim BytesToRead As Integer = TotalSamples * 4  'stereo * 16bits 
        Dim dataBuffer(BytesToRead - 1) As Byte

        If DataEndPosition - wStream.Position >= BytesToRead Then
            wStream.Read(dataBuffer, 0, BytesToRead)
        Else
            ' Near the end only the bytes left in the data chunk are read; the rest of the buffer
            ' stays zero, so the last chunk is padded with silence.
            Dim Available As Integer = CInt(DataEndPosition - wStream.Position)
            If Available > 0 Then
                wStream.Read(dataBuffer, 0, Available)
            End If
        End If

        Dim Output(TotalSamples * 2 - 1) As Int16
        ' Bytes are copied as they are, so each Int16 takes the host byte order, which matches the
        ' little-endian wave data on little-endian machines.
        Buffer.BlockCopy(dataBuffer, 0, Output, 0, BytesToRead)

        Return Output
    End Function
    Public ReadOnly Property EndReached() As Boolean
        Get
            ' True once the stream has reached or passed the end of the data chunk.
            If wStream.Position >= DataEndPosition Then Return True Else Return False
        End Get
    End Property

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' The stream is only closed on an explicit Dispose; the flag is set either way, so
            ' later calls do nothing.
            If disposing Then
                wStream.Close()
                wStream.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Any LoadFile exception propagates out of the constructor, so a reader that is successfully
    ''' built always has a validated header and an open stream.
    ''' </summary>
    Public Sub New(ByVal filepath As String)
        If Not LoadFile(filepath) Then
            If wStream IsNot Nothing Then
                wStream.Close()
                wStream.Dispose()
            End If
        End If
    End Sub

End Class
