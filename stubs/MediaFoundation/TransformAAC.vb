' Stand-in for the Media Foundation AAC encoder transform (Windows only, not served). The 16-bit
' PCM it is given goes to Debian's ffmpeg, which encodes AAC-LC in ADTS framing; a reader thread
' strips the ADTS headers, and each ProcessOutput hands out one raw AAC frame (1024 samples per
' channel). CommandDrain (or the end of the stream) ends ffmpeg's input, so the frames it still
' holds come out too.
Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports MediaFoundation.ReadWrite

Namespace Transform

    <Guid("93AF0C51-2275-45d2-A35B-F2BA21CAED00")>
    Public Class AACEncoderMFT
        Implements IMFTransform
        Private InputType As IMFMediaType
        Private OutputType As IMFMediaType
        Private Encoder As Process
        Private Reader As Thread
        Private ReadOnly Frames As New Queue(Of Byte())
        Private Draining As Boolean

        Public Function GetInputStreamInfo(ByVal dwInputStreamID As Integer, ByRef pStreamInfo As MFTInputStreamInfo) As HResult Implements IMFTransform.GetInputStreamInfo
            pStreamInfo.cbSize = MediaProcess.NumberOf(InputType, MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, 0) * 2
            Return HResult.S_OK
        End Function
        ''' <summary>An AAC-LC frame holds at most 6144 bits per channel.</summary>
        Public Function GetOutputStreamInfo(ByVal dwOutputStreamID As Integer, ByRef pStreamInfo As MFTOutputStreamInfo) As HResult Implements IMFTransform.GetOutputStreamInfo
            pStreamInfo.cbSize = MediaProcess.NumberOf(OutputType, MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, 0) * 768
            Return HResult.S_OK
        End Function
        Public Function SetInputType(ByVal dwInputStreamID As Integer, ByVal pType As IMFMediaType, ByVal dwFlags As Integer) As HResult Implements IMFTransform.SetInputType
            ' Only the subtype and the 16-bit depth are checked, and dwFlags is ignored, so a
            ' test-only call stores the type too. Media Foundation's encoder does not set the type
            ' on a test-only call, and it refuses sample rates other than 44.1 and 48 kHz.
            If MediaProcess.GuidOf(pType, MFAttributesClsid.MF_MT_SUBTYPE) <> MFMediaType.PCM OrElse MediaProcess.NumberOf(pType, MFAttributesClsid.MF_MT_AUDIO_BITS_PER_SAMPLE, 0) <> 16 Then Return HResult.MF_E_INVALIDMEDIATYPE
            InputType = pType
            Return HResult.S_OK
        End Function
        Public Function SetOutputType(ByVal dwOutputStreamID As Integer, ByVal pType As IMFMediaType, ByVal dwFlags As Integer) As HResult Implements IMFTransform.SetOutputType
            If MediaProcess.GuidOf(pType, MFAttributesClsid.MF_MT_SUBTYPE) <> MFMediaType.AAC Then Return HResult.MF_E_INVALIDMEDIATYPE
            OutputType = pType
            Return HResult.S_OK
        End Function

        ''' <summary>Ready when a frame is queued; while draining, first waits until ffmpeg has ended.</summary>
        Public Function GetOutputStatus(ByRef pdwFlags As MFTOutputStatusFlags) As HResult Implements IMFTransform.GetOutputStatus
            ' While draining, this stub blocks here until ffmpeg has ended. Media Foundation's
            ' GetOutputStatus only reports the status and does not wait.
            If Draining AndAlso Reader IsNot Nothing Then
                Reader.Join()
                Encoder.WaitForExit()
                Encoder = Nothing : Reader = Nothing : Draining = False
            End If
            SyncLock Frames
                pdwFlags = If(Frames.Count > 0, MFTOutputStatusFlags.SampleReady, MFTOutputStatusFlags.None)
            End SyncLock
            Return HResult.S_OK
        End Function

        Public Function ProcessMessage(ByVal eMessage As MFTMessageType, ByVal ulParam As IntPtr) As HResult Implements IMFTransform.ProcessMessage
            Select Case eMessage
                Case MFTMessageType.NotifyBeginStreaming
                    StartEncoder()
                Case MFTMessageType.CommandDrain, MFTMessageType.NotifyEndOfStream
                    If Encoder IsNot Nothing Then Encoder.StandardInput.Close() : Draining = True
            End Select
            Return HResult.S_OK
        End Function

        Public Function ProcessInput(ByVal dwInputStreamID As Integer, ByVal pSample As IMFSample, ByVal dwFlags As Integer) As HResult Implements IMFTransform.ProcessInput
            ' In this stub the stream ID is ignored and a missing type gives MF_E_UNEXPECTED.
            ' Media Foundation's encoder rejects any stream ID but 0 with MF_E_INVALIDSTREAMNUMBER
            ' and reports a missing type with MF_E_TRANSFORM_TYPE_NOT_SET.
            If InputType Is Nothing OrElse OutputType Is Nothing Then Return HResult.MF_E_UNEXPECTED
            StartEncoder()
            Dim wBuffer As IMFMediaBuffer = Nothing
            Dim hr As HResult = pSample.ConvertToContiguousBuffer(wBuffer)
            If hr <> HResult.S_OK Then Return hr
            Dim pData As IntPtr, wMax As Integer, wLength As Integer
            wBuffer.Lock(pData, wMax, wLength)
            Dim wBytes(wLength - 1) As Byte
            Marshal.Copy(pData, wBytes, 0, wLength)
            wBuffer.Unlock()
            Encoder.StandardInput.BaseStream.Write(wBytes, 0, wLength)
            Encoder.StandardInput.BaseStream.Flush()
            Return HResult.S_OK
        End Function

        ''' <summary>Fills the caller's sample (given by its IUnknown) with the next raw AAC frame.</summary>
        Public Function ProcessOutput(ByVal dwFlags As Integer, ByVal cOutputBufferCount As Integer, ByVal pOutputSamples As MFTOutputDataBuffer(), ByRef pdwStatus As ProcessOutputStatus) As HResult Implements IMFTransform.ProcessOutput
            Dim wFrame As Byte()
            SyncLock Frames
                If Frames.Count = 0 Then Return HResult.MF_E_TRANSFORM_NEED_MORE_INPUT
                wFrame = Frames.Peek()
            End SyncLock
            Dim wSample As IMFSample = CType(Marshal.GetObjectForIUnknown(pOutputSamples(0).pSample), IMFSample)
            Dim wBuffer As IMFMediaBuffer = Nothing
            Dim hr As HResult = wSample.GetBufferByIndex(0, wBuffer)
            If hr <> HResult.S_OK Then Return hr
            Dim pData As IntPtr, wMax As Integer, wLength As Integer
            wBuffer.Lock(pData, wMax, wLength)
            If wMax < wFrame.Length Then wBuffer.Unlock() : Return HResult.MF_E_BUFFERTOOSMALL
            Marshal.Copy(wFrame, 0, pData, wFrame.Length)
            wBuffer.Unlock()
            wBuffer.SetCurrentLength(wFrame.Length)
            SyncLock Frames
                Frames.Dequeue()
            End SyncLock
            pdwStatus = ProcessOutputStatus.None
            Return HResult.S_OK
        End Function

        Private Sub StartEncoder()
            If Encoder IsNot Nothing OrElse InputType Is Nothing OrElse OutputType Is Nothing Then Exit Sub
            Dim wInfo As New ProcessStartInfo("ffmpeg", String.Format(
                "-v error -f s16le -ar {0} -ac {1} -i pipe:0 -c:a aac -b:a {2} -f adts pipe:1",
                MediaProcess.NumberOf(InputType, MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, 0),
                MediaProcess.NumberOf(InputType, MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, 0),
                MediaProcess.NumberOf(OutputType, MFAttributesClsid.MF_MT_AUDIO_AVG_BYTES_PER_SECOND, 0) * 8))
            wInfo.UseShellExecute = False
            wInfo.RedirectStandardInput = True
            wInfo.RedirectStandardOutput = True
            Encoder = Process.Start(wInfo)
            Dim wOutput As Stream = Encoder.StandardOutput.BaseStream
            Reader = New Thread(Sub() ReadFrames(wOutput))
            Reader.IsBackground = True
            Reader.Start()
        End Sub

        ''' <summary>Splits ffmpeg's ADTS stream into raw frames: a 7-byte header, 9 with a CRC.</summary>
        Private Sub ReadFrames(ByVal wOutput As Stream)
            Dim wHeader(8) As Byte
            Do While MediaProcess.ReadFully(wOutput, wHeader, 7) = 7
                If wHeader(0) <> &HFF OrElse (wHeader(1) And &HF0) <> &HF0 Then Exit Do
                Dim wHeaderLength As Integer = If((wHeader(1) And 1) = 1, 7, 9)
                Dim wFrameLength As Integer = ((wHeader(3) And 3) << 11) Or (CInt(wHeader(4)) << 3) Or (wHeader(5) >> 5)
                If wHeaderLength = 9 AndAlso MediaProcess.ReadFully(wOutput, New Byte(1) {}, 2) < 2 Then Exit Do
                Dim wFrame(wFrameLength - wHeaderLength - 1) As Byte
                If MediaProcess.ReadFully(wOutput, wFrame, wFrame.Length) < wFrame.Length Then Exit Do
                SyncLock Frames
                    Frames.Enqueue(wFrame)
                End SyncLock
            Loop
        End Sub
    End Class

End Namespace
