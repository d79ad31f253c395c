' Streams decoded 32-bit float samples from an audio file into the data flow through a BASS stream
' handle. Init opens the handle, reads rate and channel count, sizes two alternating buffers by
' the file-to-engine rate ratio and seeks. Seek sets the read position, which may be negative for
' leading silence, and Start must follow before requests return data. Each request reads into the
' buffer not handed out last time, keeping the previous one for overlap reuse, and pads short or
' failed reads with zeros.
Imports System.IO
Imports System.Runtime.InteropServices
Imports AudioEngine.Bass

Public Class FileInput
    Inherits DataFlow_ParentClass

    Public FilePath As String
    Private wHandle As Integer
    Dim SampleSize As Integer = 4   '32 BITS source
    ''' <summary>
    ''' Ratio of file rate to engine rate, e.g. 44100 / 48000 = 0.91875; 1 when the engine rate is
    ''' given as -1.
    ''' </summary>
    Dim SampleRateFactor As Double
    Dim info As BassModule.BASS_CHANNELINFO
    Private wInitialized As Boolean

    ReadOnly Property Initialized() As Boolean
        Get
            Return wInitialized
        End Get
    End Property

    ''' <summary>
    ''' Length in engine-rate frames; -1 until Init succeeds and again after a full Free.
    ''' </summary>
    Private wfilelength As Long = -1
    ReadOnly Property FileLength() As Long
        Get
            Return wfilelength
        End Get
    End Property

    Private RequestDataCalled As Boolean
    Private Buffer1() As Single
    Private Buffer2() As Single
    Private wBufferI As Integer
    Private LastRequestedTotalSamples As Integer
    ''' <summary>
    ''' Byte position the reader expects; negative after a seek before the file start, counting up
    ''' through the silent lead-in.
    ''' </summary>
    Private LastReadPositionBYTES As Long


    ''' <summary>
    ''' Shared, so the error box is shown at most once across all instances.
    ''' </summary>
    Private Shared requestData_ExceptionMsgDisplayed As Boolean = False
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        Try
            ' Despite the name this is a byte count: 512 stereo frames are 4096 bytes before
            ' util_GetAlignedLength32.
            Dim RequestSamples As Integer = AudioDataConversion.util_GetAlignedLength32(RequestedSamples * SampleSize * TotalChannels)

            If Started = False Then
                Return RequestDataResult.StartNotCalled
            End If

            ' A second pull for the same position returns the Buffer already published, so several
            ' consumers share one read.
            If SampleNumber = LastRequestedSample And RequestDataCalled Then
                Return RequestDataResult.Valid
            End If

            Dim CurBuffer() As Single
            Dim PrevBuffer() As Single
            If wBufferI = 0 Then
                CurBuffer = Buffer1
                PrevBuffer = Buffer2
            Else
                CurBuffer = Buffer2
                PrevBuffer = Buffer1
            End If

            'read more samples than buffer len!!  -> resize
            If RequestSamples > CurBuffer.Count * 4 Then
                ' Grows the target to hold the requested bytes as floats and stores it back in its
                ' slot.
                ReDim CurBuffer(RequestSamples / 4 - 1)
                If wBufferI = 0 Then Buffer1 = CurBuffer Else Buffer2 = CurBuffer
            End If

            Dim CalcBytes2Ignore As Integer = 0

            'calc position in bytes to read
            Dim CalcPosBytes As Long = 0
            ' Seek left the position before the file start, so part or all of this request is
            ' silence.
            If LastReadPositionBYTES < 0 Then
                ' The whole request lies before the file: zeros are handed out and the lead-in
                ' moves forward without reading.
                If LastReadPositionBYTES + RequestSamples <= 0 Then
                    'skip buffer, still inside fade in zone
                    LastReadPositionBYTES += RequestSamples
                    Buffer = CurBuffer
                    Array.Clear(CurBuffer, 0, CurBuffer.Count)

                    Return RequestDataResult.Valid
                Else
                    ' Bytes of this request at or after the file start; position -1024 with 4096
                    ' requested bytes leaves 3072 to read. Setting CalcPosBytes to SampleNumber
                    ' makes the position computed below zero.
                    CalcBytes2Ignore = RequestSamples + LastReadPositionBYTES
                    LastReadPositionBYTES = 0
                    CalcPosBytes = SampleNumber
                End If
            End If
            CalcPosBytes = AudioDataConversion.util_GetAlignedLength32((SampleNumber - CalcPosBytes) * SampleSize * TotalChannels)

            Dim ReadBufferFromFile As Integer

            Dim CurPlayingPosBytes As Long = BassModule.BASS_ChannelGetPosition(wHandle, 0)

            'read data
            ReadBufferFromFile = 0
            Dim ReadOffsetFloats As Integer = 0
            ' With resampling, consecutive requests can overlap, and the overlap is copied from
            ' the previous buffer instead of read again.
            If RequestDataCalled And SampleRateFactor <> 1 Then    'check if requested data was already read
                ' Negative when the request starts inside the previous one: previous 512 frames at
                ' 1000 and now 1400 give -112, i.e. 112 overlapping frames.
                Dim SamplesDelta As Integer = SampleNumber - (LastRequestedSample + LastRequestedTotalSamples)
                If SamplesDelta < 0 Then
                    SamplesDelta = Math.Abs(SamplesDelta)
                    If SamplesDelta <= LastRequestedTotalSamples Then
                        ' For that example the copy starts at float (512 - 112) * 2 = 800 and
                        ' moves 224 floats.
                        Dim PrevBufferCurOffset As Integer = (LastRequestedTotalSamples - SamplesDelta) * TotalChannels
                        Dim CopyBufferSamples As Integer = SamplesDelta * TotalChannels - 1
                        For i As Integer = 0 To CopyBufferSamples
                            CurBuffer(i) = PrevBuffer(PrevBufferCurOffset + i)
                        Next

                        ' Pinned so the native read can write through a raw pointer just past the
                        ' copied floats without the array moving; freed right after.
                        Dim pr As GCHandle = GCHandle.Alloc(CurBuffer, GCHandleType.Pinned)
                        Dim pb As IntPtr = pr.AddrOfPinnedObject
                        Dim PB2 As New IntPtr(pb.ToInt64 + SamplesDelta * SampleSize * TotalChannels)

                        'read data from samples to align to 128 bytes
                        RequestSamples -= (SamplesDelta * SampleSize * TotalChannels)
                        ReadOffsetFloats = SamplesDelta * TotalChannels

                        ReadBufferFromFile = BassModule.BASS_ChannelGetData(wHandle, PB2, RequestSamples)
                        pr.Free()
                        GoTo READOK
                    End If
                End If
            End If

            If CalcBytes2Ignore > 0 Then
                ' Reads the real data to the front, then shifts it right and zero-fills the gap:
                ' for 512 stereo frames with 3072 bytes read, 256 zero floats precede the 768 read
                ' ones.
                ReadBufferFromFile = BassModule.BASS_ChannelGetData(wHandle, CurBuffer, CalcBytes2Ignore)
                Dim CalcSamples As Integer = (RequestedSamples - (CalcBytes2Ignore \ (SampleSize * TotalChannels))) * TotalChannels
                Dim ReadSamples As Integer = ReadBufferFromFile \ SampleSize
                For i As Integer = ReadSamples - 1 To 0 Step -1
                    CurBuffer(i + CalcSamples) = CurBuffer(i)
                Next
                Array.Clear(CurBuffer, 0, CalcSamples)
                GoTo READEND
            End If

            If CurPlayingPosBytes <> CalcPosBytes Then
                ' A failed seek counts as zero bytes read, so the whole buffer is cleared below.
                If BassModule.BASS_ChannelSetPosition(wHandle, CalcPosBytes, 0) = 0 Then
                    ReadBufferFromFile = 0
                    GoTo READERR
                End If
            End If

            ReadBufferFromFile = BassModule.BASS_ChannelGetData(wHandle, CurBuffer, RequestSamples)

