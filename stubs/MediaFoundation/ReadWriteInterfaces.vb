' Stand-in for the Media Foundation interop library's source reader and sink writer interfaces
' (Windows only, not served).
' SourceReader (ReadWriteSourceReader.vb) and SinkWriter (ReadWriteSinkWriter.vb) implement them.
Imports MediaFoundation.Misc

Namespace ReadWrite

    <Flags()> Public Enum MF_SOURCE_READER_FLAG
        None = 0
        [Error] = 1
        EndOfStream = 2
        NewStream = 4
        NativeMediaTypeChanged = &H10
        CurrentMediaTypeChanged = &H20
        StreamTick = &H100
        AllEffectsRemoved = &H200
    End Enum

    <Flags()> Public Enum MF_SOURCE_READER_CONTROL_FLAG
        None = 0
        Drain = 1
    End Enum

    Public Interface IMFSourceReader
        Function GetStreamSelection(ByVal dwStreamIndex As Integer, ByRef pfSelected As Boolean) As HResult
        Function SetStreamSelection(ByVal dwStreamIndex As Integer, ByVal fSelected As Boolean) As HResult
        Function GetNativeMediaType(ByVal dwStreamIndex As Integer, ByVal dwMediaTypeIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult
        Function GetCurrentMediaType(ByVal dwStreamIndex As Integer, ByRef ppMediaType As IMFMediaType) As HResult
        Function SetCurrentMediaType(ByVal dwStreamIndex As Integer, ByVal pdwReserved As MFInt, ByVal pMediaType As IMFMediaType) As HResult
        Function SetCurrentPosition(ByVal guidTimeFormat As Guid, ByVal varPosition As ConstPropVariant) As HResult
        Function ReadSample(ByVal dwStreamIndex As Integer, ByVal dwControlFlags As MF_SOURCE_READER_CONTROL_FLAG, ByRef pdwActualStreamIndex As Integer, ByRef pdwStreamFlags As MF_SOURCE_READER_FLAG, ByRef pllTimestamp As Long, ByRef ppSample As IMFSample) As HResult
        Function Flush(ByVal dwStreamIndex As Integer) As HResult
        Function GetServiceForStream(ByVal dwStreamIndex As Integer, ByVal guidService As Guid, ByVal riid As Guid, ByRef ppvObject As Object) As HResult
        Function GetPresentationAttribute(ByVal dwStreamIndex As Integer, ByVal guidAttribute As Guid, ByVal pvarAttribute As PropVariant) As HResult
    End Interface

    ''' <summary>
    ''' Unlike Media Foundation's sink writer interface, this one has no PlaceMarker, Flush,
    ''' GetServiceForStream or GetStatistics.
    ''' </summary>
    Public Interface IMFSinkWriter
        Function AddStream(ByVal pTargetMediaType As IMFMediaType, ByRef pdwStreamIndex As Integer) As HResult
        Function SetInputMediaType(ByVal dwStreamIndex As Integer, ByVal pInputMediaType As IMFMediaType, ByVal pEncodingParameters As IMFAttributes) As HResult
        Function BeginWriting() As HResult
        Function WriteSample(ByVal dwStreamIndex As Integer, ByVal pSample As IMFSample) As HResult
        Function SendStreamTick(ByVal dwStreamIndex As Integer, ByVal llTimestamp As Long) As HResult
        Function NotifyEndOfSegment(ByVal dwStreamIndex As Integer) As HResult
        Function Finalize_() As HResult
    End Interface

End Namespace
