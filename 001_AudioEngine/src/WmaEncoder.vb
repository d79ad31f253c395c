Imports System.Windows.Forms
Imports System.IO
Imports System.Runtime.InteropServices
Imports AudioEngine.Bass.BassModule
Imports AudioEngine.Bass.bassWMA

''' <summary>
''' Call OpenFiles once, then call Encode repeatedly until it returns True.
''' </summary>
Public Class WmaEncoder

    Public Enum BitrateEnum As Integer
        kbps128 = 128000
        kbps160 = 160000
        kbps192 = 192000
        kbps256 = 256000
    End Enum

    Public BitRate As BitrateEnum = BitrateEnum.kbps192
    Public SourceWAVE_File As String, OutputWMA_File As String, errorString As String
    Private wavStream As Integer, wmaStream As Integer
    Private DataPtr As IntPtr = Nothing
    Private BufferSize As Integer

    Public Function OpenFiles() As Boolean
        ' Open source WAV
        wavStream = BASS_StreamCreateFile(False, SourceWAVE_File, 0, 0, &H200100)
        ' A stream handle of 0 means BASS could not open the file.
        If wavStream = False Then
            errorString = "Error opening input file"
            If File.Exists(SourceWAVE_File) = False Then errorString &= vbCrLf & "File does not exist"
            Return False
        End If
        ' Check if source is MONO or STEREO
        Dim Info As BASS_CHANNELINFO
        BASS_ChannelGetInfo(wavStream, Info)
        ' Mono and stereo are accepted; anything wider is refused before an output file is
        ' created.
        If Info.chans > 2 Then
            ' Source has more than 2 channels -> exit
            errorString = "Input file has more than 2 channels"
            Return False
        End If
        ' Open output WMA file with the same sample rate & channels as input
        wmaStream = BASS_WMA_EncodeOpenFile(Info.freq, Info.chans, 256, BitRate, OutputWMA_File)
        If wmaStream = False Then
            ' Error creating output file, free stream & exit
            errorString = "Error creating output file"
            If BASS_ErrorGetCode = 37 Then
                errorString &= vbCrLf & "Input file format not support by encoder"
            End If
            ' On failure nothing stays open, so the caller has no cleanup to do.
            BASS_StreamFree(wavStream)
            Return False
        End If
        ' Allocate buffer to be used during encoding
        If DataPtr <> Nothing Then
            Marshal.FreeHGlobal(DataPtr)
            DataPtr = Nothing
        End If
        ' Four bytes per sample per channel, e.g. 44100 Hz stereo gives 44100 * 2 * 4 = 352800
        ' bytes per read.
        BufferSize = Info.freq * Info.chans * 4
        DataPtr = Marshal.AllocHGlobal(BufferSize)
        Return True
    End Function

    ''' <summary>
    ''' Each call encodes one buffer; CurPercentage runs 0 to 1, and True means both streams are
    ''' closed.
    ''' </summary>
    Public Function Encode(ByRef CurPercentage As Double) As Boolean
        Dim Pos As Integer, Length As Integer
        ' Read as much required from WAV as possible
        Dim Bytes As Integer = BASS_ChannelGetData(wavStream, DataPtr, BufferSize)
        ' Check for end of WAV file reached
        If Bytes = -1 Then
            ' Close output WMA and free stream
            BASS_WMA_EncodeClose(wmaStream)
            BASS_StreamFree(wavStream)
            CurPercentage = 1.0
            Return True
        End If
        ' Encode data
        BASS_WMA_EncodeWrite(wmaStream, DataPtr, Bytes)
        ' Position and length are both in bytes, so their ratio is the fraction done.
        Pos = CInt(BASS_ChannelGetPosition(wavStream, 0))
        Length = CInt(BASS_ChannelGetLength(wavStream, 0))
        CurPercentage = Pos / Length
        Return False
    End Function

    ''' <summary>
    ''' Ends an unfinished encoding: both streams are closed, as at the end of the input.
    ''' </summary>
    Public Sub Abort()
        BASS_WMA_EncodeClose(wmaStream)
        BASS_StreamFree(wavStream)
    End Sub
End Class
