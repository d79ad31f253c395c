Imports MediaFoundation
Imports MediaFoundation.Misc
Imports MediaFoundation.ReadWrite
Imports MediaFoundation.MFAttributesClsid

''' <summary>
''' Reads a video file through a Media Foundation source reader: the first video stream as RGB32
''' frames and the first audio stream as 16-bit stereo PCM at the file's own sample rate.
''' ReadLoop raises BufferReady for each sample, in time order across both streams.
''' </summary>
Public Class clsSourceReader
    Implements IDisposable

    Public Enum MajorType
        Audio
        Video
    End Enum

    ''' <summary>timeStamp is in 100 ns units.</summary>
    Public Event BufferReady(sampleMajorType As MajorType, timeStamp As Long, wMediaSample As IMFSample)

    Const MF_SOURCE_READER_FIRST_VIDEO_STREAM As Integer = &HFFFFFFFC
    Const MF_SOURCE_READER_FIRST_AUDIO_STREAM As Integer = &HFFFFFFFD
    Const MF_SOURCE_READER_ANY_STREAM As Integer = &HFFFFFFFE
    Const MF_SOURCE_READER_ALL_STREAMS As Integer = &HFFFFFFFE
    Const MF_SOURCE_READER_MEDIASOURCE As Integer = &HFFFFFFFF

    Private Reader As IMFSourceReader
    Private StreamTypes As New Dictionary(Of Integer, MajorType)
    Private SelectedStreams As Integer

    Public hr As Integer

    Private wDurationMS As Double
    Private wAudioSampleRate As Integer = -1
    Private wWidth, wHeight, wStride As Integer

    Public ReadOnly Property DurarionMS As Double
        Get
            Return wDurationMS
        End Get
    End Property

    ''' <summary>-1 when the file has no audio stream that can be read as PCM.</summary>
    Public ReadOnly Property Audio_SampleRate As Integer
        Get
            Return wAudioSampleRate
        End Get
    End Property

    Public ReadOnly Property Video_Width As Integer
        Get
            Return wWidth
        End Get
    End Property

    Public ReadOnly Property Video_Height As Integer
        Get
            Return wHeight
        End Get
    End Property

    ''' <summary>Bytes per row: positive for top-down rows, negative for bottom-up rows.</summary>
    Public ReadOnly Property Video_Stride As Integer
        Get
            Return wStride
        End Get
    End Property

    ''' <summary>
    ''' Opens the file and selects its first video and first audio stream with their output types.
    ''' False when the file can't be opened or holds neither stream; hr then tells why.
    ''' </summary>
    Public Function LoadFile(ByVal FilePath As String) As Boolean
        hr = MFExtern.MFCreateSourceReaderFromURL(FilePath, Nothing, Reader)
        If hr <> 0 Then Return False
        Reader.SetStreamSelection(MF_SOURCE_READER_ALL_STREAMS, False)

        Dim wType As IMFMediaType = Nothing
        If SelectStream(MF_SOURCE_READER_FIRST_VIDEO_STREAM, MFMediaType.Video, MFMediaType.RGB32, 0, 0) Then
            Reader.GetCurrentMediaType(MF_SOURCE_READER_FIRST_VIDEO_STREAM, wType)
            MFExtern.MFGetAttributeSize(wType, MF_MT_FRAME_SIZE, wWidth, wHeight)
            If wType.GetUINT32(MF_MT_DEFAULT_STRIDE, wStride) <> 0 Then wStride = wWidth * 4
        End If

        If Reader.GetNativeMediaType(MF_SOURCE_READER_FIRST_AUDIO_STREAM, 0, wType) = 0 Then
            Dim wRate As Integer
            wType.GetUINT32(MF_MT_AUDIO_SAMPLES_PER_SECOND, wRate)
            If SelectStream(MF_SOURCE_READER_FIRST_AUDIO_STREAM, MFMediaType.Audio, MFMediaType.PCM, wRate, 2) Then
                wAudioSampleRate = wRate
            End If
        End If

        If SelectedStreams = 0 Then
            hr = HResult.MF_E_INVALIDMEDIATYPE
            Return False
        End If

        Dim wDuration As New PropVariant
        If Reader.GetPresentationAttribute(MF_SOURCE_READER_MEDIASOURCE, MF_PD_DURATION, wDuration) = 0 Then
            wDurationMS = wDuration.GetULong() / 10000
        End If
        hr = 0
        Return True
    End Function

    ''' <summary>Selects a stream with the given output type; a stream that refuses it stays unselected.</summary>
    Private Function SelectStream(ByVal StreamIndex As Integer, ByVal Major As Guid, ByVal Subtype As Guid, ByVal SampleRate As Integer, ByVal Channels As Integer) As Boolean
        If Reader.SetStreamSelection(StreamIndex, True) <> 0 Then Return False
        Dim wType As IMFMediaType = Nothing
        MFExtern.MFCreateMediaType(wType)
        wType.SetGUID(MF_MT_MAJOR_TYPE, Major)
        wType.SetGUID(MF_MT_SUBTYPE, Subtype)
        If Major = MFMediaType.Audio Then
            wType.SetUINT32(MF_MT_AUDIO_BITS_PER_SAMPLE, 16)
            wType.SetUINT32(MF_MT_AUDIO_SAMPLES_PER_SECOND, SampleRate)
            wType.SetUINT32(MF_MT_AUDIO_NUM_CHANNELS, Channels)
        End If
        If Reader.SetCurrentMediaType(StreamIndex, Nothing, wType) <> 0 Then
            Reader.SetStreamSelection(StreamIndex, False)
            Return False
        End If
        SelectedStreams += 1
        Return True
    End Function

    ''' <summary>
    ''' Reads every selected stream to its end. False on a failed read or a stream error, with the
    ''' result in hr.
    ''' </summary>
    Public Function ReadLoop() As Boolean
        Dim wRemaining As Integer = SelectedStreams
        Do While wRemaining > 0
            Dim wIndex As Integer
            Dim wFlags As MF_SOURCE_READER_FLAG
            Dim wTimeStamp As Long
            Dim wSample As IMFSample = Nothing
            hr = Reader.ReadSample(MF_SOURCE_READER_ANY_STREAM, 0, wIndex, wFlags, wTimeStamp, wSample)
            If hr <> 0 Then Return False
            If (wFlags And MF_SOURCE_READER_FLAG.Error) <> 0 Then
                hr = HResult.MF_E_UNEXPECTED
                Return False
            End If
            If wSample IsNot Nothing Then
                RaiseEvent BufferReady(StreamType(wIndex), wTimeStamp, wSample)
                ReleaseCom(wSample)
            End If
            If (wFlags And MF_SOURCE_READER_FLAG.EndOfStream) <> 0 Then wRemaining -= 1
        Loop
        Return True
    End Function

    Private Function StreamType(ByVal StreamIndex As Integer) As MajorType
        If Not StreamTypes.ContainsKey(StreamIndex) Then
            Dim wType As IMFMediaType = Nothing
            Dim wMajor As New PropVariant
            Reader.GetCurrentMediaType(StreamIndex, wType)
            wType.GetItem(MF_MT_MAJOR_TYPE, wMajor)
            StreamTypes(StreamIndex) = If(wMajor.GetGuid() = MFMediaType.Video, MajorType.Video, MajorType.Audio)
        End If
        Return StreamTypes(StreamIndex)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Reader IsNot Nothing Then ReleaseCom(Reader)
        Reader = Nothing
    End Sub

End Class
