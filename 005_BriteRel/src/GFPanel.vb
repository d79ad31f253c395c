''' <summary>
''' A plain area that groups elements: fills BackBrush, draws an optional border, and reports clicks
''' on its free space.
''' </summary>
Public Class GFPanel
    Inherits GFControlClass

    ''' <summary>
    ''' A light dark wash, so a panel on a coloured strip keeps the strip's tint.
    ''' </summary>
    Public BackBrush As Brush = New SolidBrush(Color.FromArgb(28, Color.Black))
    Public BorderPen As Pen = Pens.DimGray
    Public ShowBorder As Boolean = True

    ''' <summary>
    ''' A click on the panel itself, not on one of its elements. X and Y are container pixels.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)

    Public Sub New()
    End Sub

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        RaiseEvent Click(Me, X, Y, Button)
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        e.Graphics.FillRectangle(BackBrush, Rect)
        If ShowBorder Then e.Graphics.DrawRectangle(BorderPen, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Return True
    End Function

End Class
