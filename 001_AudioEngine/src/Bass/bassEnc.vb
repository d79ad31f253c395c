Namespace Bass
''' <summary>
''' The calls into bassenc.dll that the bounce makes: an encoder that writes what is read from a
''' channel to a file in the given ACM (here PCM) format.
''' </summary>
Public Module bassEnc
    Public Const WAVE_FORMAT_PCM As Short = 1

    Public Structure WAVEFORMATEX
        Public wCompFormatTag As Short
        Public nChannels As Short
        Public nSamplesPerSec As Integer
        Public nAvgBytesPerSec As Integer
        Public nBlockAlign As Short
        Public wBitsPerSample As Short
        Public cbSize As Short
    End Structure

    Public Declare Function BASS_Encode_StartACMFile Lib "bassenc.dll" Alias "BASS_Encode_StartACMFile" (ByVal handle As Integer, ByRef form As WAVEFORMATEX, ByVal flags As Integer, ByVal file As String) As Integer
    ''' <summary>
    ''' Takes an encoder handle, or a channel handle to stop all of its encoders.
    ''' </summary>
    Public Declare Function BASS_Encode_Stop Lib "bassenc.dll" Alias "BASS_Encode_Stop" (ByVal handle As Integer) As Integer
End Module
End Namespace
