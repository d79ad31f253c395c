' Flat clickable control that paints itself according to state: a gradient when Selected, a plain
' fill otherwise, a pulsing translucent overlay while hovered, an optional right-pointing triangle
' on the left edge when selected, centered text, and a state-colored border. Mouse-down shifts the
' text and any child controls by one scaled pixel, and mouse-up undoes the shift and raises
' Clicked if the pointer is still inside. Child controls added through AddChildControl route their
' mouse and focus events to the same handlers, so the whole surface behaves as one button. Brush
' colors are synchronized with the color properties during Paint, and size-dependent shapes are
' rebuilt on Resize.
Imports System.ComponentModel
Imports BriteRel

Public Class ctrlFlatButton
    Public Event Clicked(ByVal Sender As Object)

    Private wClick_TextColor As Color = Color.Blue
    '
    Private wHL_TranslucentFill As Color = Color.DodgerBlue
    Private wHL_BorderColor As Color = Color.DodgerBlue
    Private wHL_TextColor As Color = Color.DodgerBlue
    '
    Private wSelected_FillColor1 As Color = Color.Orange
    Private wSelected_FillColor2 As Color = Color.Yellow
    Private wSelected_BorderColor As Color = Color.DarkOrange
    Private wSelected_TextColor As Color = Color.Black
    '
    Private wNormal_FillColor As Color = Color.White
    Private wNormal_BorderColor As Color = Color.DarkGray
    Private wNormal_TextColor As Color = Color.Black

    Private wDrawSelectedTriangle As Boolean = True
    Private wSelectedTriangleColor As Color = Color.Red
    ''' <summary>
    ''' Triangle width in device pixels, scaled by DPI.ScaleX once at construction.
    ''' </summary>
    Private wSelectedTriangleWidth As Integer = DPI.ScaleX(10)
    Private wSelectedTriangleBrush As New SolidBrush(Color.Red)
    Private wSelectedTrianglePath As Drawing2D.GraphicsPath

    Private wText As String

    Private BorderPen As New Pen(Color.Black, DPI.ScaleY(1))
    Private normalBackBrush As New SolidBrush(Color.White)
    Private TextBrush As New SolidBrush(Color.Black)
    ''' <summary>
    ''' Placeholder only; UpdateGradientBrush replaces it on resize with the Selected_FillColor1 and
    ''' Selected_FillColor2 gradient across the client area.
    ''' </summary>
    Private selectedBackBrush As New Drawing2D.LinearGradientBrush( _
                                                    New Point(0, 0), _
                                                    New Point(100, 100), _
                                                    Color.DimGray, _
                                                    Color.White)
    ' highlight
    Private HighlightBrush As New SolidBrush(Color.FromArgb(0, Color.White))
    Private Const HighlightBrush_Max As Integer = 80
    ''' <summary>
    ''' Alpha step per timer tick; its sign is flipped at 0 and at HighlightBrush_Max. From 0 it
    ''' reaches 78 after 26 ticks, and tick 27 gives 81, which is clamped to 80 and reverses the
    ''' direction.
    ''' </summary>
    Private HighlightBrush_AddVal As Integer = 3 ' valor adicionado se o usuario acabou de passar em cima
    ' flags
    Private wGotFocus As Boolean = False
    Private wMouseOver As Boolean
    Private wSelected As Boolean
    Private wMouseDown As Boolean
    '
    Public DrawBottomLine As Boolean = True
    Private wShowText As Boolean = True
    ''' <summary>
    ''' Records whether the children sit at their normal position, so each press shifts them once
    ''' and each release moves them back once.
    ''' </summary>
    Private childControlsUnaltered As Boolean = True

    Public Property ShowText() As Boolean
        Get
            Return wShowText
        End Get
        Set(ByVal value As Boolean)
            wShowText = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            wSelected = value
            Me.Invalidate()
        End Set
    End Property

    Public Property DrawSelectedTriangle() As Boolean
        Get
            Return wDrawSelectedTriangle
        End Get
        Set(ByVal value As Boolean)
            wDrawSelectedTriangle = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SelectedTriangleColor() As Color
        Get
            Return wSelectedTriangleColor
        End Get
        Set(ByVal value As Color)
            wSelectedTriangleColor = value
            Me.Invalidate()
        End Set
    End Property

    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property Text() As String
        Get
            Return wText
        End Get
        Set(ByVal value As String)
            wText = value
            Me.Invalidate()
        End Set
    End Property

    Public Property HL_TranslucentFill() As Color
        Get
            Return wHL_TranslucentFill
        End Get
        Set(ByVal value As Color)
            wHL_TranslucentFill = value
            HighlightBrush.Dispose()
            ' The replacement brush keeps the new color with alpha 0, restarting the fade.
            HighlightBrush = New SolidBrush(Color.FromArgb(0, wHL_TranslucentFill))
            Me.Invalidate()
        End Set
    End Property

    Public Property HL_BorderColor() As Color
        Get
            Return wHL_BorderColor
        End Get
        Set(ByVal value As Color)
            wHL_BorderColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property HL_TextColor() As Color
        Get
            Return wHL_TextColor
        End Get
        Set(ByVal value As Color)
            wHL_TextColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Selected_FillColor1() As Color
        Get
            Return wSelected_FillColor1
        End Get
        Set(ByVal value As Color)
            wSelected_FillColor1 = value
            UpdateGradientBrush()
            Me.Invalidate()
        End Set
    End Property

    Public Property Selected_FillColor2() As Color
        Get
            Return wSelected_FillColor2
        End Get
        Set(ByVal value As Color)
            wSelected_FillColor2 = value
            UpdateGradientBrush()
            Me.Invalidate()
        End Set
    End Property

    Public Property Selected_BorderColor() As Color
        Get
            Return wSelected_BorderColor
        End Get
        Set(ByVal value As Color)
            wSelected_BorderColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Selected_TextColor() As Color
        Get
            Return wSelected_TextColor
        End Get
        Set(ByVal value As Color)
            wSelected_TextColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Normal_FillColor() As Color
        Get
            Return wNormal_FillColor
        End Get
        Set(ByVal value As Color)
            wNormal_FillColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Normal_BorderColor() As Color
        Get
            Return wNormal_BorderColor
        End Get
        Set(ByVal value As Color)
            wNormal_BorderColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Normal_TextColor() As Color
        Get
            Return wNormal_TextColor
        End Get
        Set(ByVal value As Color)
            wNormal_TextColor = value
            Me.Invalidate()
        End Set
    End Property

    Public Property Click_TextColor() As Color
        Get
            Return wClick_TextColor
        End Get
        Set(ByVal value As Color)
            wClick_TextColor = value
        End Set
    End Property

