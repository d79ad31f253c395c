''' <summary>
''' Holds a Short-backed enum that classifies a window as consonant, vowel, breathing noise or
''' error.
''' </summary>
Public Class FFT_Analisys
    Public Enum FFT_IsWindowConsonant_Result As Short
        VoicelessConsonant = 0
        VoicedConsonant = 1
        Vowel = 2
        BreathingNoise = 3
        [Error] = 4
    End Enum


End Class
