' Joins one video source and one audio file into a new media file through Media Foundation. The
' video source is either a file read by a Media Foundation source reader or a single still image
' served by the nested ImageSourceReader. Init must run first. It opens both readers, picks an
' uncompressed video subtype the reader accepts, builds the output types and bitrate, creates the
' sink writer and sets Ready. WriteLoop then pulls samples from each reader in turn and writes
' them to the sink until every stream ends, a read fails or CancelEncoding is set. The streams are
' kept within 400 ms of each other, and the file is finalized at the end.
Imports System.Runtime.InteropServices
Imports MediaFoundation
Imports MediaFoundation.Misc

Imports System.Guid
Imports System.Drawing.Imaging

Public Class clsReaderWriter
    Implements IDisposable

    ''' <summary>
    ''' Holds either an ImageSourceReader or a reader from MFCreateSourceReaderFromURL; code that
    ''' casts it to ImageSourceReader must first check which kind it is.
    ''' </summary>
    Private VideoSrcReader As ReadWrite.IMFSourceReader
    ''' <summary>
    ''' After Init this holds the negotiated uncompressed type that the reader accepted, not the
    ''' file's native type; CreateSinkWriter passes it to the sink as the video input type.
    ''' </summary>
    Private VideoSrcMediaType As IMFMediaType
    ''' <summary>
    ''' Output stream types passed to AddStream; a Nothing value means CreateSinkWriter adds no
    ''' stream of that kind.
    ''' </summary>
    Private VideoOutMediaType As IMFMediaType

    Private AudioSrcReader As ReadWrite.IMFSourceReader
    Private AudioSrcMediaType As IMFMediaType
    Private AudioOutMediaType As IMFMediaType

    Private sinkWriter As ReadWrite.IMFSinkWriter

    ''' <summary>
    ''' Sink stream indexes filled in by AddStream; -1 means the stream was never added, and
    ''' WriteLoop reads only from sources whose index is set.
    ''' </summary>
    Private sinkVideoStreamI As Integer = -1
    Private sinkAudioStreamI As Integer = -1


    ''' <summary>
    ''' Source durations in milliseconds, filled by CreateSourceReader; DurationMS reports the
    ''' larger one.
    ''' </summary>
    Private wVideoDurationMS As Double
    Private wAudioDurationMS As Double

    ''' <summary>
    ''' Set only after CreateSinkWriter succeeds, so WriteLoop refuses to run on a half-initialised
    ''' object.
    ''' </summary>
    Private Ready As Boolean = False

    ''' <summary>
    ''' Last HRESULT seen; it is public so a caller can inspect why Init or WriteLoop returned
    ''' False.
    ''' </summary>
    Public hr As Integer

    Const Success As Integer = 0

    ''' <summary>
    ''' Special reader stream indexes written as signed VB Integers, so &amp;HFFFFFFFC is -4 and
    ''' &amp;HFFFFFFFD is -3.
    ''' </summary>
    Const MF_SOURCE_READER_FIRST_VIDEO_STREAM As Integer = &HFFFFFFFC ' ((DWORD)0xFFFFFFFC)
    Const MF_SOURCE_READER_FIRST_AUDIO_STREAM As Integer = &HFFFFFFFD '((DWORD)0xFFFFFFFD)
    ''' <summary>
    ''' Index that addresses the media source itself; it is used to read the presentation duration.
    ''' </summary>
    Const MF_SOURCE_READER_MEDIASOURCE As Integer = &HFFFFFFFF '((DWORD)0xFFFFFFFF)

    Const eAVEncH264VProfile_Main As Integer = 77
    Const eAVEncH264VProfile_High As Integer = 100

    Private Enum IsImageReturnValue
        SupportedImgFormat
        UnsupportedImgFormat
        NotImage
    End Enum
#Region "ImageSourceReader"
    ''' <summary>
    ''' Presents one bitmap as a source reader with a single video stream. Only index 0 or the
    ''' first-video-stream index is accepted. Every frame is a new sample that wraps the same RGB32
    ''' buffer, so the output repeats the image until TrackDuration runs out.
    ''' </summary>
    Public Class ImageSourceReader
        Implements ReadWrite.IMFSourceReader, IDisposable

        Const MF_SOURCE_READER_FIRST_VIDEO_STREAM As Integer = &HFFFFFFFC '-4
        Const MF_SOURCE_READER_FIRST_AUDIO_STREAM As Integer = &HFFFFFFFD '-3

        Const Success As Integer = 0

        ''' <summary>
        ''' Built in Init with fixed attributes; SetImage adds the frame size and stride, and the
        ''' FrameRate setter adds the frame rate.
        ''' </summary>
        Private wMediaFormat As IMFMediaType
        Private wImg As Drawing.Bitmap
        Private wBuffer As MediaFoundation.IMFMediaBuffer

        Private hr As Integer

        ''' <summary>
        ''' Copied into wMediaFormat only when CreateVideoMediaAttributes runs in Init, so changing
        ''' Avg_Bitrate afterwards leaves the media type unchanged.
        ''' </summary>
        Private wAVG_BITRATE As Integer = 900000
        ''' <summary>
        ''' Zero until the FrameRate setter runs; CreateFromImage sets 25 before returning the
        ''' reader, and ReadSample divides by this value.
        ''' </summary>
        Private wFrameRate As Integer = 0
        ''' <summary>
        ''' In seconds; ReadSample compares it against PlaybackPosMS multiplied by 1000.
        ''' </summary>
        Private wTrackDurationSECS As Double = 1 'Defaults to 1 second

        Private StreamSelected As Boolean

        ''' <summary>
        ''' Advanced by one frame interval on each successful ReadSample, and nothing shown rewinds
        ''' it, so each reader yields its frames once.
        ''' </summary>
        Private PlaybackPosMS As Double = 0

        Public Property TrackDuration As Double 'SECS
            Get
                Return wTrackDurationSECS
            End Get
            Set(value As Double)
                wTrackDurationSECS = value
            End Set
        End Property
        ''' <summary>
        ''' The setter rounds the value to a whole fps with CInt. It converts that to an average
        ''' frame time in 100 ns units (10,000,000 / 25 = 400,000 for 25 fps), asks Media Foundation
        ''' for the matching numerator/denominator, and stores them as MF_MT_FRAME_RATE. Because of
        ''' this, it must not run before Init has created wMediaFormat.
        ''' </summary>
        Public Property FrameRate As Double
            Get
                Return wFrameRate
            End Get
            Set(value As Double)
                If wFrameRate <> value Then
                    wFrameRate = CInt(value)
                    Dim fps As Integer
                    Dim Nd As Integer
                    hr = MFExtern.MFAverageTimePerFrameToFrameRate(CLng(10000000 / wFrameRate), fps, Nd)
                    hr = MFExtern.MFSetAttributeRatio(wMediaFormat, MFAttributesClsid.MF_MT_FRAME_RATE, fps, Nd)
                End If
            End Set
        End Property

        Public Property Avg_Bitrate As Integer
            Get
                Return wAVG_BITRATE
            End Get
            Set(value As Integer)
                wAVG_BITRATE = value
            End Set
        End Property

        ''' <summary>
        ''' Runs the steps in their required order: Init creates the media type, SetImage fills the
        ''' frame size and buffer, and FrameRate writes into the type. It returns Nothing if the
        ''' file is missing or the type or buffer cannot be created.
        ''' </summary>
        Public Shared Function CreateFromImage(filepath As String) As ImageSourceReader
            Dim wISR As New ImageSourceReader

            If wISR.Init Then
                If wISR.SetImage(filepath) Then
                    wISR.FrameRate = 25
                    Return wISR
                End If
            End If
            Return Nothing
        End Function
        Private Function Init() As Boolean
            wMediaFormat = CreateVideoMediaAttributes()
            If wMediaFormat Is Nothing Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Sets up an uncompressed RGB32 video type with independent samples and a 1:1 pixel aspect
        ''' ratio; the frame size and frame rate are added later by SetImage and FrameRate.
        ''' </summary>
        Function CreateVideoMediaAttributes() As IMFMediaType
            Dim res As Integer
            Dim mT As IMFMediaType
            res = MFExtern.MFCreateMediaType(mT)
            If res = Success Then
                With mT
                    .SetItem(MFAttributesClsid.MF_MT_MAJOR_TYPE, New PropVariant(MFMediaType.Video))
                    .SetItem(MFAttributesClsid.MF_MT_SUBTYPE, New PropVariant(MFMediaType.RGB32))
                    .SetItem(MFAttributesClsid.MF_MT_INTERLACE_MODE, New PropVariant(CUInt(2)))
                    .SetItem(MFAttributesClsid.MF_MT_AVG_BITRATE, New PropVariant(CUInt(wAVG_BITRATE)))
                    .SetItem(MFAttributesClsid.MF_MT_ALL_SAMPLES_INDEPENDENT, New PropVariant(CObj(True)))
                    MFExtern.MFSetAttributeRatio(mT, MFAttributesClsid.MF_MT_PIXEL_ASPECT_RATIO, 1, 1)
                End With
                Return mT
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Loads the bitmap and copies it once into a memory buffer of 4 bytes per pixel, with 1024
        ''' bytes of spare room. The pixel rows are stored in reverse order, so image row i lands in
        ''' buffer row height-1-i. For example, in a 3-row image, row 0 starts at element 2*width.
        ''' </summary>
        Private Function SetImage(ImgPath As String) As Boolean
            If Not System.IO.File.Exists(ImgPath) Then Return False

            wImg = Drawing.Image.FromFile(ImgPath)
            Dim bufferSize As Integer = CInt(wImg.Width * wImg.Height * 4)
            hr = MFExtern.MFCreateMemoryBuffer(bufferSize + 1024, wBuffer)
            If hr = Success Then
                MFExtern.MFSetAttributeSize(wMediaFormat, MFAttributesClsid.MF_MT_FRAME_SIZE, wImg.Width, wImg.Height)
                wMediaFormat.SetItem(MFAttributesClsid.MF_MT_SAMPLE_SIZE, New PropVariant(CUInt(bufferSize)))
                wMediaFormat.SetItem(MFAttributesClsid.MF_MT_FIXED_SIZE_SAMPLES, New PropVariant(CObj(True)))
                wMediaFormat.SetItem(MFAttributesClsid.MF_MT_DEFAULT_STRIDE, New PropVariant(CUInt(wImg.Width * 4)))

                Dim bufferPtr As IntPtr
                Dim maxLength As Integer


                ' A VB array bound is the upper index, so this array has bufferSize\4 + 1
                ' elements; for a 2×2 image that is 5 Int32s, or 20 bytes, which fits in the 1024
                ' spare bytes of the buffer.
                Dim data((bufferSize \ 4)) As Int32 'Looked up \-> shortcut for floor operator, so dividing by 4 and taking the floor. Both resulting in integer

                Dim rows As Integer = wImg.Height - 1
                Dim y As Integer = wImg.Width - 1
                Dim currentrow As Integer
                Dim count As Integer
                Dim x As Integer
                currentrow = rows
                For i As Integer = 0 To rows
                    ' Start element of the target row, which is the image width times the reversed
                    ' row number.
                    count = (y + 1) * currentrow
                    For x = 0 To y

                        ' ToArgb gives 0xAARRGGBB, which a little-endian Int32 stores as bytes B,
                        ' G, R, A, the byte order RGB32 uses.
                        data(count + x) = wImg.GetPixel(x, i).ToArgb

                    Next
                    currentrow -= 1
                Next

                ' The buffer must be unlocked before its current length is set; the length is
                ' bufferSize, so the extra array element copied in is not counted as frame data.
                hr = wBuffer.Lock(bufferPtr, maxLength, 0)
                If hr = Success Then
                    Marshal.Copy(data, 0, bufferPtr, data.Length)
                    wBuffer.Unlock()

                    wBuffer.SetCurrentLength(bufferSize)
                    Return True
                Else
                    ' On lock failure the buffer is released and SetImage returns False, so
                    ' CreateFromImage returns Nothing.
                    ReleaseCom(wBuffer)
                End If
            End If
            Return False
        End Function

        Private Function CreateMediaSample() As Boolean
            Dim pSample As MediaFoundation.IMFSample
            hr = MFExtern.MFCreateSample(pSample)

        End Function

#Region "Interface_ImfSourceReader"
        Public Function Flush(dwStreamIndex As Integer) As HResult Implements ReadWrite.IMFSourceReader.Flush
            Throw New Exception("TODO: Implement")
        End Function

        ''' <summary>
        ''' Returns the result of CloneIMFMediaType rather than wMediaFormat itself, and only for
        ''' index 0 or the first-video-stream index.
        ''' </summary>
        Public Function GetCurrentMediaType(dwStreamIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult Implements ReadWrite.IMFSourceReader.GetCurrentMediaType
            If Not (dwStreamIndex = 0 Or dwStreamIndex = MF_SOURCE_READER_FIRST_VIDEO_STREAM) Then Return HResult.MF_E_INVALIDINDEX
            ppMediaType = CloneIMFMediaType(wMediaFormat)
            Return HResult.S_OK

        End Function

        Public Function GetNativeMediaType(dwStreamIndex As Integer, dwMediaTypeIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult Implements ReadWrite.IMFSourceReader.GetNativeMediaType
            Throw New Exception("TODO: Implement")
        End Function

        ''' <summary>
        ''' CreateSourceReader never calls this for images, because it reads TrackDuration instead
        ''' of MF_PD_DURATION.
        ''' </summary>
        Public Function GetPresentationAttribute(dwStreamIndex As Integer, guidAttribute As Guid, pvarAttribute As PropVariant) As HResult Implements ReadWrite.IMFSourceReader.GetPresentationAttribute
            If Not (dwStreamIndex = 0 Or dwStreamIndex = MF_SOURCE_READER_FIRST_VIDEO_STREAM) Then Return HResult.MF_E_INVALIDINDEX

            If guidAttribute = MFAttributesClsid.MF_PD_DURATION Then
                Throw New Exception("GetPresentationAttribute: MF_PD_DURATION, can't implement")
            Else
                Throw New Exception("GetPresentationAttribute: Not implemented for this guidAttribute")
            End If
        End Function

        Public Function GetServiceForStream(dwStreamIndex As Integer, guidService As Guid, riid As Guid, ByRef ppvObject As Object) As HResult Implements ReadWrite.IMFSourceReader.GetServiceForStream
            Throw New Exception("TODO: Implement")
        End Function

        Public Function GetStreamSelection(dwStreamIndex As Integer, ByRef pfSelected As Boolean) As HResult Implements ReadWrite.IMFSourceReader.GetStreamSelection
            Throw New Exception("TODO: Implement")
        End Function

        ''' <summary>
        ''' Each call wraps wBuffer in a new sample. The timestamp is PlaybackPosMS × 10,000 (100 ns
        ''' units) and the duration is one frame interval. At 25 fps the interval is 40 ms, so
        ''' timestamps run 0, 400,000, 800,000 and so on; with TrackDuration 3 the reader yields 75
        ''' samples (0 to 2960 ms) before end of stream.
        ''' </summary>
        Public Function ReadSample(dwStreamIndex As Integer, dwControlFlags As ReadWrite.MF_SOURCE_READER_CONTROL_FLAG, ByRef pdwActualStreamIndex As Integer, ByRef pdwStreamFlags As ReadWrite.MF_SOURCE_READER_FLAG, ByRef pllTimestamp As Long, ByRef ppSample As IMFSample) As HResult Implements ReadWrite.IMFSourceReader.ReadSample
            If Not (dwStreamIndex = 0 Or dwStreamIndex = MF_SOURCE_READER_FIRST_VIDEO_STREAM) Then Return HResult.MF_E_INVALIDINDEX '-1072875841

            Dim SampleIntervalMS = (1000 / wFrameRate)

            ' End of stream is reported as S_OK with a null sample and the EndOfStream flag, which
            ' is the case WriteLoop's null-sample branch handles.
            If PlaybackPosMS >= wTrackDurationSECS * 1000 Then
                pdwStreamFlags = ReadWrite.MF_SOURCE_READER_FLAG.EndOfStream
                ppSample = Nothing
                Return HResult.S_OK ' 0
            Else
                Dim pSample As IMFSample
                hr = MFExtern.MFCreateSample(pSample)
                If hr = Success Then
                    hr = pSample.AddBuffer(wBuffer)
                    If hr = Success Then
                        pSample.SetSampleDuration(CLng((SampleIntervalMS * 10000)))
                        pllTimestamp = CLng(PlaybackPosMS * 10000)
                        pSample.SetSampleTime(pllTimestamp)

                        pdwActualStreamIndex = 0
                        ppSample = pSample

                        PlaybackPosMS += SampleIntervalMS
                        Return HResult.S_OK
                    End If
                End If
                ' Returns the failing HRESULT from MFCreateSample or AddBuffer without moving the
                ' playback position.
                Return hr
            End If

        End Function

        ''' <summary>
        ''' Accepts only a video RGB32 type whose frame size equals the image and whose frame rate
        ''' is at least 5 fps. Because of this, Init's subtype loop can only succeed with RGB32 for
        ''' images. The given type is not stored; only its frame rate is taken, so 30000/1001
        ''' (29.97) becomes 30 through FrameRate's rounding.
        ''' </summary>
        Public Function SetCurrentMediaType(dwStreamIndex As Integer, pdwReserved As MFInt, pMediaType As IMFMediaType) As HResult Implements ReadWrite.IMFSourceReader.SetCurrentMediaType
            If Not (dwStreamIndex = 0 Or dwStreamIndex = MF_SOURCE_READER_FIRST_VIDEO_STREAM) Then Return HResult.MF_E_INVALIDINDEX '-1072875841

            If pMediaType IsNot Nothing Then

                Dim FPS_Numerator As Integer
                Dim FPS_Denomenator As Integer

                Dim Frame_Size_X As Integer
                Dim Frame_Size_Y As Integer
                'First check if accepts as RGB32 format
                Dim wPropVar As New PropVariant
                hr = pMediaType.GetItem(MFAttributesClsid.MF_MT_MAJOR_TYPE, wPropVar)
                If hr <> Success Then Return HResult.MF_E_ATTRIBUTENOTFOUND
                If CType(wPropVar, ConstPropVariant).GetGuid() <> MFMediaType.Video Then Return HResult.MF_E_INVALIDMEDIATYPE

                hr = pMediaType.GetItem(MFAttributesClsid.MF_MT_SUBTYPE, wPropVar)
                If hr <> Success Then Return HResult.MF_E_ATTRIBUTENOTFOUND
                If CType(wPropVar, ConstPropVariant).GetGuid() <> MFMediaType.RGB32 Then Return HResult.MF_E_INVALIDMEDIATYPE

                hr = MFExtern.MFGetAttributeSize(pMediaType, MFAttributesClsid.MF_MT_FRAME_SIZE, Frame_Size_X, Frame_Size_Y)
                If hr <> Success Then Return HResult.MF_E_ATTRIBUTENOTFOUND 'The image does not support the Size requested

                If Frame_Size_X <> wImg.Width Or Frame_Size_Y <> wImg.Height Then Return HResult.MF_E_INVALIDMEDIATYPE

                hr = MFExtern.MFGetAttributeRatio(pMediaType, MFAttributesClsid.MF_MT_FRAME_RATE, FPS_Numerator, FPS_Denomenator)
                If hr <> Success Then Return HResult.MF_E_ATTRIBUTENOTFOUND 'The image does not support the framerate requested

                ' Floating-point division, so fractional rates reach the 5 fps check before
                ' FrameRate rounds them.
                Dim wSetFPS As Double = FPS_Numerator / FPS_Denomenator
                If wSetFPS < 5 Then Return HResult.MF_E_INVALIDMEDIATYPE
                FrameRate = wSetFPS
                Return HResult.S_OK
            Else
                Return HResult.MF_E_UNEXPECTED
            End If
        End Function

        Public Function SetCurrentPosition(guidTimeFormat As Guid, varPosition As ConstPropVariant) As HResult Implements ReadWrite.IMFSourceReader.SetCurrentPosition
            Throw New Exception("TODO: Implement")
        End Function

        ''' <summary>
        ''' Valid indexes set StreamSelected, and other indexes throw only when asked to select. No
        ''' value is assigned, so the function returns the enum's default 0, which is S_OK; as a
        ''' result, CreateSourceReader's deselect loop runs through all 21 indexes for an image
        ''' reader.
        ''' </summary>
        Public Function SetStreamSelection(dwStreamIndex As Integer, fSelected As Boolean) As HResult Implements ReadWrite.IMFSourceReader.SetStreamSelection
            If dwStreamIndex = 0 Or dwStreamIndex = MF_SOURCE_READER_FIRST_VIDEO_STREAM Then
                StreamSelected = fSelected
            Else
                If fSelected Then Throw New Exception("Custom SetStreamSelection: Invalid Index")
            End If

        End Function

#End Region
        ''' <summary>
        ''' Private, so instances can be made only through CreateFromImage.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean = False ' To detect redundant calls

        ''' <summary>
        ''' Drops the bitmap reference only when disposing, but releases the COM media type and
        ''' buffer in both cases; disposedValue makes repeated calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    wImg = Nothing
                End If

                If wMediaFormat IsNot Nothing Then ReleaseCom(wMediaFormat)
                If wBuffer IsNot Nothing Then ReleaseCom(wBuffer)

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
#End Region

    ''' <summary>
    ''' -1 means Init derives the output bitrate from the source as 1.2 × the source bitrate.
    ''' </summary>
    Private wOutAvgBitrate As Integer = -1

    ''' <summary>
    ''' Read by CreateOutputTypes, so it has to be set before Init.
    ''' </summary>
    Public AAC_kbps As AAC_AvgBytesPerSecondEnum = AAC_AvgBytesPerSecondEnum.kbps160

    ''' <summary>
    ''' Checked only after each full pass over the streams in WriteLoop; setting it still finalizes
    ''' the output with the samples written so far.
    ''' </summary>
    Public CancelEncoding As Boolean

    ''' <summary>
    ''' Reads from VideoOutMediaType, not the source type. Init reads it right after
    ''' CreateOutputTypes copies the source attributes, when it still gives the source bitrate, and
    ''' after Init it gives the output bitrate. If GetUINT32 fails, the result is 0.
    ''' </summary>
    Public ReadOnly Property Video_SourceAvgBitRate As Integer
        Get
            If VideoOutMediaType IsNot Nothing Then
                Dim wBitrate As Integer
                VideoOutMediaType.GetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wBitrate)
                Return wBitrate
            End If
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Throws once the sink writer exists, because the bitrate is applied during Init.
    ''' </summary>
    Public Property Video_OutAvgBitRate As Integer
        Get
            Return wOutAvgBitrate
        End Get
        Set(value As Integer)
            If sinkWriter IsNot Nothing Then Throw New Exception("Set Value before loading file")
            wOutAvgBitrate = value
        End Set
    End Property

