' Stand-in for the Media Foundation interop library's core interfaces (Windows only, not served):
' attribute stores, media types, samples and memory buffers. AttributeStore, Sample and
' MemoryBuffer (MFObjects.vb) implement them.
Imports MediaFoundation.Misc

Public Interface IMFAttributes
    Function GetItem(ByVal guidKey As Guid, ByVal pValue As PropVariant) As HResult
    Function SetItem(ByVal guidKey As Guid, ByVal Value As ConstPropVariant) As HResult
    Function GetUINT32(ByVal guidKey As Guid, ByRef punValue As Integer) As HResult
    Function SetUINT32(ByVal guidKey As Guid, ByVal unValue As Integer) As HResult
    Function SetGUID(ByVal guidKey As Guid, ByVal guidValue As Guid) As HResult
    Function GetCount(ByRef pcItems As Integer) As HResult
    Function GetItemByIndex(ByVal unIndex As Integer, ByRef pguidKey As Guid, ByVal pValue As PropVariant) As HResult
    Function CopyAllItems(ByVal pDest As IMFAttributes) As HResult
End Interface

Public Interface IMFMediaType
    Inherits IMFAttributes
End Interface

Public Interface IMFSample
    Inherits IMFAttributes
    Function SetSampleTime(ByVal hnsSampleTime As Long) As HResult
    Function GetSampleDuration(ByRef phnsSampleDuration As Long) As HResult
    Function SetSampleDuration(ByVal hnsSampleDuration As Long) As HResult
    Function GetBufferByIndex(ByVal dwIndex As Integer, ByRef ppBuffer As IMFMediaBuffer) As HResult
    Function ConvertToContiguousBuffer(ByRef ppBuffer As IMFMediaBuffer) As HResult
    Function AddBuffer(ByVal pBuffer As IMFMediaBuffer) As HResult
    Function RemoveAllBuffers() As HResult
End Interface

''' <summary>A block of unmanaged memory: Lock hands out its address, so callers copy through it.</summary>
Public Interface IMFMediaBuffer
    Function Lock(ByRef ppbBuffer As IntPtr, ByRef pcbMaxLength As Integer, ByRef pcbCurrentLength As Integer) As HResult
    Function Unlock() As HResult
    Function GetCurrentLength(ByRef pcbCurrentLength As Integer) As HResult
    Function SetCurrentLength(ByVal cbCurrentLength As Integer) As HResult
End Interface
