Imports System.Drawing.Drawing2D

''' <summary>
''' A two-channel level meter, -60..+6 dB from bottom to top, with a dB scale beside the bars.
''' -100 (or anything below -60) shows an empty bar. A right click is passed to the owner.
''' </summary>
Public Class GFVUMeter
    Inherits GFControlClass

    Private Const MinDb As Double = -60
    Private Const MaxDb As Double = 6
    ''' <summary>
    ''' These are the dB values labelled on the scale beside the bars.
    ''' </summary>
    Private Shared ReadOnly ScaleMarks() As Integer = {0, -6, -12, -24, -48}
    Private Shared ScaleFont As New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Pixel)

    Public BackColor As Color = DefaultBackColor

    ''' <summary>
    ''' -100 is below MinDb, so both bars start empty.
    ''' </summary>
    Private wLeftDb As Double = -100
    Private wRightDb As Double = -100

    Public Event RightClicked()

    Public Sub New()
    End Sub

    Public ReadOnly Property DefaultBackColor() As Color
        Get
            Return Color.FromArgb(255, 44, 48, 56)
        End Get
    End Property

    ''' <summary>
    ''' Redraws only when a bar would change.
    ''' </summary>
    Public Sub SetValue(ByVal LeftDb As Double, ByVal RightDb As Double)
        ' The comparison is exact, so any new level, however small the change, redraws.
        If LeftDb = wLeftDb AndAlso RightDb = wRightDb Then Exit Sub
        wLeftDb = LeftDb
        wRightDb = RightDb
        Redraw()
    End Sub

    Private Function DbToY(ByVal Db As Double, ByVal Top As Integer, ByVal Bottom As Integer) As Integer
        ' The level is clamped to -60..+6 and mapped to 0..1. Example: -12 dB gives 48/66 = 0.727.
        Dim F As Double = (Math.Min(MaxDb, Math.Max(MinDb, Db)) - MinDb) / (MaxDb - MinDb)
        ' Higher levels give smaller Y. Example: Top 6, Bottom 106 and F 0.727 give Y = 106 -
        ' 72.7, which is 33.
        Return CInt(Bottom - F * (Bottom - Top))
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Using Back As New SolidBrush(BackColor)
            g.FillRectangle(Back, Rect)
        End Using
        Dim Top As Integer = Rect.Y + 6, Bottom As Integer = Rect.Bottom - 6
        ' Below 4 pixels of travel only the background is drawn.
        If Bottom - Top < 4 Then Return True
        ' 20 pixels are kept for the scale, and the rest is split into two bars at least 2 wide.
        ' Example: width 40 gives 40-20 = 20, halved to 10, less 2 = 8.
        Dim BarW As Integer = Math.Max(2, (Rect.Width - 20) \ 2 - 2)
        Dim Bars() As Rectangle = {New Rectangle(Rect.X + 3, Top, BarW, Bottom - Top), New Rectangle(Rect.X + 5 + BarW, Top, BarW, Bottom - Top)}
        Dim Levels() As Double = {wLeftDb, wRightDb}
        ' The gradient spans the whole meter height, not each bar's lit part, so a bar's top
        ' colour shows how high its level reaches.
        Using Lit As New LinearGradientBrush(New Rectangle(Rect.X, Top - 1, Rect.Width, Bottom - Top + 2), Color.Red, Color.LimeGreen, LinearGradientMode.Vertical)
            Dim Blend As New ColorBlend(3)
            Blend.Colors = New Color() {Color.Red, Color.Yellow, Color.LimeGreen}
            ' Yellow sits 6/66 of the way down from the top, which is 0 dB: red above 0 dB, yellow
            ' fading to green below.
            Blend.Positions = New Single() {0, CSng((MaxDb) / (MaxDb - MinDb)), 1}
            Lit.InterpolationColors = Blend
            For i As Integer = 0 To 1
                g.FillRectangle(Brushes.Black, Bars(i))
                Dim Y As Integer = DbToY(Levels(i), Top, Bottom)
                ' A level at or below -60 dB maps to Bottom, so nothing lit is drawn.
                If Y < Bottom Then g.FillRectangle(Lit, Bars(i).X, Y, Bars(i).Width, Bottom - Y)
            Next
        End Using
        ' The scale starts 2 pixels right of the second bar, which ends at X + 5 + 2*BarW.
        Dim ScaleX As Integer = Rect.X + 7 + BarW * 2
        For Each Mark As Integer In ScaleMarks
            Dim Y As Integer = DbToY(Mark, Top, Bottom)
            g.DrawLine(Pens.Silver, ScaleX, Y, ScaleX + 2, Y)
            ' The label is raised 6 pixels so the 9-pixel text sits centred on its tick.
            g.DrawString(CStr(Mark), ScaleFont, Brushes.Silver, ScaleX + 2, Y - 6)
        Next
        Return True
    End Function

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' e is checked for Nothing before Button is read. The base handler runs in either case.
        If e IsNot Nothing AndAlso e.Button = MouseButtons.Right Then RaiseEvent RightClicked()
        MyBase.Handler_MouseUp(sender, e)
    End Sub

End Class
