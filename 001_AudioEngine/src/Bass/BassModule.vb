Namespace Bass
''' <summary>
''' The calls into bass.dll that the engine and its callers make, with the structures and
''' constants they use. Handles are 32-bit values; buffers, names and callbacks are pointers
''' (IntPtr), so the bindings work in a 64-bit process. BOOL results come back as Integer (1 or 0).
''' </summary>
Public Module BassModule
    Public Const BASS_STREAM_DECODE As Integer = &H200000
    Public Const BASS_DEVICE_ENABLED As Integer = 1
    ''' <summary>
    ''' Passed as the STREAMPROC of BASS_StreamCreate, it makes a push stream that is fed with
    ''' BASS_StreamPutData.
    ''' </summary>
    Public ReadOnly STREAMPROC_PUSH As New IntPtr(-1)

    Public Enum BassConfig As Integer
        BASS_CONFIG_BUFFER = 0 ' playback buffer length in ms
        BASS_CONFIG_UPDATEPERIOD = 1 ' ms between buffer updates
    End Enum

    Public Enum Errors As Integer
        BASS_ERROR_ALREADY = 14 ' already initialized
    End Enum

    Public Structure BASS_DEVICEINFO
        Public name As IntPtr ' ANSI string
        Public driver As IntPtr
        Public flags As Integer
    End Structure

    Public Structure BASS_INFO
        Public flags As Integer
        Public hwsize As Integer
        Public hwfree As Integer
        Public freesam As Integer
        Public free3d As Integer
        Public minrate As Integer
        Public maxrate As Integer
        Public eax As Integer
        Public minbuf As Integer
        Public dsver As Integer
        Public latency As Integer
        Public initflags As Integer
        Public speakers As Integer
        Public freq As Integer
    End Structure

    Public Structure BASS_RECORDINFO
        Public flags As Integer
        Public formats As Integer ' the top 8 bits hold the channel count
        Public inputs As Integer
        Public singlein As Integer
        Public freq As Integer
    End Structure

    Public Structure BASS_CHANNELINFO
        Public freq As Integer
        Public chans As Integer
        Public flags As Integer
        Public [ctype] As Integer
        Public origres As Integer
        Public plugin As Integer
        Public sample As Integer
        Public filename As IntPtr
    End Structure

    Public Declare Function BASS_GetVersion Lib "bass.dll" Alias "BASS_GetVersion" () As Integer
    Public Declare Function BASS_ErrorGetCode Lib "bass.dll" Alias "BASS_ErrorGetCode" () As Integer
    Public Declare Function BASS_SetConfig Lib "bass.dll" Alias "BASS_SetConfig" (ByVal [option] As Integer, ByVal value As Integer) As Integer
    Public Declare Function BASS_GetConfig Lib "bass.dll" Alias "BASS_GetConfig" (ByVal [option] As Integer) As Integer

    Public Declare Function BASS_GetDeviceInfo Lib "bass.dll" Alias "BASS_GetDeviceInfo" (ByVal device As Integer, ByRef info As BASS_DEVICEINFO) As Integer
    Public Declare Function BASS_Init Lib "bass.dll" Alias "BASS_Init" (ByVal device As Integer, ByVal freq As Integer, ByVal flags As Integer, ByVal win As IntPtr, ByVal clsid As IntPtr) As Boolean
    Public Declare Function BASS_Free Lib "bass.dll" Alias "BASS_Free" () As Integer
    Public Declare Function BASS_SetDevice Lib "bass.dll" Alias "BASS_SetDevice" (ByVal device As Integer) As Integer
    Public Declare Function BASS_GetDevice Lib "bass.dll" Alias "BASS_GetDevice" () As Integer
    Public Declare Function BASS_GetInfo Lib "bass.dll" Alias "BASS_GetInfo" (ByRef info As BASS_INFO) As Integer

    ''' <summary>
    ''' With STREAMPROC_PUSH as proc this makes a push stream.
    ''' </summary>
    Public Declare Function BASS_StreamCreate Lib "bass.dll" Alias "BASS_StreamCreate" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal proc As IntPtr, ByVal user As IntPtr) As Integer
    ''' <summary>
    ''' A zero length with any buffer returns the amount of data still queued.
    ''' </summary>
    Public Declare Function BASS_StreamPutData Lib "bass.dll" Alias "BASS_StreamPutData" (ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer
    ''' <summary>
    ''' The path is marshalled as an ANSI string; offset and length are 64-bit.
    ''' </summary>
    Public Declare Function BASS_StreamCreateFile Lib "bass.dll" Alias "BASS_StreamCreateFile" (ByVal mem As Boolean, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
    ''' <summary>
    ''' The same call as BASS_StreamCreateFile, taking mem as an Integer.
    ''' </summary>
    Public Declare Function BASS_StreamCreateFileEX Lib "bass.dll" Alias "BASS_StreamCreateFile" (ByVal mem As Integer, ByVal file As String, ByVal offset As Long, ByVal length As Long, ByVal flags As Integer) As Integer
    Public Declare Function BASS_StreamFree Lib "bass.dll" Alias "BASS_StreamFree" (ByVal handle As Integer) As Integer

    Public Declare Function BASS_ChannelGetInfo Lib "bass.dll" Alias "BASS_ChannelGetInfo" (ByVal handle As Integer, ByRef info As BASS_CHANNELINFO) As Integer
    ''' <summary>
    ''' Returns the bytes read, or -1 at the end of a decoding stream. A zero length returns the
    ''' bytes buffered for playback or recorded and not yet read.
    ''' </summary>
    Public Declare Function BASS_ChannelGetData Lib "bass.dll" Alias "BASS_ChannelGetData" (ByVal handle As Integer, ByVal buffer As IntPtr, ByVal length As Integer) As Integer
    Public Declare Function BASS_ChannelGetData Lib "bass.dll" Alias "BASS_ChannelGetData" (ByVal handle As Integer, ByVal buffer() As Single, ByVal length As Integer) As Integer
    Public Declare Function BASS_ChannelGetLength Lib "bass.dll" Alias "BASS_ChannelGetLength" (ByVal handle As Integer, ByVal mode As Integer) As Long
    Public Declare Function BASS_ChannelGetPosition Lib "bass.dll" Alias "BASS_ChannelGetPosition" (ByVal handle As Integer, ByVal mode As Integer) As Long
    Public Declare Function BASS_ChannelSetPosition Lib "bass.dll" Alias "BASS_ChannelSetPosition" (ByVal handle As Integer, ByVal pos As Long, ByVal mode As Integer) As Integer
    Public Declare Function BASS_ChannelBytes2Seconds Lib "bass.dll" Alias "BASS_ChannelBytes2Seconds" (ByVal handle As Integer, ByVal pos As Long) As Double
    Public Declare Function BASS_ChannelSetAttribute Lib "bass.dll" Alias "BASS_ChannelSetAttribute" (ByVal handle As Integer, ByVal attrib As Integer, ByVal value As Single) As Integer
    Public Declare Function BASS_ChannelPlay Lib "bass.dll" Alias "BASS_ChannelPlay" (ByVal handle As Integer, ByVal restart As Boolean) As Integer
    Public Declare Function BASS_ChannelStop Lib "bass.dll" Alias "BASS_ChannelStop" (ByVal handle As Integer) As Integer
    Public Declare Function BASS_ChannelLock Lib "bass.dll" Alias "BASS_ChannelLock" (ByVal handle As Integer, ByVal lock As Boolean) As Integer

    Public Declare Function BASS_RecordGetDeviceInfo Lib "bass.dll" Alias "BASS_RecordGetDeviceInfo" (ByVal device As Integer, ByRef info As BASS_DEVICEINFO) As Integer
    Public Declare Function BASS_RecordInit Lib "bass.dll" Alias "BASS_RecordInit" (ByVal device As Integer) As Integer
    Public Declare Function BASS_RecordFree Lib "bass.dll" Alias "BASS_RecordFree" () As Integer
    Public Declare Function BASS_RecordSetDevice Lib "bass.dll" Alias "BASS_RecordSetDevice" (ByVal device As Integer) As Integer
    Public Declare Function BASS_RecordGetDevice Lib "bass.dll" Alias "BASS_RecordGetDevice" () As Integer
    Public Declare Function BASS_RecordGetInfo Lib "bass.dll" Alias "BASS_RecordGetInfo" (ByRef info As BASS_RECORDINFO) As Integer
    ''' <summary>
    ''' Without a RECORDPROC (proc zero) the recorded data is read with BASS_ChannelGetData.
    ''' </summary>
    Public Declare Function BASS_RecordStart Lib "bass.dll" Alias "BASS_RecordStart" (ByVal freq As Integer, ByVal chans As Integer, ByVal flags As Integer, ByVal proc As IntPtr, ByVal user As IntPtr) As Integer
End Module
End Namespace