#Region "Init Source Files"
    ''' <summary>
    ''' Opens a reader for one major type and turns off every stream. It then selects only the first
    ''' stream of that type, stores the reader in the matching field, and returns its current media
    ''' type and duration. The hardware-transform attribute applies only to readers made from a URL.
    ''' The duration comes from MF_PD_DURATION in 100 ns units divided by 10,000; for example,
    ''' 50,000,000 becomes 5000 ms. For images, the duration is read from TrackDuration.
    ''' </summary>
    Private Function CreateSourceReader(filepath As String, MajorType As Guid, ByRef durationMS As Double, ByRef wMediaType As IMFMediaType) As Boolean
        Dim StreamNo As Integer
        Dim wSrcReader As ReadWrite.IMFSourceReader
        Dim pAttributes As MediaFoundation.IMFAttributes

        hr = MFExtern.MFCreateAttributes(pAttributes, 1)
        If hr <> Success Then Return False
        hr = pAttributes.SetUINT32( _
            MFAttributesClsid.MF_READWRITE_ENABLE_HARDWARE_TRANSFORMS, _
            1)

        If MajorType = MFMediaType.Image Then
            wSrcReader = ImageSourceReader.CreateFromImage(filepath)
            ' Sets hr to a failure code so the common hr check below returns False.
            If wSrcReader Is Nothing Then hr = -1
        Else
            hr = MFExtern.MFCreateSourceReaderFromURL(filepath, pAttributes, wSrcReader)
        End If

        ReleaseCom(pAttributes)
        If hr <> Success Then Return False

        ' Deselecting everything first means only the stream chosen below is decoded; the first
        ' failing index is taken as past the last stream.
        For i As Integer = 0 To 20
            hr = wSrcReader.SetStreamSelection(i, False)
            If hr <> Success Then
                'Probably out-of-bounds error.. so end the loop
                Exit For
            End If
        Next

        If MajorType = MFMediaType.Video Or MajorType = MFMediaType.Image Then
            VideoSrcReader = wSrcReader
            StreamNo = MF_SOURCE_READER_FIRST_VIDEO_STREAM

        ElseIf MajorType = MFMediaType.Audio Then
            AudioSrcReader = wSrcReader
            StreamNo = MF_SOURCE_READER_FIRST_AUDIO_STREAM
        Else
            ' Reached only after a reader has already been created; callers in this class pass
            ' only Video, Image or Audio.
            Throw New Exception("Invalid MajorType")

        End If

        hr = wSrcReader.SetStreamSelection(StreamNo, True)
        If hr <> Success Then Return False
        hr = wSrcReader.GetCurrentMediaType(StreamNo, wMediaType)
        If hr <> Success Then Return False

        If MajorType = MFMediaType.Image Then
            durationMS = CType(wSrcReader, ImageSourceReader).TrackDuration

        Else
            Dim wPropVar As New PropVariant
            ' The duration is a source-wide attribute, so it is asked of the media source index
            ' rather than a stream.
            hr = wSrcReader.GetPresentationAttribute(MF_SOURCE_READER_MEDIASOURCE, MFAttributesClsid.MF_PD_DURATION, wPropVar)
            If hr <> Success Then Return False
            durationMS = CDbl(CType(wPropVar, ConstPropVariant).GetULong() / 10000)
        End If

        PrintMediaTypeAttributes(wMediaType)

        Return True


    End Function


#End Region

#Region "Sink_Writer"
    ''' <summary>
    ''' For each output type, AddStream comes first and SetInputMediaType follows with the matching
    ''' source type, so the sink writer gets the uncompressed input format to convert from. A video
    ''' input failure raises an exception through ThrowExceptionForHR, while an audio failure
    ''' returns False. The stream indexes it gets are what WriteLoop later writes to.
    ''' </summary>
    Private Function CreateSinkWriter(filepath As String) As Boolean
        Dim pAttributes As MediaFoundation.IMFAttributes

        hr = MFExtern.MFCreateAttributes(pAttributes, 1)
        If hr <> Success Then Return False
        hr = pAttributes.SetUINT32( _
            MFAttributesClsid.MF_READWRITE_ENABLE_HARDWARE_TRANSFORMS, _
            1) 'True

        hr = MFExtern.MFCreateSinkWriterFromURL(filepath, Nothing, pAttributes, sinkWriter)
        ReleaseCom(pAttributes)

        If hr = Success Then
            If VideoOutMediaType IsNot Nothing Then
                hr = sinkWriter.AddStream(VideoOutMediaType, sinkVideoStreamI)
                If hr <> Success Then Return False

                hr = sinkWriter.SetInputMediaType(sinkVideoStreamI, VideoSrcMediaType, Nothing)
                MFError.ThrowExceptionForHR(hr)
                If hr <> Success Then Return False
            End If

            If AudioOutMediaType IsNot Nothing Then
                hr = sinkWriter.AddStream(AudioOutMediaType, sinkAudioStreamI)
                If hr <> Success Then Return False

                hr = sinkWriter.SetInputMediaType(sinkAudioStreamI, AudioSrcMediaType, Nothing)
                If hr <> Success Then Return False
            End If

            Return True
        Else
            Return False
        End If

    End Function

#End Region

    ''' <summary>
    ''' Decides by file extension alone, ignoring case; other image extensions such as .jpeg count
    ''' as NotImage and go to the Media Foundation reader.
    ''' </summary>
    Private Function IsFileAnImage(filepath As String) As IsImageReturnValue
        Select Case LCase(IO.Path.GetExtension(filepath))
            Case ".bmp", ".png", ".jpg"
                Return IsImageReturnValue.SupportedImgFormat
            Case ".gif" 'Dont like how gif's are processed by .NET, so for now just ignore the ability to export it
                Return IsImageReturnValue.UnsupportedImgFormat
            Case Else
                Return IsImageReturnValue.NotImage
        End Select
    End Function

    ''' <summary>
    ''' Opens the video or image source, negotiates its decoded subtype, opens the audio source,
    ''' builds the output types and bitrate, sizes an image track to the audio length, and creates
    ''' the sink writer. A missing video file throws. The audio path is not checked here, but a
    ''' failing reader makes Init return False. Both readers must exist before CreateOutputTypes and
    ''' CreateSinkWriter run.
    ''' </summary>
    Public Function Init(src_videoFilePath As String, src_audioFilePath As String, outVideoFilePath As String) As Boolean
        If Not IO.File.Exists(src_videoFilePath) Then Throw New Exception("File does not exist")
        Dim wIsImage As Boolean = False
        Dim ImgCheck As IsImageReturnValue


        ImgCheck = IsFileAnImage(src_videoFilePath)
        Dim wStateCheck As Boolean
        If ImgCheck = IsImageReturnValue.SupportedImgFormat Then
            wIsImage = True
            wStateCheck = CreateSourceReader(src_videoFilePath, MFMediaType.Image, wVideoDurationMS, VideoSrcMediaType)
        ElseIf ImgCheck = IsImageReturnValue.NotImage Then
            wStateCheck = CreateSourceReader(src_videoFilePath, MFMediaType.Video, wVideoDurationMS, VideoSrcMediaType)
        Else
            ' A .gif fails with this fixed HRESULT left in hr for the caller.
            hr = &HC00D3E8C
            Return False
        End If

        If Not wStateCheck Then Return False

        Dim wMediaType As IMFMediaType = CopyVideoMediaAttributes(VideoSrcMediaType)

        ' Subtypes are tried in this order, and the first one the reader accepts is kept. If none
        ' is accepted, hr holds the last failure and Init returns False.
        Dim wTypes() As Guid = New Guid(5) {MFMediaType.YUY2, MFMediaType.IYUV, MFMediaType.I420, MFMediaType.NV12, MFMediaType.YV12, MFMediaType.RGB32}

        For Each wType In wTypes
            hr = wMediaType.SetItem(MFAttributesClsid.MF_MT_SUBTYPE, New PropVariant(wType))
            hr = VideoSrcReader.SetCurrentMediaType(MF_SOURCE_READER_FIRST_VIDEO_STREAM, Nothing, wMediaType)
            If hr = Success Then Exit For
        Next

        If hr <> Success Then Return False

        ' From here on, the negotiated type stands in for the source type, both in the sink's
        ' input and in the output type copy.
        VideoSrcMediaType = wMediaType

        If Not CreateSourceReader(src_audioFilePath, MFMediaType.Audio, wAudioDurationMS, AudioSrcMediaType) Then Return False

        If Not CreateOutputTypes() Then Return False

        ' For example, a source at 2,000,000 bit/s gives 2,400,000 for the output; an image source
        ' at the default 900,000 gives 1,080,000.
        If wOutAvgBitrate > 0 Then
            VideoOutMediaType.SetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wOutAvgBitrate)
        Else
            Dim wNewBitrate As Integer
            wNewBitrate = CInt(Video_SourceAvgBitRate * 1.2)
            VideoOutMediaType.SetUINT32(MFAttributesClsid.MF_MT_AVG_BITRATE, wNewBitrate)
        End If

        'For images, the SourceReader needs to be configured with a track duration value (which defines final timestamps of frames)
        If wIsImage Then
            ' Must be set before WriteLoop, since ReadSample stops at this length; for example,
            ' 95,500 ms of audio gives 95.5 s, which at 40 ms per frame is 2388 frames.
            CType(VideoSrcReader, ImageSourceReader).TrackDuration = wAudioDurationMS / 1000 'MS to SECS
        End If

        Dim tmpstatecheck As Boolean

        tmpstatecheck = CreateSinkWriter(outVideoFilePath)

        If tmpstatecheck Then
            Ready = True
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' CInt rounds to the nearest whole millisecond.
    ''' </summary>
    Public ReadOnly Property DurationMS As Integer
        Get
            If wVideoDurationMS > wAudioDurationMS Then
                Return CInt(wVideoDurationMS)
            Else
                Return CInt(wAudioDurationMS)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The video output type takes the source type's attributes plus the H.264 Main profile value.
    ''' The audio output type is AAC at 48 kHz, 16 bits and 2 channels, at the rate in AAC_kbps.
    ''' CreateATF_TSC is always True, so it does not change the result.
    ''' </summary>
    Private Function CreateOutputTypes() As Boolean
        Dim tmpstatecheck As Boolean
        Dim CreateATF_TSC As Boolean = True
        tmpstatecheck = True

        If VideoSrcMediaType IsNot Nothing Then
            VideoOutMediaType = CopyVideoMediaAttributes(VideoSrcMediaType)

            VideoOutMediaType.SetUINT32(MFAttributesClsid.MF_MT_MPEG2_PROFILE, eAVEncH264VProfile_Main)
            tmpstatecheck = tmpstatecheck And (Not VideoOutMediaType Is Nothing)
        End If

        If AudioSrcMediaType IsNot Nothing Then

            hr = MFExtern.MFCreateMediaType(AudioOutMediaType)
            If hr = Success Then
                tmpstatecheck = SetAACMediaType(AudioOutMediaType, 48000, 16, 2, AAC_kbps)
                tmpstatecheck = tmpstatecheck And CreateATF_TSC
            End If

        End If

        Return tmpstatecheck
    End Function

    ''' <summary>
    ''' Raised on the WriteLoop thread for every successful read, including reads that return no
    ''' sample, with the read timestamp in milliseconds.
    ''' </summary>
    Public Event SampleProcessed(TimeStampMS As Double)
    ''' <summary>
    ''' Builds a slot list with video first and audio second, then calls BeginWriting. It then loops
    ''' over the slots, reading one sample from each live stream and writing it to its sink stream.
    ''' The loop ends when every stream has reported end of stream, on a read failure or unhandled
    ''' flag, or on cancel. Finalize_ runs after every one of these exits, and the return value is
    ''' False if the loop ended on an error.
    ''' </summary>
    Public Function WriteLoop() As Boolean
        If Not Ready Then Return False

        ' The local arrays have 11 slots, but only slots 0 and 1 are ever filled.
        Dim SAMPLE_DUR_MS As Integer = 50
        Dim vNoMoreSamples As Boolean
        Dim wCohesive As Boolean = True
        Dim vStreamStopped(10) As Boolean
        Dim check_StreamStopped(10) As Boolean
        Dim wStreamIndex(10) As Integer
        Dim IdleStream(10) As Boolean

        Dim sinkStreamIndex(10) As Integer
        Dim wSrcReaders(10) As MediaFoundation.ReadWrite.IMFSourceReader
        Dim streams_lastTimeStampMS(10) As Double

        Dim cohesionMS As Double = 400 'Maximum limit a stream can drift before updates are skipped to catch-up
        Dim maxStreamIndex As Integer = -1

        If sinkVideoStreamI <> -1 Then
            maxStreamIndex += 1
            wStreamIndex(maxStreamIndex) = MF_SOURCE_READER_FIRST_VIDEO_STREAM
            sinkStreamIndex(maxStreamIndex) = sinkVideoStreamI
            wSrcReaders(maxStreamIndex) = VideoSrcReader
        End If

        If sinkAudioStreamI <> -1 Then
            maxStreamIndex += 1
            wStreamIndex(maxStreamIndex) = MF_SOURCE_READER_FIRST_AUDIO_STREAM
            sinkStreamIndex(maxStreamIndex) = sinkAudioStreamI
            wSrcReaders(maxStreamIndex) = AudioSrcReader
        End If

        If maxStreamIndex = -1 Then Throw New Exception("WriteLoop: No streams set")


        hr = sinkWriter.BeginWriting()

        Do
            vNoMoreSamples = True

            IdleStream(0) = False
            IdleStream(1) = False

            ' Drift control applies only when both streams exist. If their last timestamps differ
            ' by more than cohesionMS, the stream that is ahead sits out this pass. For example,
            ' video at 1200 ms and audio at 700 ms differ by 500, so video is skipped until audio
            ' gets within 400 ms.
            If maxStreamIndex + 1 = 2 Then
                If Not (check_StreamStopped(0) Or check_StreamStopped(1)) Then
                    If Math.Abs(streams_lastTimeStampMS(0) - streams_lastTimeStampMS(1)) > cohesionMS Then
                        If streams_lastTimeStampMS(0) > streams_lastTimeStampMS(1) Then
                            IdleStream(0) = True
                        Else
                            IdleStream(1) = True
                        End If
                    End If
                End If
            End If


            For i As Integer = 0 To maxStreamIndex
                ' An idle stream still clears vNoMoreSamples, so the loop keeps going while it
                ' waits for the other stream to catch up.
                If check_StreamStopped(i) Then Continue For

                vNoMoreSamples = False
                If IdleStream(i) Then Continue For

                Dim pSample As IMFSample = Nothing
                Dim llTimeStamp As Long
                Dim dwFlags As ReadWrite.MF_SOURCE_READER_FLAG
                ' Control flags of 0 make this a blocking read that returns one sample or one
                ' status per call.
                hr = wSrcReaders(i).ReadSample(wStreamIndex(i), 0, Nothing, dwFlags, llTimeStamp, pSample)

                If hr = Success Then
                    RaiseEvent SampleProcessed(llTimeStamp / 10000)

                    If pSample IsNot Nothing Then
                        Dim sampleDUR As Long
                        hr = pSample.GetSampleDuration(sampleDUR)

                        ' Converts 100 ns units to milliseconds; for example, 400,000 becomes 40
                        ' ms.
                        Dim sampleTS_MS As Double = CDbl(llTimeStamp / 10000)
                        Dim sampleDUR_MS As Double = CDbl(sampleDUR / 10000)

                        streams_lastTimeStampMS(i) = sampleTS_MS

                        ' Only the first sample of each stream is marked as a discontinuity; the
                        ' flag array then records that the mark was made.
                        If Not vStreamStopped(i) Then
                            hr = pSample.SetUINT32(MFAttributesClsid.MFSampleExtension_Discontinuity, 1)
                            If hr <> Success Then
                                MFError.ThrowExceptionForHR(hr)
                                wCohesive = False
                                Exit Do
                            End If
                            vStreamStopped(i) = True
                        End If

                        ' A failed write raises an exception out of WriteLoop instead of setting
                        ' wCohesive.
                        hr = sinkWriter.WriteSample(sinkStreamIndex(i), pSample)
                        MFError.ThrowExceptionForHR(hr)

                        'A known memory leak earlier occured when WMF/IMF samples had bitmap buffers locked into the process by the driver,
                        'if in Windows 7+ releasing pSample doesnt also release the internal buffer, then a different mechanism will have to be devised

                        ReleaseCom(pSample)

                    Else
                        ' A stream has ended
                        Select Case dwFlags
                            ' Select compares the whole flag value, so a combination of flags goes
                            ' to Case Else and ends the loop as a failure.
                            Case ReadWrite.MF_SOURCE_READER_FLAG.[Error]
                                wCohesive = False
                                Exit Do

                            Case ReadWrite.MF_SOURCE_READER_FLAG.EndOfStream
                                ' The stream is left out of later passes, and the sink is told its
                                ' segment has ended.
                                check_StreamStopped(i) = True
                                hr = sinkWriter.NotifyEndOfSegment(sinkStreamIndex(i))

                            Case ReadWrite.MF_SOURCE_READER_FLAG.StreamTick
                                ' Passes the reader's gap notice on, so the sink knows there is no
                                ' data for this stream up to the timestamp.
                                hr = sinkWriter.SendStreamTick(sinkStreamIndex(i), llTimeStamp)

                            Case Else
                                wCohesive = False
                                Exit Do
                        End Select
                    End If
                Else
                    ' A failed read ends the loop; reading the same stream again would fail forever.
                    wCohesive = False
                    Exit Do
                End If

            Next

            ' Cancel is honoured only between passes, after each stream has had its read.
            If CancelEncoding Then Exit Do

        Loop While Not vNoMoreSamples

        For iW As Integer = 0 To maxStreamIndex
        Next

        ' Completes the output file; after this the sink writer accepts no more samples, so a
        ' second WriteLoop on the same instance cannot write.
        sinkWriter.Finalize_()

        Return wCohesive

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ''' <summary>
    ''' Releases the COM readers, media types and sink writer once. An ImageSourceReader is a .NET
    ''' object rather than a COM object, so ReleaseCom is skipped for it.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then

            If VideoSrcReader IsNot Nothing Then
                If TypeOf VideoSrcReader Is ImageSourceReader Then

                Else
                    ReleaseCom(VideoSrcReader)

                End If
            End If
            If VideoSrcMediaType IsNot Nothing Then ReleaseCom(VideoSrcMediaType)
            If VideoOutMediaType IsNot Nothing Then ReleaseCom(VideoOutMediaType)

            If AudioSrcReader IsNot Nothing Then ReleaseCom(AudioSrcReader)
            If AudioSrcMediaType IsNot Nothing Then ReleaseCom(AudioSrcMediaType)
            If AudioOutMediaType IsNot Nothing Then ReleaseCom(AudioOutMediaType)

            ' The sink writer is released last, after the media types that were used to configure
            ' its streams.
            If sinkWriter IsNot Nothing Then ReleaseCom(sinkWriter)

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
