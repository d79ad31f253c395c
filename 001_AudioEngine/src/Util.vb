''' <summary>Small helpers of the effects. Friend, so the Util of GlobalDefinitions stays the only one outside.</summary>
Friend Class Util
    Public Shared Function FixBound(ByVal Value As Double, ByVal MinValue As Double, ByVal MaxValue As Double) As Double
        If Value < MinValue Then Return MinValue
        If Value > MaxValue Then Return MaxValue
        Return Value
    End Function
    Public Shared Function FixBound(ByVal Value As Integer, ByVal MinValue As Integer, ByVal MaxValue As Integer) As Integer
        If Value < MinValue Then Return MinValue
        If Value > MaxValue Then Return MaxValue
        Return Value
    End Function
End Class