#Region "adicionado"

    Private Sub ctrlFlatButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        wGotFocus = True
        Me.Invalidate()
    End Sub

    Private Sub ctrlFlatButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        wGotFocus = False
        Me.Invalidate()
    End Sub

    Private Sub ctrlFlatButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        wMouseDown = True
        ' The sender may be a child control, since AddChildControl wires the same handler to
        ' children.
        util_MoveChildControls(True)
    End Sub

    Private Sub ctrlFlatButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        wMouseOver = True
        '
        HighlightBrush_AddVal = Math.Abs(HighlightBrush_AddVal)
        HighlightBrush.Color = Color.FromArgb(0, HighlightBrush.Color)
        tmrHighLight.Enabled = True
        '
        Me.Invalidate()
    End Sub

    Private Sub ctrlFlatButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        wMouseOver = False
        tmrHighLight.Enabled = False
        Me.Invalidate()
    End Sub

    Private Sub ctrlFlatButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        wMouseDown = False
        util_MoveChildControls(False)
        '
        Dim wPt As Point = Me.PointToClient(CType(sender, Control).PointToScreen(e.Location))
        If Me.ClientRectangle.Contains(wPt.X, wPt.Y) Then
            RaiseEvent Clicked(Me)
        End If
    End Sub

    Private Sub ctrlFlatButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Layers are painted in order: background, hover overlay, triangle, text, border, and each
        ' one covers the previous ones.
        If wSelected Then
            If selectedBackBrush Is Nothing Then UpdateGradientBrush()
        End If
        '
        With e.Graphics
            If wSelected Then
                .FillRectangle(selectedBackBrush, Me.ClientRectangle)
            Else
                ' Fill and text colors are copied into reusable brushes here rather than in the
                ' property setters.
                If normalBackBrush.Color <> wNormal_FillColor Then normalBackBrush.Color = wNormal_FillColor
                .FillRectangle(normalBackBrush, Me.ClientRectangle)
            End If
            '
            If wMouseOver Then
                .FillRectangle(HighlightBrush, Me.ClientRectangle)
            End If
            '
            If wDrawSelectedTriangle And wSelected Then
                If wSelectedTriangleBrush.Color <> wSelectedTriangleColor Then wSelectedTriangleBrush.Color = wSelectedTriangleColor
                If wSelectedTrianglePath IsNot Nothing Then
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    e.Graphics.FillPath(wSelectedTriangleBrush, wSelectedTrianglePath)
                    e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
                End If
            End If
            '
            Dim wTextColor As Color, wTextBorderColor As Color
            ' Hover colors take precedence over selected colors, which take precedence over normal
            ' ones. A pressed mouse overrides only the text color, not the border.
            If wMouseOver Then
                wTextColor = wHL_TextColor
                wTextBorderColor = wHL_BorderColor
            ElseIf wSelected Then
                wTextColor = wSelected_TextColor
                wTextBorderColor = wSelected_BorderColor
            Else
                wTextColor = wNormal_TextColor
                wTextBorderColor = wNormal_BorderColor
            End If
            If wMouseDown Then wTextColor = wClick_TextColor
            If TextBrush.Color <> wTextColor Then TextBrush.Color = wTextColor
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' Shifts the text one scaled pixel right and down while pressed, matching the
            ' child-control shift; ResetTransform clears it before the border is drawn.
            If wMouseDown Then e.Graphics.TranslateTransform(DPI.ScaleX(1), DPI.ScaleY(1))
            DrawText(e.Graphics, TextBrush)
            If wMouseDown Then e.Graphics.ResetTransform()
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default

            ' linha negra borda
            Dim wRect As Rectangle = Me.ClientRectangle
            ' Shrunk by one pixel because DrawRectangle draws one pixel beyond the rectangle's
            ' width and height.
            wRect.Width -= 1
            wRect.Height -= 1
            If BorderPen.Color <> wTextBorderColor Then BorderPen.Color = wTextBorderColor
            Dim wPen As Pen = BorderPen
            If DrawBottomLine And wSelected Then
                .DrawRectangle(wPen, wRect)
                ' When selected, a white line is drawn over the bottom border between the corners,
                ' so that edge appears open.
                .DrawLine(Pens.White, 1, wRect.Bottom, wRect.Width - 1, wRect.Bottom)
            Else
                .DrawRectangle(wPen, wRect)
            End If
        End With
    End Sub

    Private Sub DrawText(ByVal g As Graphics, ByVal wBrush As Brush)
        If wShowText = False Then Exit Sub
        Dim wSize As SizeF
        With g
            wSize = g.MeasureString(wText, Me.Font)
            ' Centers using the measured text size: a 100x30 client with text measuring 40x14
            ' draws at (30, 8).
            Dim wX As Integer = CInt((Me.ClientRectangle.Width / 2) - (wSize.Width / 2))
            Dim wY As Integer = CInt((Me.ClientRectangle.Height / 2) - (wSize.Height / 2))
            g.DrawString(wText, Me.Font, wBrush, wX, wY)
        End With
    End Sub

    Private Sub ctrlFlatButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Both the gradient and the triangle depend on the client size, so they are rebuilt here.
        UpdateGradientBrush()
        CreateTrianglePath()
    End Sub

    Private Sub CreateTrianglePath()
        If wSelectedTrianglePath IsNot Nothing Then
            wSelectedTrianglePath.Dispose()
            wSelectedTrianglePath = Nothing
        End If
        wSelectedTrianglePath = New System.Drawing.Drawing2D.GraphicsPath
        Dim hh As Integer
        With Me.ClientRectangle
            hh = .Height \ 2
            With wSelectedTrianglePath
                ' Triangle from the top-left corner to (width, half height) and back to the
                ' bottom-left corner; a height of 30 and width of 10 gives (0,0), (10,15), (0,30).
                .AddLine(0, 0, wSelectedTriangleWidth, hh)
                .AddLine(wSelectedTriangleWidth, hh, 0, Me.ClientRectangle.Bottom)
                .CloseFigure()
            End With
        End With
    End Sub

    Private Sub UpdateGradientBrush()
        If selectedBackBrush IsNot Nothing Then
            selectedBackBrush.Dispose()
            selectedBackBrush = Nothing
        End If
        With Me.ClientRectangle
            ' The gradient runs from the bottom-left corner in Selected_FillColor1 to the
            ' top-right corner in Selected_FillColor2.
            selectedBackBrush = New Drawing2D.LinearGradientBrush( _
                                                                    New Point(0, .Bottom), _
                                                                    New Point(.Right, 0), _
                                                                    wSelected_FillColor1, _
                                                                    wSelected_FillColor2)
        End With
    End Sub

    Private Sub tmrHighLight_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrHighLight.Tick
        ' Bounces alpha between 0 and HighlightBrush_Max, clamping at each end and reversing the
        ' step there, then repaints to show the new alpha.
        Dim Alpha As Integer = HighlightBrush.Color.A
        Alpha += HighlightBrush_AddVal
        If Alpha < 0 Then
            HighlightBrush_AddVal *= -1
            Alpha = 0
        ElseIf Alpha > HighlightBrush_Max Then
            HighlightBrush_AddVal *= -1
            Alpha = HighlightBrush_Max
        End If
        HighlightBrush.Color = Color.FromArgb(Alpha, HighlightBrush.Color)
        Me.Invalidate()
    End Sub

    Public Sub AddChildControl(ByVal Ctrl As Control)
        ' The child joins Controls so that util_MoveChildControls shifts it on press, and its
        ' events reuse this control's handlers so hovering or clicking it counts as acting on the
        ' button.
        Me.Controls.Add(Ctrl)
        AddHandler Ctrl.MouseEnter, AddressOf ctrlFlatButton_MouseEnter
        AddHandler Ctrl.MouseLeave, AddressOf ctrlFlatButton_MouseLeave
        AddHandler Ctrl.MouseDown, AddressOf ctrlFlatButton_MouseDown
        AddHandler Ctrl.MouseUp, AddressOf ctrlFlatButton_MouseUp
        AddHandler Ctrl.Enter, AddressOf ctrlFlatButton_Enter
        AddHandler Ctrl.Leave, AddressOf ctrlFlatButton_Leave
    End Sub

    Private Sub util_MoveChildControls(ByVal Clicked As Boolean)
        Dim wDif As Integer = 0
        Dim wDif1 As Integer = DPI.ScaleY(1)
        ' The shift is applied only on a press while the children are at rest and undone only on a
        ' release after a shift, so repeated events never push them further. Errors raised by
        ' moving a child are ignored.
        If Clicked And childControlsUnaltered Then
            wDif = wDif1
            childControlsUnaltered = False
        End If
        If Not Clicked And Not childControlsUnaltered Then
            wDif = -wDif1
            childControlsUnaltered = True
        End If
        If wDif = 0 Then Exit Sub
        For Each Ctrl As Control In Me.Controls
            Try
                Ctrl.Left += wDif
                Ctrl.Top += wDif
            Catch ex As Exception
            End Try
        Next
    End Sub
#End Region

End Class
