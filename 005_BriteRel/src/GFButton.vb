Imports System.Drawing.Drawing2D

''' <summary>
''' A push button drawn with a vertical gradient. Its colour doubles as state: strips set it with
''' SetColor from the channel's properties and read UsingDefaultColor to know which way a click
''' toggles.
''' </summary>
Public Class GFButton
    Inherits GFControlClass

    Public Enum GFButtonColor
        [Default]
        Green
        Yellow
        Red
        SkyBlue
        LightGray
        BUTTON_ON
        BUTTON_OFF
        Selected
        Color
    End Enum

    Public Enum Alignment
        Center
        ''' <summary>
        ''' Centred when the text fits, else right-aligned so its end (a device number) stays visible.
        ''' </summary>
        RightIfDoesntFit
    End Enum

    Public Enum ButtonStyle
        Normal
        ''' <summary>
        ''' No face or frame until the mouse is over the button, it is pressed, or it has a state colour.
        ''' </summary>
        Invisible
    End Enum

    Public Enum ButtonShape
        Rounded
        ''' <summary>
        ''' Square corners, where the edges cross.
        ''' </summary>
        Cross
    End Enum

    Public Text As String = ""
    Public Font As Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
    Public FontColor As Color = Drawing.Color.Black
    Public BackColor1 As Color = Drawing.Color.FromArgb(245, 245, 245)
    Public BackColor2 As Color = Drawing.Color.FromArgb(200, 200, 204)
    Public TextAlignment As Alignment = Alignment.Center
    Public Style As ButtonStyle = ButtonStyle.Normal
    Public Shape As ButtonShape = ButtonShape.Rounded

    Private wColor As GFButtonColor = GFButtonColor.Default
    Private wHover As Boolean
    Private wPressed As Boolean

    ''' <summary>
    ''' Raised on a left or right click, and on the second click of a quick pair.
    ''' </summary>
    Public Event Click(ByVal Button As KeyEventArgs)
    ''' <summary>
    ''' Raised after the button is drawn, so the owner can draw an icon over it.
    ''' </summary>
    Public Event Paint(ByVal sender As Object, ByVal e As PaintEventArgs)

    Public Sub New()
    End Sub

    Public Sub New(ByVal Text As String, ByVal ToolTip As String)
        Me.Text = Text
        Me.ToolTip = ToolTip
    End Sub

    Public Sub SetColor(ByVal NewColor As GFButtonColor)
        wColor = NewColor
    End Sub

    Public Function UsingDefaultColor() As Boolean
        Return wColor = GFButtonColor.Default
    End Function

    ''' <summary>
    ''' Default, BUTTON_OFF and Color show the button's own colours; BUTTON_ON and Selected look lit.
    ''' </summary>
    Private Sub GetFaceColors(ByRef C1 As Color, ByRef C2 As Color)
        Select Case wColor
            Case GFButtonColor.Green : C1 = Drawing.Color.FromArgb(170, 240, 170) : C2 = Drawing.Color.FromArgb(60, 180, 90)
            Case GFButtonColor.Yellow : C1 = Drawing.Color.FromArgb(255, 244, 150) : C2 = Drawing.Color.FromArgb(232, 192, 40)
            Case GFButtonColor.Red : C1 = Drawing.Color.FromArgb(255, 160, 160) : C2 = Drawing.Color.FromArgb(210, 50, 50)
            Case GFButtonColor.SkyBlue : C1 = Drawing.Color.FromArgb(210, 238, 255) : C2 = Drawing.Color.FromArgb(110, 180, 232)
            Case GFButtonColor.LightGray : C1 = Drawing.Color.FromArgb(236, 236, 236) : C2 = Drawing.Color.FromArgb(188, 188, 188)
            Case GFButtonColor.BUTTON_ON, GFButtonColor.Selected : C1 = Drawing.Color.FromArgb(255, 226, 140) : C2 = Drawing.Color.FromArgb(240, 156, 40)
            Case Else : C1 = BackColor1 : C2 = BackColor2
        End Select
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        If Rect.Width < 2 OrElse Rect.Height < 2 Then Return True
        Dim Face As New Rectangle(Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Dim ShowFace As Boolean = Style = ButtonStyle.Normal OrElse wHover OrElse wPressed OrElse _
            Not (wColor = GFButtonColor.Default OrElse wColor = GFButtonColor.BUTTON_OFF OrElse wColor = GFButtonColor.Color)

        If ShowFace Then
            Dim C1, C2 As Color
            GetFaceColors(C1, C2)
            If wHover AndAlso Enabled Then
                C1 = ColorsUtil.AddRGB(C1, 16, 16, 16)
                C2 = ColorsUtil.AddRGB(C2, 16, 16, 16)
            End If
            If wPressed Then
                Dim T As Color = C1 : C1 = C2 : C2 = T
            End If
            Using Path As GraphicsPath = FacePath(Face), Br As New LinearGradientBrush(Rect, C1, C2, LinearGradientMode.Vertical)
                Dim OldMode As SmoothingMode = g.SmoothingMode
                If Shape = ButtonShape.Rounded Then g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillPath(Br, Path)
                g.DrawPath(Pens.DimGray, Path)
                g.SmoothingMode = OldMode
            End Using
        End If

        If Text <> "" Then
            Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter), TextBrush As New SolidBrush(If(Enabled, FontColor, Drawing.Color.Gray))
                If TextAlignment = Alignment.RightIfDoesntFit AndAlso g.MeasureString(Text, Font).Width > Rect.Width - 4 Then
                    Fmt.Alignment = StringAlignment.Far
                    Fmt.Trimming = StringTrimming.None
                End If
                Dim TextRect As New RectangleF(Rect.X + 2, Rect.Y, Rect.Width - 4, Rect.Height)
                g.DrawString(Text, Font, TextBrush, TextRect, Fmt)
            End Using
        End If

        RaiseEvent Paint(Me, e)
        Return True
    End Function

    Private Function FacePath(ByVal R As Rectangle) As GraphicsPath
        Dim Path As New GraphicsPath
        Dim D As Integer = Math.Min(6, Math.Min(R.Width, R.Height))
        If Shape = ButtonShape.Cross OrElse D < 4 Then
            Path.AddRectangle(R)
        Else
            Path.AddArc(R.X, R.Y, D, D, 180, 90)
            Path.AddArc(R.Right - D, R.Y, D, D, 270, 90)
            Path.AddArc(R.Right - D, R.Bottom - D, D, D, 0, 90)
            Path.AddArc(R.X, R.Bottom - D, D, D, 90, 90)
            Path.CloseFigure()
        End If
        Return Path
    End Function

    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        RaiseEvent Click(Button)
    End Sub

    Protected Overrides Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        RaiseEvent Click(Button)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        wPressed = True
        Redraw()
        MyBase.Handler_MouseDown(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        wPressed = False
        Redraw()
        MyBase.Handler_MouseUp(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        wHover = True
        Redraw()
    End Sub

    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        wHover = False
        Redraw()
    End Sub

End Class
