''' <summary>
''' Holds stereo and sample-rate settings for a filter with an Init, Start, Stop, Free lifecycle.
''' Init must run before Start, which checks the rate Init stores; subclasses can override
''' ProcessReplaceData.
''' </summary>
Public Class FreqFilter

    Public Stereo As Boolean
    Public SampleRate As Integer

    Public Overridable Function ProcessReplaceData(ByRef Buffer() As Single, ByVal RequestedSamples As Integer) As Boolean
        Dim LastSample As Integer

        Dim CurSample As Integer
        For CurSample = 0 To LastSample
        Next
    End Function

    ''' <summary>
    ''' Any rate, zero included, is stored and True returned; a zero rate only fails later, in
    ''' Start.
    ''' </summary>
    Public Function Init(ByVal EngineSampleRate As Integer) As Boolean

        SampleRate = EngineSampleRate

        Return True
    End Function

    Public Function [Start]() As Boolean
        ' Start throws unless Init has set a non-zero sample rate.
        If SampleRate = 0 Then Throw (New Exception("Sample Rate not set"))
        Return True
    End Function

    Public Function [Stop]() As Boolean
        Return True
    End Function

    Public Function Free() As Boolean
        Dim ret As Boolean
        Return ret
    End Function

End Class
