''' <summary>
''' A horizontal pan control, -1 (left) .. +1 (right). A path is filled from the centre to the
''' value; pressing or dragging sets the value under the mouse (GFDragBar).
''' </summary>
Public Class GFPanControl
    Inherits GFDragBar

    Public SomePathColor As Color
    Public TextColorBrush As Brush
    Public BorderPen As Pen

    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Sub New()
        SetDefaultColors()
    End Sub

    Public Sub SetDefaultColors()
        BackBrush = New SolidBrush(Color.FromArgb(255, 52, 56, 64))
        SomePathColor = Color.FromArgb(255, 240, 160, 60)
        TextColorBrush = Brushes.White
        BorderPen = New Pen(Color.DimGray)
        ScaleBorderPen_by_DPI()
    End Sub

    Public Sub ScaleBorderPen_by_DPI()
        ' The pen width follows the screen DPI, so this must run again whenever BorderPen is
        ' replaced.
        BorderPen.Width = DPI.ScaleX(1)
    End Sub

    ''' <summary>
    ''' "C" at the centre, else the side and percent, e.g. "L 35".
    ''' </summary>
    Public Shared Function Caption(ByVal Pan As Double) As String
        ' Example: Pan -0.354 gives 35 and "L 35". Any |Pan| below 0.005 rounds to 0 and shows
        ' "C".
        Dim Percent As Integer = CInt(Math.Round(Math.Abs(Pan) * 100))
        If Percent = 0 Then Return "C"
        Return If(Pan < 0, "L ", "R ") & Percent
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        g.FillRectangle(BackBrush, Rect)
        Dim CX As Integer = Rect.X + Rect.Width \ 2
        ' Value is clamped to -1..1 and scaled by half the width less 1. Example: width 70 puts CX
        ' at X+35; Value -0.5 gives VX = CX - 17.
        Dim VX As Integer = CX + CInt(Math.Min(1, Math.Max(-1, Value)) * (Rect.Width \ 2 - 1))
        ' At the centre there is no bar to fill.
        If VX <> CX Then
            Using Br As New SolidBrush(If(Enabled, SomePathColor, Color.Gray))
                ' Math.Min takes the left edge, so the same call fills toward either side of the
                ' centre.
                g.FillRectangle(Br, Math.Min(CX, VX), Rect.Y + 2, Math.Abs(VX - CX), Rect.Height - 4)
            End Using
        End If
        ' Short ticks at the top and bottom mark the centre without covering the caption.
        g.DrawLine(Pens.Gray, CX, Rect.Y + 1, CX, Rect.Y + 3)
        g.DrawLine(Pens.Gray, CX, Rect.Bottom - 4, CX, Rect.Bottom - 2)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            g.DrawString(Caption(Value), TextFont, TextColorBrush, Rect, Fmt)
        End Using
        ' Width-1 and Height-1 keep the border inside Rect.
        g.DrawRectangle(BorderPen, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Return True
    End Function

    Protected Overrides Function ValueAtX(ByVal X As Integer) As Double
        ' Math.Max(1, ...) stops a very narrow control from dividing by zero.
        Dim Half As Double = Math.Max(1, Rect.Width \ 2 - 1)
        ' This is the inverse of the paint mapping, rounded to 2 decimals so the value matches its
        ' caption. Example: width 70, with X 17 pixels right of the centre, gives 17/34 = 0.5.
        Return Math.Round(Math.Min(1, Math.Max(-1, (X - (Rect.X + Rect.Width \ 2)) / Half)), 2)
    End Function

End Class
