' Draws a menu item by hand: a narrow check column on the left, a bold title, and the item's Text
' split into gray indented lines beneath it. Brushes and pens are made on first use during
' painting and cached in fields. Changing colors, size or location disposes the cached back brush
' or border pen so the next paint rebuilds it with the new values. The check mark outline is a
' single path shared by all instances, built on first paint at 24 by 24 scaled pixels.
Imports BriteRel

#Region "CheckedMenuItem"


Public Class ToolStripDetailedMenu
    Inherits ToolStripMenuItem
#Region "Members"

    Private wBackBrush As Drawing2D.LinearGradientBrush
    Private wCheckBackBrush As Drawing2D.LinearGradientBrush
    Private wBorderPen As Pen
    ''' <summary>
    ''' Its color is replaced by wCheckBorderColor in the constructor; only the scaled width comes
    ''' from here.
    ''' </summary>
    Private wCheckBorderPen As New Pen(Color.Orange, DPI.ScaleY(1))

    Private wBackColor1 As Color = Color.WhiteSmoke
    Private wBackColor2 As Color = Color.White
    Private wBorderColor As Color = Color.DodgerBlue
    Private wCheckBackColor1 As Color = Color.FromArgb(255, 244, 215, 119)
    Private wCheckBackColor2 As Color = Color.FromArgb(255, 244, 146, 48)
    Private wCheckBorderColor As Color = Color.FromArgb(255, 222, 94, 0)

    ''' <summary>
    ''' Shared by every instance and built once; Dispose releases it and sets it to Nothing, after
    ''' which the next paint of any instance rebuilds it.
    ''' </summary>
    Private Shared CheckIcon As Drawing2D.GraphicsPath
    Private UnselectedBackBrush As New SolidBrush(Color.FromArgb(255, 250, 250, 253))
    Private wTitle As String
    ''' <summary>
    ''' Bold copy of Font, used only for the title line.
    ''' </summary>
    Private TitleFont As Font
    Private MouseOver As Boolean = False
    ''' <summary>
    ''' Width of the check column; the highlight, its border and the title all start just right of
    ''' it.
    ''' </summary>
    Private CheckAreaWidth As Integer = DPI.ScaleX(26)

#End Region

#Region "Properties"

    Public Overrides Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Font)
            ' The previous bold font is disposed before a new one is made from the base font, so
            ' each Font change leaves one TitleFont alive.
            MyBase.Font = value
            If TitleFont IsNot Nothing Then
                TitleFont.Dispose()
                TitleFont = Nothing
            End If
            TitleFont = New Font(MyBase.Font, FontStyle.Bold)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return wTitle
        End Get
        Set(ByVal value As String)
            wTitle = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The multiline editor lets line breaks be typed in the designer; OnPaint splits Text on them
    ''' into separate lines.
    ''' </summary>
    <System.ComponentModel.Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", GetType(System.Drawing.Design.UITypeEditor))> _
Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            Invalidate()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return wBorderColor
        End Get
        Set(ByVal value As Color)
            wBorderColor = value
            ' The next highlighted paint creates a pen with the new color.
            FreeBorderPen()
        End Set
    End Property

    Public Property BackColor1() As Color
        Get
            Return wBackColor1
        End Get
        Set(ByVal value As Color)
            wBackColor1 = value
            ' The cached gradient holds the old colors; dropping it makes CreateBackBrush rebuild
            ' it on the next highlighted paint.
            FreeGradientBrush()
            Invalidate()
        End Set
    End Property

    Public Property BackColor2() As Color
        Get
            Return wBackColor2
        End Get
        Set(ByVal value As Color)
            wBackColor2 = value
            FreeGradientBrush()
            Invalidate()
        End Set
    End Property

    Public Overrides Property Size() As Size
        Get
            Return MyBase.Size
        End Get
        Set(ByVal value As Size)
            MyBase.Size = value
            ' The back brush is laid out from the content rectangle, so a new size needs a new
            ' brush.
            FreeGradientBrush()
            Invalidate()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sums the heights of the owner's items before this one, e.g. heights 40 and 40 give 80 for
    ''' the third item; returns 0 when this item is not among them. Each item is cast to
    ''' ToolStripMenuItem as it is visited.
    ''' </summary>
    Private Function GetItemY() As Integer
        Dim y As Integer
        For Each Item As ToolStripMenuItem In Owner.Items
            If Item Is Me Then
                Return y
            End If
            y += Item.Height
        Next
        Return 0
    End Function

