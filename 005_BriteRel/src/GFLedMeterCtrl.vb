''' <summary>
''' A row of TotalLeds boxes; as many light as CurValue's share of MinValue..MaxValue, counted from
''' the left, or from the right when LeftToRight is False.
''' </summary>
Public Class GFLedMeterCtrl
    Inherits GFControlClass

    Public CurValue As Double
    Public MinValue As Double = 0
    Public MaxValue As Double = 1
    Public TotalLeds As Integer = 10
    Public LightedLedPen As Pen = Pens.DarkRed
    Public LightedLedBrush As Brush = Brushes.OrangeRed
    Public LeftToRight As Boolean = True

    Public Sub New()
    End Sub

    Private Function LightedLeds() As Integer
        ' A zero span would divide by zero, and a count below 1 leaves nothing to light, so both
        ' return 0.
        If MaxValue = MinValue OrElse TotalLeds < 1 Then Return 0
        ' Example: Min 0, Max 1, Cur 0.25 and 10 LEDs give 2.5, which Math.Round takes to the even
        ' 2. Cur 0.46 gives 4.6, which rounds to 5.
        Dim N As Integer = CInt(Math.Round((CurValue - MinValue) / (MaxValue - MinValue) * TotalLeds))
        ' A CurValue outside MinValue..MaxValue gives N below 0 or above TotalLeds, so N is
        ' clamped to 0..TotalLeds.
        Return Math.Min(TotalLeds, Math.Max(0, N))
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        If TotalLeds < 1 Then Return True
        Dim Lit As Integer = LightedLeds()
        Dim LedW As Single = Rect.Width / CSng(TotalLeds)
        For i As Integer = 0 To TotalLeds - 1
            ' Slot i counts lit boxes from the start; when LeftToRight is False it maps to the
            ' mirrored position, so lighting grows from the right edge.
            Dim Pos As Integer = If(LeftToRight, i, TotalLeds - 1 - i)
            ' Each box is inset 1 pixel and made 3 pixels smaller than its slot, which leaves a
            ' visible gap between neighbours.
            Dim Led As New Rectangle(CInt(Rect.X + Pos * LedW) + 1, Rect.Y + 1, CInt(LedW) - 3, Rect.Height - 3)
            If i < Lit Then
                e.Graphics.FillRectangle(LightedLedBrush, Led)
                e.Graphics.DrawRectangle(LightedLedPen, Led)
            Else
                e.Graphics.FillRectangle(Brushes.Gainsboro, Led)
                e.Graphics.DrawRectangle(Pens.DarkGray, Led)
            End If
        Next
        Return True
    End Function

End Class
