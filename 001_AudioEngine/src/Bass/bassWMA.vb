' Declares entry points and constants of the BASS WMA add-on, basswma.dll, for Platform Invoke.
' The functions cover creating streams from files, reading tags, and encoding to a file, a network
' port or a publishing point. Each Declare maps a VB name onto the exported function through
' Alias, and handles, callbacks and user data pass as 32-bit Integers. The constants are error
' codes, configuration options, sync types, encoder flags, data-type codes, tag formats, and
' channel and tag types, each meaningful only with the call it belongs to.
Imports System.Runtime.InteropServices

Namespace Bass
Public Module bassWMA
    ''' <summary>
    ''' BASS_ERROR_WMA and BASS_ERROR_WMA_WM9 share the value 1001, so a test against either matches
    ''' the same code.
    ''' </summary>
    Public Const BASS_ERROR_WMA_LICENSE As Short = 1000 ' the file is protected
    Public Const BASS_ERROR_WMA As Short = 1001
    Public Const BASS_ERROR_WMA_WM9 As Short = 1001 ' WM9 is not supported
    Public Const BASS_ERROR_WMA_DENIED As Short = 1002 ' access denied (user/pass is invalid)
    Public Const BASS_ERROR_WMA_INDIVIDUAL As Short = 1004 ' individualization is needed
    Public Const BASS_ERROR_WMA_PUBINIT As Short = 1005 ' failed to init publishing

    ''' <summary>
    ''' Offset and length are 64-bit Long here, and the file name is marshalled as an ANSI string.
    ''' </summary>
    Public Declare Function BASS_WMA_StreamCreateFile64 Lib "basswma.dll" Alias "BASS_WMA_StreamCreateFile" (ByVal mem As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
    ''' <summary>
    ''' Offset and length are split into low and high 32-bit halves; for example, an offset of
    ''' 5,000,000,000 becomes high 1 and low 705,032,704. Strings in a plain Declare are marshalled
    ''' as ANSI.
    ''' </summary>
    Public Declare Function BASS_WMA_StreamCreateFileAuth64 Lib "basswma.dll" Alias "BASS_WMA_StreamCreateFileAuth" (ByVal mem As Integer, ByVal file As IntPtr, ByVal offset As Integer, ByVal offsethigh As Integer, ByVal length As Integer, ByVal lengthhigh As Integer, ByVal flags As Integer, ByVal user As String, ByVal pass As String) As Integer

    ''' <summary>
    ''' The parameter name system_Renamed is kept as it stands.
    ''' </summary>
    Public Declare Function BASS_WMA_StreamCreateFileUser Lib "basswma.dll" Alias "BASS_WMA_StreamCreateFileUser" (ByVal system_Renamed As Integer, ByVal flags As Integer, ByVal procs As Integer, ByVal user As Integer) As Integer

    Public Declare Function BASS_WMA_GetTags Lib "basswma.dll" Alias "BASS_WMA_GetTags" (ByVal file As String, ByVal flags As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeGetRates Lib "basswma.dll" Alias "BASS_WMA_EncodeGetRates" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeOpen Lib "basswma.dll" Alias "BASS_WMA_EncodeOpen" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeOpenFile Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenFile" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal file As String) As Integer
    Public Declare Function BASS_WMA_EncodeOpenNetwork Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenNetwork" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal port As Integer, ByVal clients As Integer) As Integer

    ''' <summary>
    ''' Because bitrates is ByRef, the native side receives the address of the Integer passed.
    ''' </summary>
    Public Declare Function BASS_WMA_EncodeOpenNetworkMulti Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenNetworkMulti" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByRef bitrates As Integer, ByVal port As Integer, ByVal clients As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeOpenPublish Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenPublish" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal bitrate As Integer, ByVal url As String, ByVal user As String, ByVal pass As String) As Integer

    Public Declare Function BASS_WMA_EncodeOpenPublishMulti Lib "basswma.dll" Alias "BASS_WMA_EncodeOpenPublishMulti" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByRef bitrates As Integer, ByVal url As String, ByVal user As String, ByVal pass As String) As Integer

    Public Declare Function BASS_WMA_EncodeGetPort Lib "basswma.dll" Alias "BASS_WMA_EncodeGetPort" (ByVal handle As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeSetNotify Lib "basswma.dll" Alias "BASS_WMA_EncodeSetNotify" (ByVal handle As Integer, ByVal proc As Integer, ByVal user As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeGetClients Lib "basswma.dll" Alias "BASS_WMA_EncodeGetClients" (ByVal handle As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeSetTag Lib "basswma.dll" Alias "BASS_WMA_EncodeSetTag" (ByVal handle As Integer, ByVal tag As String, ByVal text As String, ByVal form As Integer) As Integer
    ''' <summary>
    ''' The caller supplies the data as an unmanaged pointer along with its length.
    ''' </summary>
    Public Declare Function BASS_WMA_EncodeWrite Lib "basswma.dll" Alias "BASS_WMA_EncodeWrite" (ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer

    Public Declare Function BASS_WMA_EncodeClose Lib "basswma.dll" Alias "BASS_WMA_EncodeClose" (ByVal handle As Integer) As Integer

    Declare Function BASS_WMA_GetWMObject Lib "basswma.dll" Alias "BASS_WMA_GetWMObject" (ByVal handle As Integer) As Integer

    Sub CLIENTCONNECTPROC(ByVal handle As Integer, ByVal connect As Integer, ByVal ip As Integer, ByVal user As Integer)
    End Sub
    Sub WMENCODEPROC(ByVal handle As Integer, ByVal dtype As Integer, ByVal buffer As Integer, ByVal length As Integer, ByVal user As Integer)
    End Sub

    ''' <summary>
    ''' Configuration option IDs. BASS_SYNC_WMA_CHANGE and BASS_SYNC_WMA_META reuse &amp;H10100 and
    ''' &amp;H10101 for a different kind of value, so they must not be mixed with these.
    ''' </summary>
    Public Const BASS_CONFIG_WMA_PRECHECK As Integer = &H10100
    Public Const BASS_CONFIG_WMA_PREBUF As Integer = &H10101
    Public Const BASS_CONFIG_WMA_BASSFILE As Integer = &H10103
    Public Const BASS_CONFIG_WMA_NETSEEK As Integer = &H10104
    Public Const BASS_CONFIG_WMA_VIDEO As Integer = &H10105
    Public Const BASS_CONFIG_WMA_BUFTIME As Integer = &H10106
    Public Const BASS_SYNC_WMA_CHANGE As Integer = &H10100
    Public Const BASS_SYNC_WMA_META As Integer = &H10101
    Public Const BASS_FILEPOS_WMA_BUFFER As Short = 1000
    ''' <summary>
    ''' Encoder flags are separate bits, so they can be combined with Or. BASS_WMA_ENCODE_RATES_VBR
    ''' has the same bit as BASS_WMA_ENCODE_PCM and is told apart only by the call that receives it.
    ''' </summary>
    Public Const BASS_WMA_ENCODE_STANDARD As Integer = &H2000
    Public Const BASS_WMA_ENCODE_PRO As Integer = &H4000
    Public Const BASS_WMA_ENCODE_24BIT As Integer = &H8000
    Public Const BASS_WMA_ENCODE_PCM As Integer = &H10000
    Public Const BASS_WMA_ENCODE_SCRIPT As Integer = &H20000
    Public Const BASS_WMA_ENCODE_QUEUE As Integer = &H40000
    Public Const BASS_WMA_ENCODE_SOURCE As Integer = &H80000
    Public Const BASS_WMA_ENCODE_RATES_VBR As Integer = &H10000
    ''' <summary>
    ''' Values 0, 1 and 2 match the dtype parameter of the WMENCODEPROC signature above.
    ''' </summary>
    Public Const BASS_WMA_ENCODE_HEAD As Short = 0
    Public Const BASS_WMA_ENCODE_DATA As Short = 1
    Public Const BASS_WMA_ENCODE_DONE As Short = 2
    ''' <summary>
    ''' Text forms 0 to 2 for the form argument of BASS_WMA_EncodeSetTag; BASS_WMA_TAG_BINARY is a
    ''' separate bit.
    ''' </summary>
    Public Const BASS_WMA_TAG_ANSI As Short = 0
    Public Const BASS_WMA_TAG_UNICODE As Short = 1
    Public Const BASS_WMA_TAG_UTF8 As Short = 2
    Public Const BASS_WMA_TAG_BINARY As Integer = &H100
    ''' <summary>
    ''' Channel type codes for WMA streams.
    ''' </summary>
    Public Const BASS_CTYPE_STREAM_WMA As Integer = &H10300
    Public Const BASS_CTYPE_STREAM_WMA_MP3 As Integer = &H10301
    ''' <summary>
    ''' Tag type codes for the WMA tag, metadata and codec information.
    ''' </summary>
    Public Const BASS_TAG_WMA As Short = 8
    Public Const BASS_TAG_WMA_META As Short = 11
    Public Const BASS_TAG_WMA_CODEC As Short = 12


End Module
End Namespace
