' Stand-in for the Media Foundation interop library's constants (Windows only, not served):
' result codes, start-up flags, media type and attribute keys. The attribute keys are this
' stand-in's own values; they only need to be distinct.

''' <summary>Result codes the interfaces return; 0 is success, negative values are failures.</summary>
Public Enum HResult As Integer
    ''' <summary>
    ''' Only these codes have members in this stub. Other results, such as S_FALSE, which the
    ''' interop library names, come back as bare numbers, and GetErrorText gives them only the
    ''' generic text.
    ''' </summary>
    S_OK = 0
    E_INVALIDARG = &H80070057
    ERROR_FILE_NOT_FOUND = &H80070002
    MF_E_BUFFERTOOSMALL = &HC00D36B1
    MF_E_INVALIDMEDIATYPE = &HC00D36B4
    MF_E_UNEXPECTED = &HC00D36BB
    MF_E_INVALIDINDEX = &HC00D36BF
    MF_E_INVALIDSTREAMNUMBER = &HC00D36B3
    MF_E_INVALIDREQUEST = &HC00D36B2
    MF_E_NO_MORE_TYPES = &HC00D36B9
    E_NOTIMPL = &H80004001
    MF_E_ATTRIBUTENOTFOUND = &HC00D36E6
    MF_E_TRANSFORM_NEED_MORE_INPUT = &HC00D6D72
End Enum

Public Enum MFStartup As Integer
    Full = 0
End Enum

''' <summary>Major types and subtypes. Format subtypes follow the FOURCC pattern.</summary>
Public Class MFMediaType
    Private Shared Function FourCC(ByVal Code As Integer) As Guid
        Return New Guid(Code, 0, &H10, &H80, 0, 0, &HAA, 0, &H38, &H9B, &H71)
    End Function
    Public Shared ReadOnly Audio As Guid = FourCC(&H73647561)   ' 'auds'
    Public Shared ReadOnly Video As Guid = FourCC(&H73646976)   ' 'vids'
    Public Shared ReadOnly Image As Guid = New Guid("023dd7c0-c7d0-4c2e-a332-92eff9c74050")
    Public Shared ReadOnly PCM As Guid = FourCC(1)              ' WAVE_FORMAT_PCM
    Public Shared ReadOnly AAC As Guid = FourCC(&H1610)         ' WAVE_FORMAT_MPEG_HEAAC
    Public Shared ReadOnly RGB32 As Guid = FourCC(22)
    Public Shared ReadOnly YUY2 As Guid = FourCC(&H32595559)
    Public Shared ReadOnly IYUV As Guid = FourCC(&H56555949)
    Public Shared ReadOnly I420 As Guid = FourCC(&H30323449)
    Public Shared ReadOnly NV12 As Guid = FourCC(&H3231564E)
    Public Shared ReadOnly YV12 As Guid = FourCC(&H32315659)
    Public Shared ReadOnly H264 As Guid = FourCC(&H34363248)
End Class

''' <summary>Attribute keys of media types, samples, descriptors and reader/writer options.</summary>
Public Class MFAttributesClsid
    Public Shared ReadOnly MF_MT_MAJOR_TYPE As New Guid("f569ddd3-63ed-41bc-a862-a2c853a67964")
    Public Shared ReadOnly MF_MT_SUBTYPE As New Guid("602196ed-a1ae-4203-bce0-f9629da38cbd")
    Public Shared ReadOnly MF_MT_AUDIO_BITS_PER_SAMPLE As New Guid("0fc1a326-f42a-4185-85f1-e3a655c59a9b")
    Public Shared ReadOnly MF_MT_AUDIO_SAMPLES_PER_SECOND As New Guid("49e81664-c0e0-47e2-bfc8-62067e35c695")
    Public Shared ReadOnly MF_MT_AUDIO_NUM_CHANNELS As New Guid("574cfcc3-0ad6-459f-8217-e1b5df4ed61d")
    Public Shared ReadOnly MF_MT_AUDIO_AVG_BYTES_PER_SECOND As New Guid("3b8e2fef-8a4b-4d73-b0cf-b899c88ab700")
    Public Shared ReadOnly MF_MT_ALL_SAMPLES_INDEPENDENT As New Guid("bf966df7-1ea9-4866-86ac-1ea20781c772")
    Public Shared ReadOnly MF_MT_INTERLACE_MODE As New Guid("29bf326d-8be8-4f34-9895-3c73e9d0797d")
    Public Shared ReadOnly MF_MT_AVG_BITRATE As New Guid("2b53f5b1-c471-48a0-9231-33db04f9f42c")
    Public Shared ReadOnly MF_MT_PIXEL_ASPECT_RATIO As New Guid("a8a7e5d4-2219-4752-b128-7e00f29c743b")
    Public Shared ReadOnly MF_MT_FRAME_SIZE As New Guid("f2bd08a1-de3f-4603-b36a-6cc6c56f5115")
    Public Shared ReadOnly MF_MT_FRAME_RATE As New Guid("ec135fbd-a179-4a98-996b-c4264b836cad")
    Public Shared ReadOnly MF_MT_SAMPLE_SIZE As New Guid("ac026429-bc3b-4046-9fbc-7475a92d71a5")
    Public Shared ReadOnly MF_MT_FIXED_SIZE_SAMPLES As New Guid("267a4974-a07d-4f07-a21f-8121c52f0beb")
    Public Shared ReadOnly MF_MT_DEFAULT_STRIDE As New Guid("78860db2-a033-4e32-8d65-645a52942ae8")
    Public Shared ReadOnly MF_MT_MPEG2_PROFILE As New Guid("6e3fd6b7-8f69-4d1d-a500-3f62f2b7a807")
    Public Shared ReadOnly MF_PD_DURATION As New Guid("8b2786f2-27d3-4cc6-81c6-60990c691e46")
    Public Shared ReadOnly MF_READWRITE_ENABLE_HARDWARE_TRANSFORMS As New Guid("5ffeac6c-ed1b-4c8d-8fc9-cc9b8e96f7ec")
    Public Shared ReadOnly MFSampleExtension_Discontinuity As New Guid("c50dfd22-d7ae-4570-b3f8-89723fda23da")
End Class
