' Stand-in for Media Foundation's sink writer (Windows only, not served). It takes RGB32 frames
' (bottom-up rows, as Windows bitmaps are) and PCM audio, and writes H.264 video with AAC audio:
' the frames go to Debian's ffmpeg (libx264, the output type's profile and bit rate) as they come,
' the audio is kept in a temporary file, and Finalize_ muxes both into the output file with the
' audio encoded at the output type's rate, channels and bit rate.
Imports System.Diagnostics
Imports System.Text
Imports MediaFoundation.Misc

Partial Public Class MFExtern
    Public Shared Function MFCreateSinkWriterFromURL(ByVal pwszOutputURL As String, ByVal pByteStream As Object, ByVal pAttributes As IMFAttributes, ByRef ppSinkWriter As ReadWrite.IMFSinkWriter) As HResult
        ' Media Foundation accepts a null URL when a byte stream is given and then writes into
        ' that stream; this stub ignores pByteStream and pAttributes, always needs a file path and
        ' rejects an empty one.
        If String.IsNullOrEmpty(pwszOutputURL) Then Return HResult.E_INVALIDARG
        ppSinkWriter = New ReadWrite.SinkWriter(pwszOutputURL)
        Return HResult.S_OK
    End Function
End Class

Namespace ReadWrite

    Public Class SinkWriter
        Implements IMFSinkWriter

        Private Class StreamState
            Public Output As IMFMediaType
            Public Input As IMFMediaType
            Public IsVideo As Boolean
            Public TempFile As String
            Public Encoder As Process         ' video
            Public Audio As IO.FileStream     ' audio
            Public Width, Height, FpsNumerator, FpsDenominator As Integer
            Public Rate, Channels, Bits As Integer
            Public Frame() As Byte
        End Class

        Private ReadOnly OutputFile As String
        Private ReadOnly Streams As New List(Of StreamState)
        Private Writing As Boolean
        Private ReadOnly Errors As New StringBuilder

        Friend Sub New(ByVal OutputFile As String)
            Me.OutputFile = MediaProcess.LocalPath(OutputFile)
        End Sub

        ''' <summary>Video must be H.264 and audio AAC.</summary>
        Public Function AddStream(ByVal pTargetMediaType As IMFMediaType, ByRef pdwStreamIndex As Integer) As HResult Implements IMFSinkWriter.AddStream
            If Writing Then Return HResult.MF_E_INVALIDREQUEST
            Dim wMajor As Guid = GuidOf(pTargetMediaType, MFAttributesClsid.MF_MT_MAJOR_TYPE)
            Dim wSub As Guid = GuidOf(pTargetMediaType, MFAttributesClsid.MF_MT_SUBTYPE)
            If Not ((wMajor = MFMediaType.Video AndAlso wSub = MFMediaType.H264) OrElse (wMajor = MFMediaType.Audio AndAlso wSub = MFMediaType.AAC)) Then Return HResult.MF_E_INVALIDMEDIATYPE
            Streams.Add(New StreamState With {.Output = pTargetMediaType, .IsVideo = (wMajor = MFMediaType.Video)})
            pdwStreamIndex = Streams.Count - 1
            Return HResult.S_OK
        End Function

        ''' <summary>Video input is RGB32 with a frame size; audio input is 8, 16, 24 or 32-bit PCM.</summary>
        Public Function SetInputMediaType(ByVal dwStreamIndex As Integer, ByVal pInputMediaType As IMFMediaType, ByVal pEncodingParameters As IMFAttributes) As HResult Implements IMFSinkWriter.SetInputMediaType
            ' pEncodingParameters is ignored here, whereas Media Foundation passes those
            ' parameters on to the stream's encoder.
            If dwStreamIndex < 0 OrElse dwStreamIndex >= Streams.Count Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            If pInputMediaType Is Nothing Then Return HResult.E_INVALIDARG
            Dim st As StreamState = Streams(dwStreamIndex)
            Dim wSub As Guid = GuidOf(pInputMediaType, MFAttributesClsid.MF_MT_SUBTYPE)
            If st.IsVideo Then
                If wSub <> MFMediaType.RGB32 Then Return HResult.MF_E_INVALIDMEDIATYPE
                If MFExtern.MFGetAttributeSize(pInputMediaType, MFAttributesClsid.MF_MT_FRAME_SIZE, st.Width, st.Height) <> HResult.S_OK OrElse st.Width <= 0 OrElse st.Height <= 0 Then Return HResult.MF_E_INVALIDMEDIATYPE
                If MFExtern.MFGetAttributeRatio(pInputMediaType, MFAttributesClsid.MF_MT_FRAME_RATE, st.FpsNumerator, st.FpsDenominator) <> HResult.S_OK OrElse st.FpsNumerator <= 0 OrElse st.FpsDenominator <= 0 Then Return HResult.MF_E_INVALIDMEDIATYPE
            Else
                If wSub <> MFMediaType.PCM Then Return HResult.MF_E_INVALIDMEDIATYPE
                st.Rate = NumberOf(pInputMediaType, MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, 0)
                st.Channels = NumberOf(pInputMediaType, MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, 0)
                st.Bits = NumberOf(pInputMediaType, MFAttributesClsid.MF_MT_AUDIO_BITS_PER_SAMPLE, 16)
                If st.Rate <= 0 OrElse st.Channels <= 0 OrElse Array.IndexOf({8, 16, 24, 32}, st.Bits) < 0 Then Return HResult.MF_E_INVALIDMEDIATYPE
            End If
            st.Input = pInputMediaType
            Return HResult.S_OK
        End Function

        Private Function PcmFormat(ByVal st As StreamState) As String
            Select Case st.Bits
                Case 8 : Return "u8"
                Case 24 : Return "s24le"
                Case 32 : Return "s32le"
            End Select
            Return "s16le"
        End Function

        Public Function BeginWriting() As HResult Implements IMFSinkWriter.BeginWriting
            If Writing OrElse Streams.Count = 0 OrElse Streams.Exists(Function(s) s.Input Is Nothing) Then Return HResult.MF_E_INVALIDREQUEST
            For Each st In Streams
                st.TempFile = IO.Path.GetTempFileName()
                If st.IsVideo Then
                    IO.File.Delete(st.TempFile)
                    st.TempFile &= ".mp4"
                    Dim wProfile As String = If(NumberOf(st.Output, MFAttributesClsid.MF_MT_MPEG2_PROFILE, 77) = 100, "high", If(NumberOf(st.Output, MFAttributesClsid.MF_MT_MPEG2_PROFILE, 77) = 66, "baseline", "main"))
                    Dim wBitrate As Integer = NumberOf(st.Output, MFAttributesClsid.MF_MT_AVG_BITRATE, 0)
                    ' H.264 in 4:2:0 needs even sides, so an odd row or column is padded.
                    Dim wArgs As String = "-v error -y -f rawvideo -pix_fmt bgra -s " & st.Width & "x" & st.Height &
                        " -framerate " & st.FpsNumerator & "/" & st.FpsDenominator & " -i pipe:0 -vf ""vflip,pad=ceil(iw/2)*2:ceil(ih/2)*2""" &
                        " -c:v libx264 -profile:v " & wProfile & " -pix_fmt yuv420p" & If(wBitrate > 0, " -b:v " & wBitrate, "") & " """ & st.TempFile & """"
                    st.Encoder = MediaProcess.StartTool("ffmpeg", wArgs, True, False, Errors)
                    If st.Encoder Is Nothing Then Return HResult.MF_E_UNEXPECTED
                    st.Frame = New Byte(st.Width * st.Height * 4 - 1) {}
                Else
                    st.Audio = New IO.FileStream(st.TempFile, IO.FileMode.Create)
                End If
            Next
            Writing = True
            Return HResult.S_OK
        End Function

        ''' <summary>A video sample is one whole frame; an audio sample is PCM of any length.</summary>
        Public Function WriteSample(ByVal dwStreamIndex As Integer, ByVal pSample As IMFSample) As HResult Implements IMFSinkWriter.WriteSample
            If Not Writing Then Return HResult.MF_E_INVALIDREQUEST
            If dwStreamIndex < 0 OrElse dwStreamIndex >= Streams.Count Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            Dim st As StreamState = Streams(dwStreamIndex)
            Dim wBuffer As IMFMediaBuffer = Nothing
            ' Sample time and duration are never read here: each video sample counts as the next
            ' frame at the input type's fixed rate and audio is appended in arrival order, whereas
            ' Media Foundation places samples by their timestamps.
            Dim hr As HResult = pSample.ConvertToContiguousBuffer(wBuffer)
            If hr <> HResult.S_OK Then Return hr
            Dim pData As IntPtr, wMax, wLength As Integer
            wBuffer.Lock(pData, wMax, wLength)
            Try
                If st.IsVideo Then
                    If wLength < st.Frame.Length Then Return HResult.MF_E_BUFFERTOOSMALL
                    Marshal.Copy(pData, st.Frame, 0, st.Frame.Length)
                    st.Encoder.StandardInput.BaseStream.Write(st.Frame, 0, st.Frame.Length)
                Else
                    Dim wBytes(wLength - 1) As Byte
                    Marshal.Copy(pData, wBytes, 0, wLength)
                    st.Audio.Write(wBytes, 0, wLength)
                End If
            Catch ex As IO.IOException
                Errors.AppendLine(ex.Message)
                Return HResult.MF_E_UNEXPECTED
            Finally
                wBuffer.Unlock()
            End Try
            Return HResult.S_OK
        End Function

        ''' <summary>A gap in a stream: frames are written at a fixed rate, so nothing is to be done.</summary>
        Public Function SendStreamTick(ByVal dwStreamIndex As Integer, ByVal llTimestamp As Long) As HResult Implements IMFSinkWriter.SendStreamTick
            If dwStreamIndex < 0 OrElse dwStreamIndex >= Streams.Count Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            Return HResult.S_OK
        End Function

        Public Function NotifyEndOfSegment(ByVal dwStreamIndex As Integer) As HResult Implements IMFSinkWriter.NotifyEndOfSegment
            If dwStreamIndex < 0 OrElse dwStreamIndex >= Streams.Count Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            Return HResult.S_OK
        End Function

        ''' <summary>Ends the video encoding and muxes the video with the encoded audio.</summary>
        Public Function Finalize_() As HResult Implements IMFSinkWriter.Finalize_
            If Not Writing Then Return HResult.MF_E_INVALIDREQUEST
            Writing = False
            Dim wOk As Boolean = True
            Dim wInputs As String = "", wMaps As String = "", wCodecs As String = ""
            Dim wInput As Integer = 0
            For Each st In Streams
                If st.IsVideo Then
                    st.Encoder.StandardInput.Close()
                    st.Encoder.WaitForExit()
                    If st.Encoder.ExitCode <> 0 Then wOk = False : Continue For
                    wInputs &= " -i """ & st.TempFile & """"
                    wCodecs &= " -c:v copy"
                Else
                    Dim wLength As Long = st.Audio.Length
                    st.Audio.Close()
                    If wLength = 0 Then Continue For
                    wInputs &= " -f " & PcmFormat(st) & " -ar " & st.Rate & " -ac " & st.Channels & " -i """ & st.TempFile & """"
                    wCodecs &= " -c:a aac -ar " & NumberOf(st.Output, MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, 48000) &
                        " -ac " & NumberOf(st.Output, MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, 2) &
                        " -b:a " & NumberOf(st.Output, MFAttributesClsid.MF_MT_AUDIO_AVG_BYTES_PER_SECOND, 20000) * 8
                End If
                wMaps &= " -map " & wInput
                wInput += 1
            Next
            If wOk AndAlso wInput > 0 Then
                wOk = MediaProcess.RunTool("ffmpeg", "-v error -y" & wInputs & wMaps & wCodecs & " -movflags +faststart """ & OutputFile & """", Errors)
            End If
            For Each st In Streams
                If IO.File.Exists(st.TempFile) Then IO.File.Delete(st.TempFile)
            Next
            If Not wOk Then
                Debug.Print(Errors.ToString())
                Return HResult.MF_E_UNEXPECTED
            End If
            Return HResult.S_OK
        End Function

    End Class

End Namespace
