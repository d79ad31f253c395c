''' <summary>
''' A horizontal bar for a whole-number setting between MinValue and MaxValue, drawn as "Title
''' value". Pressing or dragging sets the value under the mouse.
''' </summary>
Public Class GFHTrackBar
    Inherits GFControlClass

    Public Value As Integer
    Public MinValue As Integer = 0
    Public MaxValue As Integer = 127
    Public Title As String = ""

    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    Private Shared BackBrush As New SolidBrush(Color.FromArgb(255, 52, 56, 64))
    Private Shared BarBrush As New SolidBrush(Color.FromArgb(255, 90, 150, 210))

    Public Event ValueChanged(ByVal NewValue As Integer)

    Public Sub New()
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        g.FillRectangle(BackBrush, Rect)
        If MaxValue > MinValue Then
            ' The MaxValue > MinValue check keeps the division away from zero. The fill clamps
            ' Value into range, but the text below shows Value as stored. For example, Rect.Width
            ' 102, range 0..127 and Value 64 give CInt(100 * 64 / 127) = CInt(50.39) = 50 pixels.
            Dim FillW As Integer = CInt((Rect.Width - 2) * (Math.Min(MaxValue, Math.Max(MinValue, Value)) - MinValue) / (MaxValue - MinValue))
            g.FillRectangle(If(Enabled, BarBrush, Brushes.Gray), Rect.X + 1, Rect.Y + 1, FillW, Rect.Height - 2)
        End If
        g.DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            ' Trim drops the separating space when Title is empty, so only the number is drawn.
            g.DrawString(Trim(Title & " " & Value), TextFont, Brushes.White, Rect, Fmt)
        End Using
        Return True
    End Function

    Private Sub SetFromX(ByVal X As Integer)
        ' F is the mouse's share of the inner width (inside the 1-pixel border), clamped to 0..1,
        ' and Math.Max(1.0, …) avoids dividing by zero on a very narrow bar. For example, Rect.X
        ' 10, Rect.Width 102 and X 61 give 50 / 100 = 0.5, then 0 + 0.5 * 127 = 63.5, and
        ' Math.Round's round-to-even gives 64.
        Dim F As Double = Math.Min(1, Math.Max(0, (X - Rect.X - 1) / Math.Max(1.0, Rect.Width - 2)))
        Dim NewValue As Integer = CInt(Math.Round(MinValue + F * (MaxValue - MinValue)))
        ' Moves that stay inside one step cause no redraw and no ValueChanged.
        If NewValue = Value Then Exit Sub
        Value = NewValue
        Redraw()
        RaiseEvent ValueChanged(Value)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseDown(sender, e)
        If e.Button = MouseButtons.Left Then SetFromX(e.X)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Dragging only counts while the left button is held after a press this control handled.
        If HandlingMouseDown AndAlso e.Button = MouseButtons.Left Then SetFromX(e.X)
        MyBase.Handler_MouseMove(sender, e)
    End Sub

End Class