READOK:
            ' -1 is the BASS failure result, and the buffer becomes silence.
            If ReadBufferFromFile = -1 Then
                Array.Clear(CurBuffer, 0, CurBuffer.Count)
                GoTo READEND
            End If

            LastReadPositionBYTES += ReadBufferFromFile

            If ReadBufferFromFile >= RequestSamples Then GoTo READEND

READERR:
            Dim BufferLen As Integer = CurBuffer.GetUpperBound(0) + 1
            Dim ValidSamples As Integer = ReadOffsetFloats + ReadBufferFromFile \ SampleSize

            ' Clears everything after the valid floats: a 2048-byte read with no overlap keeps
            ' floats 0 to 511 and zeroes the rest.
            Array.Clear(CurBuffer, ValidSamples, BufferLen - ValidSamples)

READEND:
            Buffer = CurBuffer
            ' Toggles between 0 and 1: Not 0 is -1 and -1 And 1 is 1; Not 1 is -2 and -2 And 1 is
            ' 0.
            wBufferI = (Not wBufferI) And 1
            LastRequestedSample = SampleNumber
            LastRequestedTotalSamples = RequestedSamples
            RequestDataCalled = True

        Catch ex As Exception
            If requestData_ExceptionMsgDisplayed = False Then
                requestData_ExceptionMsgDisplayed = True
                MsgBox("Error: " & ex.Message & vbCrLf & "Stack: " & ex.StackTrace)
            End If
            Return RequestDataResult.False

        End Try

        Return RequestDataResult.Valid
    End Function


    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ErrorString = ""
        If wHandle = 0 Then
            wHandle = BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, &H220100)
        End If
        If wHandle Then
            BassModule.BASS_ChannelGetInfo(wHandle, info)
            DataInfo.BitsPerSamples = 32
            DataInfo.SampleDataMode = SampleDataMode_Enum.Float
            DataInfo.SampleRate = info.freq
            DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Interleave
            TotalChannels = info.chans
            If info.chans > 2 Then
                Me.Stop()
                ErrorString = "Only mono and stereo sources are supported"
                Return False
            End If
            If info.chans = 1 Then
                DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
            End If

            If EngineSampleRate = -1 Then
                SampleRateFactor = 1
            Else
                SampleRateFactor = info.freq / CDbl(EngineSampleRate)
            End If
            ' Sized in source frames: 512 engine frames at ratio 0.91875 round to 470, and 2
            ' channels give 940 floats.
            ReDim Buffer1(Math.Round(Math.Round(BufferSize_Samples * SampleRateFactor) * info.chans - 1))
            ReDim Buffer2(Math.Round(Math.Round(BufferSize_Samples * SampleRateFactor) * info.chans - 1))

            BassModule.BASS_ChannelSetAttribute(wHandle, 2, 1.0)
            ' Byte length divided by bytes per frame and then by the rate ratio gives engine-rate
            ' frames.
            wfilelength = CLng(BassModule.BASS_ChannelGetLength(wHandle, 0) / (4 * info.chans) / SampleRateFactor)
            Seek(StartSampleN)
            wInitialized = True
            Return True
        Else
            ErrorString = "Error loading file: " & FilePath
            Return False
        End If
    End Function

    Public Sub Seek(ByVal SampleN As Long)
        If wHandle Then
            Dim PosBytes As Long = SampleN * SampleSize * TotalChannels

            PosBytes = AudioDataConversion.util_GetAlignedLength32(PosBytes)

            LastReadPositionBYTES = PosBytes

            BassModule.BASS_ChannelSetPosition(wHandle, PosBytes, 0)


            ' For a negative position the stream is placed at 0, while LastReadPositionBYTES stays
            ' negative to drive the silent lead-in.
            If PosBytes < 0 Then
                BassModule.BASS_ChannelSetPosition(wHandle, 0, 0)
            End If

            ' Forgets previous reads so the next request neither returns early nor reuses the old
            ' buffer.
            LastRequestedSample = -1
            wBufferI = 0
            RequestDataCalled = False
        End If
    End Sub

    Public Overrides Function Start() As Boolean
        If Started = False Then
            If wHandle Then
                Started = True
                LastRequestedSample = -1
                wBufferI = 0
                RequestDataCalled = False
                Return True
            Else
                ErrorString = "File handle is null"
            End If
        Else
            ErrorString = "Start already called"
        End If
        Return False
    End Function


    Public Overrides Function [Stop]() As Boolean
        Started = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        wInitialized = False
        ' A temporary release keeps the handle and length, and Init reuses the open stream because
        ' wHandle is not 0.
        If TemporaryRelease = False Then
            BassModule.BASS_StreamFree(wHandle)
            wfilelength = -1
            wHandle = 0
        End If
        Return True
    End Function

    Sub New()
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.HardDisk_File
        Me.ObjectID = AE.IDCounter

    End Sub

End Class
