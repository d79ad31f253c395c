Imports System.Drawing.Drawing2D

''' <summary>
''' A horizontal channel volume bar, -60..+6 dB. The filled length follows the same curve as volume
''' automation (0 dB at about 71%); pressing or dragging sets the value under the mouse (GFDragBar).
''' </summary>
Public Class GFHVolumeBar
    Inherits GFDragBar

    ''' <summary>
    ''' Value, inherited from GFDragBar, is in dB inside this range. A right press puts it back to 0
    ''' dB.
    ''' </summary>
    Private Const MinDb As Double = -60
    Private Const MaxDb As Double = 6
    Private BarColor1 As Color
    Private BarColor2 As Color
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Sub New()
        SetDefaultColors()
    End Sub

    Public Sub SetDefaultColors()
        BackBrush = New SolidBrush(Color.FromArgb(255, 52, 56, 64))
        SetBarGradientColors(Color.FromArgb(255, 70, 130, 200), Color.FromArgb(255, 150, 200, 240))
    End Sub

    Public Sub SetBarGradientColors(ByVal Color1 As Color, ByVal Color2 As Color)
        BarColor1 = Color1
        BarColor2 = Color2
    End Sub

    ''' <summary>
    ''' Share of the bar filled for a level: 10 ^ ((dB - 6) / 40).
    ''' </summary>
    Public Shared Function DbToFraction(ByVal Db As Double) As Double
        ' The input is clamped before the curve is applied. +6 dB gives 10^0 = 1 (full bar), 0 dB
        ' gives 10^-0.15 ≈ 0.708, and -60 dB gives 10^-1.65 ≈ 0.022.
        Return Math.Pow(10, (Math.Min(MaxDb, Math.Max(MinDb, Db)) - MaxDb) / 40)
    End Function

    Public Shared Function FractionToDb(ByVal Fraction As Double) As Double
        ' Any share at or below the -60 dB fill, including zero or negative shares from presses
        ' left of the bar, returns MinDb. This also keeps Log10 away from values it cannot map to
        ' a level.
        If Fraction <= DbToFraction(MinDb) Then Return MinDb
        ' This inverts DbToFraction, caps presses right of the bar at +6 and rounds to 0.1 dB. For
        ' example, 0.5 gives 40 * -0.301 + 6 = -6.04, which rounds to -6.0.
        Return Math.Round(Math.Min(MaxDb, Math.Log10(Fraction) * 40 + MaxDb), 1)
    End Function

    Private Function InnerRect() As Rectangle
        ' The rectangle is inset for the border and kept at least 1 wide, so ValueAtX never
        ' divides by zero.
        Return New Rectangle(Rect.X + 1, Rect.Y + 1, Math.Max(1, Rect.Width - 2), Math.Max(1, Rect.Height - 2))
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim Inner As Rectangle = InnerRect()
        g.FillRectangle(BackBrush, Rect)
        ' With Inner.Width 100 and Value 0 dB, CInt(100 * 0.708) gives 71 pixels.
        Dim FillW As Integer = CInt(Inner.Width * DbToFraction(Value))
        If FillW > 0 Then
            ' The gradient spans the whole inner rectangle, so each colour stays tied to a
            ' position rather than to the fill length.
            Using Br As New LinearGradientBrush(Inner, BarColor1, BarColor2, LinearGradientMode.Horizontal)
                g.FillRectangle(Br, Inner.X, Inner.Y, FillW, Inner.Height)
            End Using
        End If
        g.DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            g.DrawString(Format(Value, "#0.0") & " dB", TextFont, If(Enabled, Brushes.White, Brushes.DarkGray), Inner, Fmt)
        End Using
        Return True
    End Function

    Protected Overrides Function ValueAtX(ByVal X As Integer) As Double
        Dim Inner As Rectangle = InnerRect()
        ' X is in the same container pixels as Rect. With Inner.X 11, width 100 and X 61, the
        ' share is 0.5, which gives -6.0 dB.
        Return FractionToDb(CDbl(X - Inner.X) / Inner.Width)
    End Function

End Class
