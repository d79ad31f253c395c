' Draws a vertical level meter of 21 stacked bars inside a cut-corner border, and lets the user
' set a value between Minimum and Maximum by dragging with the left mouse button. Resize must run
' before the first Paint: it builds the border path and bar rectangle and reallocates the brush
' cache that Paint fills lazily. Paint asks BarsToShow how many bars, counted from the top, stay
' unlit for the current value. MouseDown records the press point and starting value, MouseMove
' recomputes the value from the vertical distance and raises ValueChanging, and MouseUp raises
' ValueChanged once per drag.
Imports GlobalDefinitions

Public Class ControlVolume
    Private BorderPen As New Pen(Color.DarkGreen, 2)
    Private BorderPath As Drawing2D.GraphicsPath
    '
    Private Const TotalDisplayBars As Integer = 20 ' indicator bars. 21 bars are displayed, hidden or not
    Private Const BarDistance As Integer = 4
    Private BarRect As System.Drawing.Rectangle
    Private Gradients() As Drawing2D.LinearGradientBrush
    Private BarsToDisplay As Integer
    ''' <summary>
    ''' The value range is converted to whole units in BarsToShow, so fractional limits are rounded
    ''' when drawn.
    ''' </summary>
    Private minValue As Double = -60.0
    Private maxValue As Double = 6.0
    Private curValue As Double = 2
    '
    Private MouseDownY As Integer
    Private PrevMouseDownY As Integer
    Private MouseDownValue As Double
    ''' <summary>
    ''' True only between a left-button press and its release; gates both the drag updates and the
    ''' ValueChanged event.
    ''' </summary>
    Private MM_Initialized As Boolean
    Private MM_DifFactor As Double
    '
    Public MMDefaultFactor As Double = 0.2 ' when no modifiers CTRL or SHIFT is pressed
    Public MMControlFactor As Double = 0.1

    Public Event ValueChanging(ByVal Sender As Object, ByVal NewValue As Double)
    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Double)

    Public Property Maximum() As Double
        Get
            Return maxValue
        End Get
        Set(ByVal value As Double)
            maxValue = value
        End Set
    End Property

    Public Property Minimum() As Double
        Get
            Return minValue
        End Get
        Set(ByVal value As Double)
            minValue = value
        End Set
    End Property

    Public Property Value() As Double
        Get
            Return curValue
        End Get
        Set(ByVal value As Double)
            ' No clamping here, so Value can hold a number outside the range; BarsToShow clamps
            ' only for drawing.
            curValue = value
            Me.Refresh()
        End Set
    End Property

    Public Property BorderColor() As Color
        Get
            Return BorderPen.Color
        End Get
        Set(ByVal value As Color)
            BorderPen.Color = value
        End Set
    End Property

    Private Sub CreateShapePath()
        Dim wPath As New Drawing2D.GraphicsPath
        '
        Dim P0 = GetPoint(0.03, 0), P1 = GetPoint(0.97, 0)
        Dim P2 = GetPoint(1, 0.05), P3 = GetPoint(1, 0.95)
        Dim P4 = GetPoint(0.97, 1), P5 = GetPoint(0.03, 1)
        Dim P6 = GetPoint(0, 0.95), P7 = GetPoint(0, 0.05)
        '
        wPath.AddLine(P0, P1)
        wPath.AddCurve(New PointF() {P1, P2})
        wPath.AddLine(P2, P3)
        wPath.AddCurve(New PointF() {P3, P4})
        wPath.AddLine(P4, P5)
        wPath.AddCurve(New PointF() {P5, P6})
        wPath.AddLine(P6, P7)
        wPath.AddCurve(New PointF() {P7, P0})
        '
        If BorderPath IsNot Nothing Then BorderPath.Dispose()
        BorderPath = wPath
    End Sub

    Private Function SubLeftFromPoint(ByVal wPoint As PointF) As PointF
        wPoint.X = wPoint.X + 1
        Return wPoint
    End Function

    Private Function SubRightFromPoint(ByVal wPoint As PointF) As PointF
        wPoint.X = wPoint.X - 1
        Return wPoint
    End Function

    Private Function GetPoint(ByVal Xpos As Double, ByVal Ypos As Double) As PointF
        ' Fractions are applied to size minus one so that 1.0 lands on the last pixel; a width of
        ' 40 maps 0.97 to 37.83.
        Return New PointF((Me.ClientRectangle.Width - 1) * Xpos, (Me.ClientRectangle.Height - 1) * Ypos)
    End Function

    Private Sub ControlVolume_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        MM_Initialized = False
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' Both the start position and the start value are stored because MouseMove measures
            ' from the press point, not from the last move, so rounding never accumulates.
            MouseDownY = e.Y
            PrevMouseDownY = e.Y
            MouseDownValue = curValue
            MM_Initialized = True
            'Check Ctrl key in parent form.
            If Util.IsCtrlKeyPressed() Then
                MM_DifFactor = MMControlFactor
            Else
                MM_DifFactor = MMDefaultFactor
            End If
        End If
    End Sub

    Private Sub ControlVolume_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If MM_Initialized = False Then Exit Sub
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub ' se esta movendo o mouse sem click, nao interessa
        If e.Y = PrevMouseDownY Then Exit Sub
        ' Dragging down lowers the value and dragging up raises it. With factor 0.2, moving 25 px
        ' down gives YDif 5, so a press at value 2 yields -3, clamped to the range.
        Dim YDif As Double = (e.Y - MouseDownY) * MM_DifFactor
        curValue = Util.FixBound(MouseDownValue - YDif, minValue, maxValue)
        RaiseEvent ValueChanging(Me, curValue)
        PrevMouseDownY = e.Y
        Me.Refresh()
    End Sub

    ' codigo de evento original
    Private Sub ControlVolume_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If MM_Initialized Then
            RaiseEvent ValueChanged(Me, curValue)
        End If
        MM_Initialized = False
    End Sub

    Private Sub ControlVolume_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim wGraphics As Graphics = e.Graphics
        Dim wRect = BarRect
        wRect.Y = BarDistance
        Dim BarsToDisplay As Integer = BarsToShow()
        ' The loop runs 0 to TotalDisplayBars inclusive, so 21 bars are drawn top to bottom. Bars
        ' with index below BarsToDisplay get only an outline; the rest are filled. The top two
        ' bars use the red gradient.
        For I As Integer = 0 To TotalDisplayBars
            If Gradients(I) Is Nothing Then
                If I > 1 Then
                    Gradients(I) = New Drawing2D.LinearGradientBrush(wRect, Color.LightGreen, Color.DarkGreen, Drawing2D.LinearGradientMode.ForwardDiagonal)
                Else
                    Gradients(I) = New Drawing2D.LinearGradientBrush(wRect, Color.Pink, Color.DarkRed, Drawing2D.LinearGradientMode.ForwardDiagonal)
                End If
            End If
            If I < BarsToDisplay Then
                wGraphics.DrawRectangle(Pens.LightGreen, wRect)
            Else
                wGraphics.FillRectangle(Gradients(I), wRect)
                wGraphics.DrawRectangle(Pens.Green, wRect)
            End If
            wRect.Offset(0, wRect.Height + BarDistance)
        Next
        'OK agora a borda
        wGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        wGraphics.DrawPath(BorderPen, BorderPath)
        wGraphics = Nothing
    End Sub

    Private Function BarsToShow() As Integer
        ' Example with -60 to 6 and value 2: TotalUnits is 66 and the current units are 62, so
        ' Fraction is about 0.939 and 21 - 19.73 rounds to 1. Only the top bar stays unlit.
        Dim TotalUnits As Integer = CInt(maxValue - minValue)
        Dim CurrentValueUnits As Integer = CInt(Util.FixBound(curValue, minValue, maxValue) - minValue)
        Dim Fraction As Double = CurrentValueUnits / TotalUnits
        BarsToDisplay = CInt((TotalDisplayBars + 1) - (TotalDisplayBars + 1) * Fraction)
        Return BarsToDisplay
    End Function

    Private Sub ControlVolume_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        CreateShapePath()
        BarRect.X = BarDistance
        ' Leaves a 4 px margin on each side plus one pixel, because DrawRectangle paints one pixel
        ' past its width.
        BarRect.Width = Me.Width - (BarDistance * 2 + 1)
        ' Twenty gaps and both margins are removed before dividing. For example, height 288 gives
        ' (288 - 80 - 8) \ 21 = 9 px.
        Dim BarHeight As Integer = CInt((Me.ClientRectangle.Height - (TotalDisplayBars * BarDistance) - BarDistance * 2) \ (TotalDisplayBars + 1))
        BarRect.Height = BarHeight
        If Gradients IsNot Nothing Then
            For Each wBrush As Drawing2D.LinearGradientBrush In Gradients
                If wBrush IsNot Nothing Then wBrush.Dispose()
            Next
        End If
        ' The fresh array holds 21 empty slots, which makes Paint rebuild every brush for the new
        ' bar size.
        ReDim Gradients(TotalDisplayBars)
    End Sub

End Class