#Region "Draw"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' The whole clip area is first filled with the near-white unselected color, so highlight
        ' and check draw over a plain background.
        e.Graphics.FillRectangle(UnselectedBackBrush, e.ClipRectangle)

        ' Builds the shared check path only the first time; later calls leave it as is.
        CreateGraphicsPath(DPI.ScaleX(24), DPI.ScaleY(24))

        Dim ContentRect As Rectangle = ContentRectangle
        ContentRect.X += CheckAreaWidth + 1
        ContentRect.Width -= CheckAreaWidth + 1

        ' When highlighted, the gradient fills the content area minus one pixel at the top, and
        ' the border is drawn only if that area lies in the region being repainted.
        If Selected Then
            CreateBackBrush()
            Dim ActivateRect As Rectangle = ContentRect
            ActivateRect.Y += 1
            ActivateRect.Height -= 1
            e.Graphics.FillRectangle(wBackBrush, ActivateRect)
            If e.ClipRectangle.IntersectsWith(ContentRect) Then
                CreateBorderPen()
                e.Graphics.DrawRectangle(wBorderPen, ContentRect)
            End If
        End If

        ' Assigning Font to itself runs the setter, which creates TitleFont when no font was ever
        ' assigned.
        If TitleFont Is Nothing Then Font = Font

        If Checked Then
            ' Draw check back
            Dim CheckRect As Rectangle = ContentRectangle
            CheckRect.Width = CheckAreaWidth
            ' The check gradient is built from the first check rectangle it sees and reused on
            ' later paints.
            CreateCheckBackBrush(CheckRect)
            e.Graphics.FillRectangle(wCheckBackBrush, CheckRect)
            e.Graphics.DrawRectangle(wCheckBorderPen, CheckRect)
            ' Draw check icon
            e.Graphics.TranslateTransform(DPI.ScaleX(4), DPI.ScaleY(17))
            e.Graphics.FillPath(Brushes.DimGray, CheckIcon)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            e.Graphics.DrawPath(Pens.Black, CheckIcon)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
            e.Graphics.ResetTransform()
        End If

        ' Draw the title
        e.Graphics.TranslateTransform(CheckAreaWidth + 1, 0)
        ' From here on, coordinates are relative to the right edge of the check column.
        Dim TitleSize As SizeF = e.Graphics.MeasureString(wTitle, TitleFont)
        Dim TitleRect As Rectangle = New Rectangle(New Point(DPI.ScaleX(4), DPI.ScaleY(2)), Size.Round(TitleSize))
        If TitleRect.IntersectsWith(ContentRectangle) Then
            e.Graphics.DrawString(Title, TitleFont, Brushes.Black, TitleRect.X, TitleRect.Y)
        End If

        ' Draw the text
        Dim TextArray() As String = Split(Text, vbNewLine)
        ' Lines start below the title, indented ten scaled pixels, and each steps down by the
        ' title's height plus a small gap: a title 16 high at Y 2 ends at 18, so line one starts
        ' at 18 plus UnScaleY(4) and line two 16 plus UnScaleY(2) lower.
        Dim TextY As Integer = TitleRect.Bottom + DPI.UnScaleY(4)
        Dim TextX As Integer = TitleRect.X + DPI.ScaleX(10)
        Dim TotalLineHeight As Integer = TitleRect.Height + DPI.UnScaleY(2)

        For Each line As String In TextArray
            e.Graphics.DrawString(line, Font, Brushes.DimGray, TextX, TextY)
            TextY += TotalLineHeight
        Next

        ' Resets the shifted origin so it does not carry into later drawing on this Graphics.
        e.Graphics.ResetTransform()

    End Sub
    Private Sub CreateBorderPen()
        If wBorderPen IsNot Nothing Then Exit Sub
        wBorderPen = New Pen(wBorderColor, DPI.ScaleY(1))
    End Sub


    Private Sub CreateCheckBackBrush(ByVal wRect As Drawing.Rectangle)
        If wCheckBackBrush IsNot Nothing Then Exit Sub
        wCheckBackBrush = New Drawing2D.LinearGradientBrush(wRect, wCheckBackColor1, wCheckBackColor2, Drawing2D.LinearGradientMode.ForwardDiagonal)
    End Sub

    ''' <summary>
    ''' The gradient runs diagonally from BackColor2 to BackColor1 over the content area minus the
    ''' check column, and stays cached until FreeGradientBrush drops it.
    ''' </summary>
    Private Sub CreateBackBrush()
        If wBackBrush IsNot Nothing Then Exit Sub
        Dim wRect As Rectangle = ContentRectangle
        wRect.X += CheckAreaWidth
        wRect.Width -= CheckAreaWidth
        wBackBrush = New Drawing2D.LinearGradientBrush(wRect, wBackColor2, wBackColor1, Drawing2D.LinearGradientMode.ForwardDiagonal)
    End Sub

    ' We can just let this handle most of the cleanup
    Protected Overrides Sub OnLocationChanged(ByVal e As System.EventArgs)
        ' Moving the item moves its content area, so the cached gradient is dropped.
        MyBase.OnLocationChanged(e)
        FreeGradientBrush()
    End Sub

    Private Sub FreeGradientBrush()
        If wBackBrush Is Nothing Then Exit Sub
        wBackBrush.Dispose()
        wBackBrush = Nothing
    End Sub
    Private Sub FreeBorderPen()
        If wBorderPen Is Nothing Then Exit Sub
        wBorderPen.Dispose()
        wBorderPen = Nothing
    End Sub

    ''' <summary>
    ''' Creates the graphics path for the check
    ''' </summary>
    ''' <param name="wWidth">Width of the graphics path</param>
    ''' <param name="wHeight">Height of the graphics path</param>
    ''' <remarks></remarks>
    Private Sub CreateGraphicsPath(ByVal wWidth As Double, ByVal wHeight As Double)
        ' Each point is a fraction of the given width and height, joined into one closed outline,
        ' so the mark scales with the size passed in.
        If CheckIcon Is Nothing Then
            Dim wPath As New System.Drawing.Drawing2D.GraphicsPath
            wPath.AddLine(CSng(0.12 * wWidth), CSng(0.453 * wHeight), CSng(0.1 * wWidth), CSng(0.521 * wHeight))
            wPath.AddLine(CSng(0.1 * wWidth), CSng(0.521 * wHeight), CSng(0.127 * wWidth), CSng(0.581 * wHeight))
            wPath.AddLine(CSng(0.127 * wWidth), CSng(0.581 * wHeight), CSng(0.364 * wWidth), CSng(0.804 * wHeight))
            wPath.AddLine(CSng(0.364 * wWidth), CSng(0.804 * wHeight), CSng(0.416 * wWidth), CSng(0.804 * wHeight))
            wPath.AddLine(CSng(0.416 * wWidth), CSng(0.804 * wHeight), CSng(0.464 * wWidth), CSng(0.766 * wHeight))
            wPath.AddLine(CSng(0.464 * wWidth), CSng(0.766 * wHeight), CSng(0.821 * wWidth), CSng(0.264 * wHeight))
            wPath.AddLine(CSng(0.821 * wWidth), CSng(0.264 * wHeight), CSng(0.828 * wWidth), CSng(0.185 * wHeight))
            wPath.AddLine(CSng(0.828 * wWidth), CSng(0.185 * wHeight), CSng(0.79 * wWidth), CSng(0.14 * wHeight))
            wPath.AddLine(CSng(0.79 * wWidth), CSng(0.14 * wHeight), CSng(0.746 * wWidth), CSng(0.128 * wHeight))
            wPath.AddLine(CSng(0.746 * wWidth), CSng(0.128 * wHeight), CSng(0.708 * wWidth), CSng(0.147 * wHeight))
            wPath.AddLine(CSng(0.708 * wWidth), CSng(0.147 * wHeight), CSng(0.419 * wWidth), CSng(0.54 * wHeight))
            wPath.AddLine(CSng(0.419 * wWidth), CSng(0.54 * wHeight), CSng(0.395 * wWidth), CSng(0.566 * wHeight))
            wPath.AddLine(CSng(0.395 * wWidth), CSng(0.566 * wHeight), CSng(0.381 * wWidth), CSng(0.581 * wHeight))
            wPath.AddLine(CSng(0.381 * wWidth), CSng(0.581 * wHeight), CSng(0.357 * wWidth), CSng(0.574 * wHeight))
            wPath.AddLine(CSng(0.357 * wWidth), CSng(0.574 * wHeight), CSng(0.33 * wWidth), CSng(0.551 * wHeight))
            wPath.AddLine(CSng(0.33 * wWidth), CSng(0.551 * wHeight), CSng(0.323 * wWidth), CSng(0.521 * wHeight))
            wPath.AddLine(CSng(0.323 * wWidth), CSng(0.521 * wHeight), CSng(0.244 * wWidth), CSng(0.445 * wHeight))
            wPath.AddLine(CSng(0.244 * wWidth), CSng(0.445 * wHeight), CSng(0.196 * wWidth), CSng(0.434 * wHeight))
            wPath.AddLine(CSng(0.196 * wWidth), CSng(0.434 * wHeight), CSng(0.158 * wWidth), CSng(0.434 * wHeight))
            wPath.CloseFigure()
            CheckIcon = wPath
        End If
    End Sub
#End Region

    Public Sub New()
        ' Gives the check border pen its final color.
        wCheckBorderPen.Color = wCheckBorderColor
    End Sub

#Region "Cleanup"
    Private wdisposed As Boolean = False
    ''' <summary>
    ''' wdisposed makes this cleanup run once; the base class is disposed on every call.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If wdisposed = False Then
            If disposing Then
                If wBackBrush IsNot Nothing Then wBackBrush.Dispose()
                If wBorderPen IsNot Nothing Then wBorderPen.Dispose()
                If wCheckBorderPen IsNot Nothing Then wCheckBorderPen.Dispose()
                If wCheckBackBrush IsNot Nothing Then wCheckBackBrush.Dispose()
                If TitleFont IsNot Nothing Then TitleFont.Dispose()
                If CheckIcon IsNot Nothing Then
                    CheckIcon.Dispose()
                    CheckIcon = Nothing
                End If
                If UnselectedBackBrush IsNot Nothing Then UnselectedBackBrush.Dispose()
            End If
            wdisposed = True
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
#End Region
