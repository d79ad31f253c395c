Namespace Bass
''' <summary>
''' The BASS calls VideoTools makes: a load probe at start and the release at exit.
''' </summary>
Public Module BassModule
    Public Declare Function BASS_GetVersion Lib "bass.dll" () As Integer
    Public Declare Function BASS_Free Lib "bass.dll" () As Boolean
End Module
End Namespace
