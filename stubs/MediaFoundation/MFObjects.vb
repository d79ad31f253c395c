' Stand-in for Media Foundation's in-memory objects (Windows only, not served): attribute stores,
' media types, samples and memory buffers, created through MFExtern.
Imports MediaFoundation.Misc

''' <summary>Attributes kept by key; values are stored as they are set.</summary>
Public Class AttributeStore
    Implements IMFAttributes
    Protected Friend ReadOnly Items As New Dictionary(Of Guid, Object)

    Public Function GetItem(ByVal guidKey As Guid, ByVal pValue As PropVariant) As HResult Implements IMFAttributes.GetItem
        If Not Items.ContainsKey(guidKey) Then Return HResult.MF_E_ATTRIBUTENOTFOUND
        If pValue IsNot Nothing Then pValue.Value = Items(guidKey)
        Return HResult.S_OK
    End Function
    Public Function SetItem(ByVal guidKey As Guid, ByVal Value As ConstPropVariant) As HResult Implements IMFAttributes.SetItem
        Items(guidKey) = Value.Value
        Return HResult.S_OK
    End Function
    ''' <summary>
    ''' Any stored value that converts to an integer is returned, and a Guid makes Convert.ToInt32
    ''' throw. Media Foundation instead returns MF_E_INVALIDTYPE when the attribute is not a UINT32.
    ''' </summary>
    Public Function GetUINT32(ByVal guidKey As Guid, ByRef punValue As Integer) As HResult Implements IMFAttributes.GetUINT32
        If Not Items.ContainsKey(guidKey) Then Return HResult.MF_E_ATTRIBUTENOTFOUND
        punValue = Convert.ToInt32(Items(guidKey))
        Return HResult.S_OK
    End Function
    Public Function SetUINT32(ByVal guidKey As Guid, ByVal unValue As Integer) As HResult Implements IMFAttributes.SetUINT32
        Items(guidKey) = unValue
        Return HResult.S_OK
    End Function
    Public Function SetGUID(ByVal guidKey As Guid, ByVal guidValue As Guid) As HResult Implements IMFAttributes.SetGUID
        Items(guidKey) = guidValue
        Return HResult.S_OK
    End Function
    Public Function GetCount(ByRef pcItems As Integer) As HResult Implements IMFAttributes.GetCount
        pcItems = Items.Count
        Return HResult.S_OK
    End Function
    Public Function GetItemByIndex(ByVal unIndex As Integer, ByRef pguidKey As Guid, ByVal pValue As PropVariant) As HResult Implements IMFAttributes.GetItemByIndex
        If unIndex < 0 OrElse unIndex >= Items.Count Then Return HResult.E_INVALIDARG
        pguidKey = Items.Keys(unIndex)
        Return GetItem(pguidKey, pValue)
    End Function
    ''' <summary>
    ''' Items already in pDest are kept, and only equal keys are overwritten. Media Foundation's
    ''' CopyAllItems deletes every attribute of the destination first.
    ''' </summary>
    Public Function CopyAllItems(ByVal pDest As IMFAttributes) As HResult Implements IMFAttributes.CopyAllItems
        For Each wItem In Items
            pDest.SetItem(wItem.Key, New PropVariant(wItem.Value))
        Next
        Return HResult.S_OK
    End Function
End Class

Public Class MediaType
    Inherits AttributeStore
    Implements IMFMediaType
End Class

''' <summary>A media sample: attributes, a time, a duration and a list of buffers.</summary>
Public Class Sample
    Inherits AttributeStore
    Implements IMFSample
    Private ReadOnly Buffers As New List(Of IMFMediaBuffer)
    Private SampleTime As Long
    Private SampleDuration As Long

    Public Function SetSampleTime(ByVal hnsSampleTime As Long) As HResult Implements IMFSample.SetSampleTime
        SampleTime = hnsSampleTime
        Return HResult.S_OK
    End Function
    ''' <summary>
    ''' A duration that was never set gives 0 with S_OK in this stub, where Media Foundation returns
    ''' MF_E_NO_SAMPLE_DURATION.
    ''' </summary>
    Public Function GetSampleDuration(ByRef phnsSampleDuration As Long) As HResult Implements IMFSample.GetSampleDuration
        phnsSampleDuration = SampleDuration
        Return HResult.S_OK
    End Function
    Public Function SetSampleDuration(ByVal hnsSampleDuration As Long) As HResult Implements IMFSample.SetSampleDuration
        SampleDuration = hnsSampleDuration
        Return HResult.S_OK
    End Function
    Public Function GetBufferByIndex(ByVal dwIndex As Integer, ByRef ppBuffer As IMFMediaBuffer) As HResult Implements IMFSample.GetBufferByIndex
        If dwIndex < 0 OrElse dwIndex >= Buffers.Count Then Return HResult.MF_E_INVALIDINDEX
        ppBuffer = Buffers(dwIndex)
        Return HResult.S_OK
    End Function
    ''' <summary>One buffer is handed out as it is; several are copied into a new one.</summary>
    Public Function ConvertToContiguousBuffer(ByRef ppBuffer As IMFMediaBuffer) As HResult Implements IMFSample.ConvertToContiguousBuffer
        If Buffers.Count = 0 Then Return HResult.MF_E_INVALIDINDEX
        If Buffers.Count = 1 Then ppBuffer = Buffers(0) : Return HResult.S_OK
        Dim wTotal As Integer = 0, wLen As Integer
        For Each b As IMFMediaBuffer In Buffers
            b.GetCurrentLength(wLen) : wTotal += wLen
        Next
        Dim wTarget As New MemoryBuffer(wTotal)
        Dim wPos As Integer = 0, pSrc As IntPtr, wMax As Integer
        For Each b As IMFMediaBuffer In Buffers
            b.Lock(pSrc, wMax, wLen)
            Dim wBytes(wLen - 1) As Byte
            Marshal.Copy(pSrc, wBytes, 0, wLen)
            Marshal.Copy(wBytes, 0, wTarget.Data + wPos, wLen)
            b.Unlock() : wPos += wLen
        Next
        wTarget.SetCurrentLength(wTotal)
        Buffers.Clear() : Buffers.Add(wTarget)
        ppBuffer = wTarget
        Return HResult.S_OK
    End Function
    Public Function AddBuffer(ByVal pBuffer As IMFMediaBuffer) As HResult Implements IMFSample.AddBuffer
        Buffers.Add(pBuffer)
        Return HResult.S_OK
    End Function
    Public Function RemoveAllBuffers() As HResult Implements IMFSample.RemoveAllBuffers
        Buffers.Clear()
        Return HResult.S_OK
    End Function
End Class

''' <summary>Unmanaged memory of a fixed size, freed when the buffer is collected.</summary>
Public Class MemoryBuffer
    Implements IMFMediaBuffer
    Protected Friend ReadOnly Data As IntPtr
    Private ReadOnly MaxLength As Integer
    Private CurrentLength As Integer

    Public Sub New(ByVal MaxLength As Integer)
        Me.MaxLength = MaxLength
        Data = Marshal.AllocHGlobal(Math.Max(MaxLength, 1))
    End Sub
    Protected Overrides Sub Finalize()
        Marshal.FreeHGlobal(Data)
    End Sub
    Public Function Lock(ByRef ppbBuffer As IntPtr, ByRef pcbMaxLength As Integer, ByRef pcbCurrentLength As Integer) As HResult Implements IMFMediaBuffer.Lock
        ppbBuffer = Data : pcbMaxLength = MaxLength : pcbCurrentLength = CurrentLength
        Return HResult.S_OK
    End Function
    Public Function Unlock() As HResult Implements IMFMediaBuffer.Unlock
        Return HResult.S_OK
    End Function
    Public Function GetCurrentLength(ByRef pcbCurrentLength As Integer) As HResult Implements IMFMediaBuffer.GetCurrentLength
        pcbCurrentLength = CurrentLength
        Return HResult.S_OK
    End Function
    Public Function SetCurrentLength(ByVal cbCurrentLength As Integer) As HResult Implements IMFMediaBuffer.SetCurrentLength
        If cbCurrentLength < 0 OrElse cbCurrentLength > MaxLength Then Return HResult.E_INVALIDARG
        CurrentLength = cbCurrentLength
        Return HResult.S_OK
    End Function
End Class
