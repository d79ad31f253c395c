' Stand-in for Media Foundation's source reader (Windows only, not served). It reads a file's
' video and audio streams through Debian's ffmpeg: video as RGB32 frames (bottom-up rows, as
' Windows bitmaps are, so the default stride is negative), audio as 16-bit PCM. ffprobe gives the
' streams, their formats and the duration. The current type of each stream starts as that decoded
' form; SetCurrentMediaType may change the frame rate, or the audio's sample rate and channels.
Imports System.Diagnostics
Imports System.Text
Imports MediaFoundation.Misc

Partial Public Class MFExtern
    Public Shared Function MFCreateSourceReaderFromURL(ByVal pwszURL As String, ByVal pAttributes As IMFAttributes, ByRef ppSourceReader As ReadWrite.IMFSourceReader) As HResult
        ' Only a local file that exists is opened here, and pAttributes is ignored; Media
        ' Foundation also opens network URLs through its scheme handlers and applies the
        ' attributes to the reader.
        If Not IO.File.Exists(pwszURL) Then Return HResult.ERROR_FILE_NOT_FOUND
        Dim wReader As ReadWrite.SourceReader = ReadWrite.SourceReader.Open(pwszURL)
        If wReader Is Nothing Then Return HResult.MF_E_INVALIDMEDIATYPE
        ppSourceReader = wReader
        Return HResult.S_OK
    End Function
End Class

Namespace ReadWrite

    Public Class SourceReader
        Implements IMFSourceReader

        Const FIRST_VIDEO_STREAM As Integer = &HFFFFFFFC
        Const FIRST_AUDIO_STREAM As Integer = &HFFFFFFFD
        Const ANY_STREAM As Integer = &HFFFFFFFE
        Const ALL_STREAMS As Integer = &HFFFFFFFE
        Const MEDIASOURCE As Integer = &HFFFFFFFF

        Private Class StreamState
            Public FileIndex As Integer
            Public IsVideo As Boolean
            Public Native As IMFMediaType
            Public Current As IMFMediaType
            Public Selected As Boolean
            Public Decoder As Process
            Public Delivered As Long            ' frames, or audio sample frames
            Public Ended As Boolean
            Public Width, Height As Integer
            Public FpsNumerator, FpsDenominator As Integer
            Public Rate, Channels As Integer

            ''' <summary>Time of the next sample, in 100 ns units.</summary>
            Public Function NextTime() As Long
                If IsVideo Then Return Delivered * 10000000L * FpsDenominator \ FpsNumerator
                Return Delivered * 10000000L \ Rate
            End Function
        End Class

        Private ReadOnly FilePath As String
        Private ReadOnly Streams As New List(Of StreamState)
        Private DurationHns As Long
        Private ReadOnly Errors As New StringBuilder

        Private Sub New(ByVal FilePath As String)
            Me.FilePath = MediaProcess.LocalPath(FilePath)
        End Sub

        ''' <summary>Nothing when ffprobe finds no video or audio stream in the file.</summary>
        Friend Shared Function Open(ByVal FilePath As String) As SourceReader
            Dim wProbe = MediaProcess.Probe(FilePath)
            If wProbe Is Nothing Then Return Nothing
            Dim wReader As New SourceReader(FilePath)
            Dim wSeconds As Double
            If Double.TryParse(Value(wProbe, "format_duration"), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, wSeconds) Then
                wReader.DurationHns = CLng(wSeconds * 10000000.0)
            End If
            Dim i As Integer = 0
            While wProbe.ContainsKey("streams_stream_" & i & "_index")
                Dim wKey As String = "streams_stream_" & i & "_"
                i += 1
                Dim wKind As String = Value(wProbe, wKey & "codec_type")
                If wKind = "video" OrElse wKind = "audio" Then
                    Dim st As New StreamState With {.FileIndex = CInt(Value(wProbe, wKey & "index")), .IsVideo = (wKind = "video")}
                    st.Native = New MediaType
                    Dim wBitrate As Integer = Number(Value(wProbe, wKey & "bit_rate"))
                    If wBitrate <= 0 Then wBitrate = Number(Value(wProbe, "format_bit_rate"))
                    If st.IsVideo Then
                        st.Width = Number(Value(wProbe, wKey & "width"))
                        st.Height = Number(Value(wProbe, wKey & "height"))
                        If Not ParseRate(Value(wProbe, wKey & "avg_frame_rate"), st) AndAlso Not ParseRate(Value(wProbe, wKey & "r_frame_rate"), st) Then
                            st.FpsNumerator = 25 : st.FpsDenominator = 1
                        End If
                        st.Native.SetGUID(MFAttributesClsid.MF_MT_MAJOR_TYPE, MFMediaType.Video)
                        ' Only H.264 gets a native subtype here, so any other video codec leaves
                        ' MF_MT_SUBTYPE unset, whereas Media Foundation reports the subtype of
                        ' every codec it can read.
                        If Value(wProbe, wKey & "codec_name") = "h264" Then st.Native.SetGUID(MFAttributesClsid.MF_MT_SUBTYPE, MFMediaType.H264)
                        MFExtern.MFSetAttributeSize(st.Native, MFAttributesClsid.MF_MT_FRAME_SIZE, st.Width, st.Height)
                        MFExtern.MFSetAttributeRatio(st.Native, MFAttributesClsid.MF_MT_FRAME_RATE, st.FpsNumerator, st.FpsDenominator)
                        ' The pixel aspect ratio is 1:1 for every file here, while Media
                        ' Foundation reports the stream's own ratio.
                        MFExtern.MFSetAttributeRatio(st.Native, MFAttributesClsid.MF_MT_PIXEL_ASPECT_RATIO, 1, 1)
                        st.Native.SetUINT32(MFAttributesClsid.MF_MT_INTERLACE_MODE, 2)
                        If wBitrate > 0 Then st.Native.SetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wBitrate)
                        ' Video's current type starts as decoded RGB32 here, and audio's as 16-bit
                        ' PCM, whereas Media Foundation starts each current type equal to the
                        ' native type until SetCurrentMediaType changes it.
                        st.Current = VideoType(st, st.FpsNumerator, st.FpsDenominator)
                        If wBitrate > 0 Then st.Current.SetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wBitrate)
                    Else
                        st.Rate = Number(Value(wProbe, wKey & "sample_rate"))
                        st.Channels = Number(Value(wProbe, wKey & "channels"))
                        If st.Rate <= 0 OrElse st.Channels <= 0 Then Continue While
                        Dim wCodec As String = Value(wProbe, wKey & "codec_name")
                        st.Native.SetGUID(MFAttributesClsid.MF_MT_MAJOR_TYPE, MFMediaType.Audio)
                        ' As with video, only PCM and AAC get a native subtype here; any other
                        ' audio codec leaves MF_MT_SUBTYPE unset, unlike Media Foundation.
                        If wCodec.StartsWith("pcm_") Then
                            st.Native.SetGUID(MFAttributesClsid.MF_MT_SUBTYPE, MFMediaType.PCM)
                            st.Native.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_BITS_PER_SAMPLE, Number(Value(wProbe, wKey & "bits_per_sample")))
                        ElseIf wCodec = "aac" Then
                            st.Native.SetGUID(MFAttributesClsid.MF_MT_SUBTYPE, MFMediaType.AAC)
                        End If
                        st.Native.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, st.Rate)
                        st.Native.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, st.Channels)
                        If wBitrate > 0 Then st.Native.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_AVG_BYTES_PER_SECOND, wBitrate \ 8)
                        st.Current = AudioType(st.Rate, st.Channels)
                    End If
                    ' As the real reader does, the first video and the first audio stream start selected.
                    st.Selected = Not wReader.Streams.Exists(Function(s) s.IsVideo = st.IsVideo)
                    wReader.Streams.Add(st)
                End If
            End While
            If wReader.Streams.Count = 0 Then Return Nothing
            Return wReader
        End Function

        Private Shared Function Value(ByVal Values As Dictionary(Of String, String), ByVal Key As String) As String
            Dim wValue As String = Nothing
            If Values.TryGetValue(Key, wValue) Then Return wValue
            Return ""
        End Function
        Private Shared Function Number(ByVal Text As String) As Integer
            Dim wValue As Integer
            If Integer.TryParse(Text, wValue) Then Return wValue
            Return 0
        End Function
        Private Shared Function ParseRate(ByVal Text As String, ByVal st As StreamState) As Boolean
            Dim wParts() As String = Text.Split("/"c)
            If wParts.Length <> 2 OrElse Number(wParts(0)) <= 0 OrElse Number(wParts(1)) <= 0 Then Return False
            st.FpsNumerator = Number(wParts(0)) : st.FpsDenominator = Number(wParts(1))
            Return True
        End Function

        ''' <summary>RGB32 at the stream's size, bottom-up, so its default stride is negative.</summary>
        Private Shared Function VideoType(ByVal st As StreamState, ByVal FpsNumerator As Integer, ByVal FpsDenominator As Integer) As IMFMediaType
            Dim wType As New MediaType
            wType.SetGUID(MFAttributesClsid.MF_MT_MAJOR_TYPE, MFMediaType.Video)
            wType.SetGUID(MFAttributesClsid.MF_MT_SUBTYPE, MFMediaType.RGB32)
            MFExtern.MFSetAttributeSize(wType, MFAttributesClsid.MF_MT_FRAME_SIZE, st.Width, st.Height)
            MFExtern.MFSetAttributeRatio(wType, MFAttributesClsid.MF_MT_FRAME_RATE, FpsNumerator, FpsDenominator)
            MFExtern.MFSetAttributeRatio(wType, MFAttributesClsid.MF_MT_PIXEL_ASPECT_RATIO, 1, 1)
            wType.SetUINT32(MFAttributesClsid.MF_MT_INTERLACE_MODE, 2)
            wType.SetUINT32(MFAttributesClsid.MF_MT_DEFAULT_STRIDE, -st.Width * 4)
            wType.SetUINT32(MFAttributesClsid.MF_MT_SAMPLE_SIZE, st.Width * st.Height * 4)
            wType.SetUINT32(MFAttributesClsid.MF_MT_FIXED_SIZE_SAMPLES, 1)
            wType.SetUINT32(MFAttributesClsid.MF_MT_ALL_SAMPLES_INDEPENDENT, 1)
            Return wType
        End Function

        Private Shared Function AudioType(ByVal Rate As Integer, ByVal Channels As Integer) As IMFMediaType
            Dim wType As New MediaType
            wType.SetGUID(MFAttributesClsid.MF_MT_MAJOR_TYPE, MFMediaType.Audio)
            wType.SetGUID(MFAttributesClsid.MF_MT_SUBTYPE, MFMediaType.PCM)
            wType.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_BITS_PER_SAMPLE, 16)
            wType.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, Rate)
            wType.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, Channels)
            wType.SetUINT32(MFAttributesClsid.MF_MT_AUDIO_AVG_BYTES_PER_SECOND, Rate * Channels * 2)
            wType.SetUINT32(MFAttributesClsid.MF_MT_ALL_SAMPLES_INDEPENDENT, 1)
            Return wType
        End Function

        Private Shared Function Copy(ByVal Source As IMFMediaType) As IMFMediaType
            Dim wType As New MediaType
            Source.CopyAllItems(wType)
            Return wType
        End Function

        Private Function Find(ByVal dwStreamIndex As Integer) As StreamState
            Select Case dwStreamIndex
                Case FIRST_VIDEO_STREAM : Return Streams.Find(Function(s) s.IsVideo)
                Case FIRST_AUDIO_STREAM : Return Streams.Find(Function(s) Not s.IsVideo)
                Case 0 To Streams.Count - 1 : Return Streams(dwStreamIndex)
            End Select
            Return Nothing
        End Function

        Public Function GetStreamSelection(ByVal dwStreamIndex As Integer, ByRef pfSelected As Boolean) As HResult Implements IMFSourceReader.GetStreamSelection
            Dim st As StreamState = Find(dwStreamIndex)
            If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            pfSelected = st.Selected
            Return HResult.S_OK
        End Function

        Public Function SetStreamSelection(ByVal dwStreamIndex As Integer, ByVal fSelected As Boolean) As HResult Implements IMFSourceReader.SetStreamSelection
            If dwStreamIndex = ALL_STREAMS Then
                Streams.ForEach(Sub(s) s.Selected = fSelected)
                Return HResult.S_OK
            End If
            Dim st As StreamState = Find(dwStreamIndex)
            If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            st.Selected = fSelected
            Return HResult.S_OK
        End Function

        Public Function GetNativeMediaType(ByVal dwStreamIndex As Integer, ByVal dwMediaTypeIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult Implements IMFSourceReader.GetNativeMediaType
            Dim st As StreamState = Find(dwStreamIndex)
            If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            If dwMediaTypeIndex <> 0 Then Return HResult.MF_E_NO_MORE_TYPES
            ppMediaType = Copy(st.Native)
            Return HResult.S_OK
        End Function

        Public Function GetCurrentMediaType(ByVal dwStreamIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult Implements IMFSourceReader.GetCurrentMediaType
            Dim st As StreamState = Find(dwStreamIndex)
            If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            ppMediaType = Copy(st.Current)
            Return HResult.S_OK
        End Function

        ''' <summary>
        ''' Video takes RGB32 at the stream's own frame size, at any frame rate; audio takes 16-bit
        ''' PCM at any sample rate and channel count. Values the type leaves out keep the stream's.
        ''' </summary>
        Public Function SetCurrentMediaType(ByVal dwStreamIndex As Integer, ByVal pdwReserved As MFInt, ByVal pMediaType As IMFMediaType) As HResult Implements IMFSourceReader.SetCurrentMediaType
            Dim st As StreamState = Find(dwStreamIndex)
            If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            If pMediaType Is Nothing Then Return HResult.E_INVALIDARG
            Dim wMajor As New PropVariant, wSub As New PropVariant
            If pMediaType.GetItem(MFAttributesClsid.MF_MT_MAJOR_TYPE, wMajor) <> HResult.S_OK OrElse pMediaType.GetItem(MFAttributesClsid.MF_MT_SUBTYPE, wSub) <> HResult.S_OK Then Return HResult.MF_E_INVALIDMEDIATYPE
            If st.IsVideo Then
                If wMajor.GetGuid() <> MFMediaType.Video OrElse wSub.GetGuid() <> MFMediaType.RGB32 Then Return HResult.MF_E_INVALIDMEDIATYPE
                Dim w, h As Integer
                If MFExtern.MFGetAttributeSize(pMediaType, MFAttributesClsid.MF_MT_FRAME_SIZE, w, h) = HResult.S_OK AndAlso (w <> st.Width OrElse h <> st.Height) Then Return HResult.MF_E_INVALIDMEDIATYPE
                Dim n As Integer = st.FpsNumerator, d As Integer = st.FpsDenominator
                If MFExtern.MFGetAttributeRatio(pMediaType, MFAttributesClsid.MF_MT_FRAME_RATE, n, d) <> HResult.S_OK OrElse n <= 0 OrElse d <= 0 Then n = st.FpsNumerator : d = st.FpsDenominator
                Dim wBitrate As Integer
                Dim wHasBitrate As Boolean = st.Current.GetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wBitrate) = HResult.S_OK
                st.FpsNumerator = n : st.FpsDenominator = d
                st.Current = VideoType(st, n, d)
                If wHasBitrate Then st.Current.SetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wBitrate)
            Else
                If wMajor.GetGuid() <> MFMediaType.Audio OrElse wSub.GetGuid() <> MFMediaType.PCM Then Return HResult.MF_E_INVALIDMEDIATYPE
                Dim wBits As Integer = 16, wRate As Integer = st.Rate, wChannels As Integer = st.Channels
                pMediaType.GetUINT32(MFAttributesClsid.MF_MT_AUDIO_BITS_PER_SAMPLE, wBits)
                If wBits <> 16 Then Return HResult.MF_E_INVALIDMEDIATYPE
                pMediaType.GetUINT32(MFAttributesClsid.MF_MT_AUDIO_SAMPLES_PER_SECOND, wRate)
                pMediaType.GetUINT32(MFAttributesClsid.MF_MT_AUDIO_NUM_CHANNELS, wChannels)
                If wRate <= 0 OrElse wChannels <= 0 Then Return HResult.MF_E_INVALIDMEDIATYPE
                st.Rate = wRate : st.Channels = wChannels
                st.Current = AudioType(wRate, wChannels)
            End If
            Return HResult.S_OK
        End Function

        Public Function SetCurrentPosition(ByVal guidTimeFormat As Guid, ByVal varPosition As ConstPropVariant) As HResult Implements IMFSourceReader.SetCurrentPosition
            ' Seeking always fails here, while Media Foundation moves the read position to the
            ' given time.
            Return HResult.E_NOTIMPL
        End Function

        ''' <summary>
        ''' Reads the next sample of one stream, or with ANY_STREAM of the selected stream that is
        ''' furthest behind. A stream's end is S_OK with no sample and the EndOfStream flag.
        ''' </summary>
        Public Function ReadSample(ByVal dwStreamIndex As Integer, ByVal dwControlFlags As MF_SOURCE_READER_CONTROL_FLAG, ByRef pdwActualStreamIndex As Integer, ByRef pdwStreamFlags As MF_SOURCE_READER_FLAG, ByRef pllTimestamp As Long, ByRef ppSample As IMFSample) As HResult Implements IMFSourceReader.ReadSample
            ' dwControlFlags is ignored, so a drain request does nothing, and timestamps come from
            ' the count of samples delivered rather than from the file's own presentation times as
            ' in Media Foundation.
            ppSample = Nothing
            Dim st As StreamState
            If dwStreamIndex = ANY_STREAM Then
                st = Nothing
                For Each s In Streams
                    If s.Selected AndAlso Not s.Ended AndAlso (st Is Nothing OrElse s.NextTime() < st.NextTime()) Then st = s
                Next
                If st Is Nothing Then
                    pdwStreamFlags = MF_SOURCE_READER_FLAG.EndOfStream
                    Return HResult.S_OK
                End If
            Else
                st = Find(dwStreamIndex)
                If st Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
                If Not st.Selected Then Return HResult.MF_E_INVALIDREQUEST
            End If
            pdwActualStreamIndex = Streams.IndexOf(st)
            pllTimestamp = st.NextTime()
            If st.Ended Then
                pdwStreamFlags = MF_SOURCE_READER_FLAG.EndOfStream
                Return HResult.S_OK
            End If

            If st.Decoder Is Nothing Then
                Dim wArgs As String = "-v error -nostdin -i """ & FilePath & """ -map 0:" & st.FileIndex
                If st.IsVideo Then
                    wArgs &= " -vf vflip -r " & st.FpsNumerator & "/" & st.FpsDenominator & " -f rawvideo -pix_fmt bgra pipe:1"
                Else
                    wArgs &= " -f s16le -acodec pcm_s16le -ar " & st.Rate & " -ac " & st.Channels & " pipe:1"
                End If
                st.Decoder = MediaProcess.StartTool("ffmpeg", wArgs, False, True, Errors)
                If st.Decoder Is Nothing Then Return HResult.MF_E_UNEXPECTED
            End If

            ' A video sample is one frame; an audio sample is 1/20 s.
            Dim wBlock As Integer = If(st.IsVideo, st.Width * st.Height * 4, st.Channels * 2)
            Dim wWanted As Integer = If(st.IsVideo, wBlock, wBlock * Math.Max(st.Rate \ 20, 1))
            Dim wData(wWanted - 1) As Byte
            Dim wGot As Integer = MediaProcess.ReadFully(st.Decoder.StandardOutput.BaseStream, wData, wWanted)
            wGot -= wGot Mod wBlock
            If wGot = 0 Then
                st.Decoder.WaitForExit()
                st.Ended = True
                If st.Decoder.ExitCode <> 0 Then
                    Debug.Print(Errors.ToString())
                    Return HResult.MF_E_UNEXPECTED
                End If
                pdwStreamFlags = MF_SOURCE_READER_FLAG.EndOfStream
                Return HResult.S_OK
            End If

            Dim wBuffer As New FrameBuffer(wGot)
            Marshal.Copy(wData, 0, wBuffer.Data, wGot)
            wBuffer.SetCurrentLength(wGot)
            Dim wSample As New Sample
            wSample.AddBuffer(wBuffer)
            wSample.SetSampleTime(pllTimestamp)
            st.Delivered += wGot \ wBlock
            wSample.SetSampleDuration(st.NextTime() - pllTimestamp)
            ppSample = wSample
            pdwStreamFlags = MF_SOURCE_READER_FLAG.None
            Return HResult.S_OK
        End Function

        ''' <summary>Samples are read on demand, so no stream holds any to discard.</summary>
        Public Function Flush(ByVal dwStreamIndex As Integer) As HResult Implements IMFSourceReader.Flush
            If dwStreamIndex <> ANY_STREAM AndAlso Find(dwStreamIndex) Is Nothing Then Return HResult.MF_E_INVALIDSTREAMNUMBER
            Return HResult.S_OK
        End Function

        Public Function GetServiceForStream(ByVal dwStreamIndex As Integer, ByVal guidService As Guid, ByVal riid As Guid, ByRef ppvObject As Object) As HResult Implements IMFSourceReader.GetServiceForStream
            ' Media Foundation looks up the requested service on the stream or the media source;
            ' this stub offers none.
            Return HResult.E_NOTIMPL
        End Function

        ''' <summary>The media source's duration (MF_PD_DURATION), in 100 ns units.</summary>
        Public Function GetPresentationAttribute(ByVal dwStreamIndex As Integer, ByVal guidAttribute As Guid, ByVal pvarAttribute As PropVariant) As HResult Implements IMFSourceReader.GetPresentationAttribute
            ' Only the media source's duration is answered here; Media Foundation also gives other
            ' presentation descriptor attributes and, for a stream index, that stream's
            ' attributes.
            If dwStreamIndex <> MEDIASOURCE OrElse guidAttribute <> MFAttributesClsid.MF_PD_DURATION Then Return HResult.MF_E_ATTRIBUTENOTFOUND
            pvarAttribute.Value = CULng(DurationHns)
            Return HResult.S_OK
        End Function

    End Class

End Namespace
