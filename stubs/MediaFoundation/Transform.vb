' Stand-in for Media Foundation's transform interface and its structures (Windows only, not
' served). The transform this stand-in has is AACEncoderMFT (TransformAAC.vb).
Namespace Transform

    Public Interface IMFTransform
        Function GetInputStreamInfo(ByVal dwInputStreamID As Integer, ByRef pStreamInfo As MFTInputStreamInfo) As HResult
        Function GetOutputStreamInfo(ByVal dwOutputStreamID As Integer, ByRef pStreamInfo As MFTOutputStreamInfo) As HResult
        Function SetInputType(ByVal dwInputStreamID As Integer, ByVal pType As IMFMediaType, ByVal dwFlags As Integer) As HResult
        Function SetOutputType(ByVal dwOutputStreamID As Integer, ByVal pType As IMFMediaType, ByVal dwFlags As Integer) As HResult
        Function GetOutputStatus(ByRef pdwFlags As MFTOutputStatusFlags) As HResult
        Function ProcessMessage(ByVal eMessage As MFTMessageType, ByVal ulParam As IntPtr) As HResult
        Function ProcessInput(ByVal dwInputStreamID As Integer, ByVal pSample As IMFSample, ByVal dwFlags As Integer) As HResult
        Function ProcessOutput(ByVal dwFlags As Integer, ByVal cOutputBufferCount As Integer, ByVal pOutputSamples As MFTOutputDataBuffer(), ByRef pdwStatus As ProcessOutputStatus) As HResult
    End Interface

    ''' <summary>cbSize: the smallest input block, in bytes.</summary>
    Public Structure MFTInputStreamInfo
        Public cbSize As Integer
    End Structure

    ''' <summary>cbSize: the largest output sample, in bytes.</summary>
    Public Structure MFTOutputStreamInfo
        Public cbSize As Integer
    End Structure

    ''' <summary>pSample is the IUnknown of the caller's sample, which ProcessOutput fills.</summary>
    Public Structure MFTOutputDataBuffer
        Public dwStreamID As Integer
        Public pSample As IntPtr
        Public dwStatus As Integer
        Public pEvents As IntPtr
    End Structure

    Public Enum MFTMessageType As Integer
        CommandDrain = 1
        NotifyBeginStreaming = &H10000000
        NotifyEndOfStream = &H10000002
    End Enum

    Public Enum MFTOutputStatusFlags As Integer
        None = 0
        SampleReady = 1
    End Enum

    Public Enum ProcessOutputStatus As Integer
        None = 0
    End Enum

End Namespace
