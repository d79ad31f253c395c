' Stand-in for Media Foundation's exported functions (Windows only, not served): start-up, object
' creation, transform lookup and the packed size/ratio attribute helpers.
Imports MediaFoundation.Misc
Imports MediaFoundation.Transform

Partial Public Class MFExtern

    ''' <summary>Nothing needs starting: the objects are managed, the codecs are ffmpeg's.</summary>
    Public Shared Function MFStartup(ByVal Version As Integer, ByVal dwFlags As MFStartup) As HResult
        Return HResult.S_OK
    End Function
    Public Shared Function MFShutdown() As HResult
        Return HResult.S_OK
    End Function
    Public Shared Function MFCreateAttributes(ByRef ppMFAttributes As IMFAttributes, ByVal cInitialSize As Integer) As HResult
        ppMFAttributes = New AttributeStore
        Return HResult.S_OK
    End Function
    Public Shared Function MFCreateMediaType(ByRef ppMFType As IMFMediaType) As HResult
        ppMFType = New MediaType
        Return HResult.S_OK
    End Function
    Public Shared Function MFCreateSample(ByRef ppIMFSample As IMFSample) As HResult
        ppIMFSample = New Sample
        Return HResult.S_OK
    End Function
    Public Shared Function MFCreateMemoryBuffer(ByVal cbMaxLength As Integer, ByRef ppBuffer As IMFMediaBuffer) As HResult
        ppBuffer = New MemoryBuffer(cbMaxLength)
        Return HResult.S_OK
    End Function

    ''' <summary>Knows the transforms of this stand-in, by their class id; the type lists are not filled.</summary>
    Public Shared Function MFTGetInfo(ByVal clsidMFT As Guid, ByRef pszName As String, ByVal ppInputTypes As Object, ByVal pcInputTypes As Object, ByVal ppOutputTypes As Object, ByVal pcOutputTypes As Object, ByVal ppAttributes As IntPtr) As HResult
        If clsidMFT <> GetType(AACEncoderMFT).GUID Then Return HResult.ERROR_FILE_NOT_FOUND
        pszName = "AAC encoder (ffmpeg)"
        Return HResult.S_OK
    End Function

    ''' <summary>Width and height (or numerator and denominator) packed in one 64-bit value, high part first.</summary>
    Public Shared Function MFSetAttributeSize(ByVal pAttributes As IMFAttributes, ByVal guidKey As Guid, ByVal unWidth As Integer, ByVal unHeight As Integer) As HResult
        Return pAttributes.SetItem(guidKey, New PropVariant(CObj((CULng(CUInt(unWidth)) << 32) Or CUInt(unHeight))))
    End Function
    Public Shared Function MFGetAttributeSize(ByVal pAttributes As IMFAttributes, ByVal guidKey As Guid, ByRef punWidth As Integer, ByRef punHeight As Integer) As HResult
        Dim wValue As New PropVariant
        Dim hr As HResult = pAttributes.GetItem(guidKey, wValue)
        If hr <> HResult.S_OK Then Return hr
        punWidth = CInt(wValue.GetULong() >> 32)
        punHeight = CInt(wValue.GetULong() And &HFFFFFFFFUL)
        Return HResult.S_OK
    End Function
    Public Shared Function MFSetAttributeRatio(ByVal pAttributes As IMFAttributes, ByVal guidKey As Guid, ByVal unNumerator As Integer, ByVal unDenominator As Integer) As HResult
        Return MFSetAttributeSize(pAttributes, guidKey, unNumerator, unDenominator)
    End Function
    Public Shared Function MFGetAttributeRatio(ByVal pAttributes As IMFAttributes, ByVal guidKey As Guid, ByRef punNumerator As Integer, ByRef punDenominator As Integer) As HResult
        Return MFGetAttributeSize(pAttributes, guidKey, punNumerator, punDenominator)
    End Function

    ''' <summary>Frames per second as a reduced fraction of the frame time in 100 ns units.</summary>
    Public Shared Function MFAverageTimePerFrameToFrameRate(ByVal unAverageTimePerFrame As Long, ByRef punNumerator As Integer, ByRef punDenominator As Integer) As HResult
        If unAverageTimePerFrame <= 0 Then Return HResult.E_INVALIDARG
        Dim a As Long = 10000000L, b As Long = unAverageTimePerFrame
        Do While b <> 0
            Dim t As Long = a Mod b : a = b : b = t
        Loop
        punNumerator = CInt(10000000L \ a)
        punDenominator = CInt(unAverageTimePerFrame \ a)
        Return HResult.S_OK
    End Function

End Class
