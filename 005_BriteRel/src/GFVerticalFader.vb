Imports System.Drawing.Drawing2D

''' <summary>
''' A pop-up vertical fader, in dB. The owner places it so that the knob (FaderCenterX/Y from the
''' fader's corner) is under the mouse and hands it the press through Handler_MouseDown; the fader
''' then follows the mouse through the container until the button is released, even if the press
''' began on another element.
''' </summary>
Public Class GFVerticalFader
    Inherits GFControlClass

    Public Value As Double

    ''' <summary>
    ''' These defaults match SetTrimMode. MinValue and MaxValue must differ, or ValueToY divides by
    ''' zero.
    ''' </summary>
    Private MinValue As Double = -20
    Private MaxValue As Double = 20
    Private Const KnobWidth As Integer = 30
    Private Const KnobHeight As Integer = 10
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)

    Private wDragging As Boolean
    Private DragStartY As Integer
    Private DragStartValue As Double
    ''' <summary>
    ''' The container is kept so that EndDrag unsubscribes from the same instance it subscribed to.
    ''' </summary>
    Private DragContainer As GFControlContainer

    Public Event ValueChanged(ByVal NewValue As Double)
    ''' <summary>
    ''' The mouse button was released: the owner hides or removes the fader.
    ''' </summary>
    Public Event SelectionFinished()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Channel trim: -20..+20 dB.
    ''' </summary>
    Public Sub SetTrimMode()
        MinValue = -20
        MaxValue = 20
    End Sub

    Public ReadOnly Property FaderCenterX() As Integer
        Get
            ' The knob centre is given relative to the fader's corner, so the owner can place the
            ' fader at the mouse position minus this offset.
            Return Rect.Width \ 2
        End Get
    End Property

    Public ReadOnly Property FaderCenterY() As Integer
        Get
            ' This follows the current Value, so the knob lands under the mouse whatever the value
            ' is.
            Return ValueToY(Value) - Rect.Y
        End Get
    End Property

    Private Sub Travel(ByRef TopY As Integer, ByRef BottomY As Integer)
        ' 20 pixels at the top are left for the value text and 8 at the bottom. The ends are inset
        ' by half the knob, so the knob stays inside Rect at both limits.
        TopY = Rect.Y + 20 + KnobHeight \ 2
        BottomY = Rect.Bottom - 8 - KnobHeight \ 2
    End Sub

    Private Function ValueToY(ByVal V As Double) As Integer
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        ' Example: Rect.Y 0 and height 200 give TopY 25 and BottomY 187. Value 0 in -20..20 gives
        ' F 0.5 and Y = 187 - 81 = 106.
        Dim F As Double = (Math.Min(MaxValue, Math.Max(MinValue, V)) - MinValue) / (MaxValue - MinValue)
        Return CInt(BottomY - F * (BottomY - TopY))
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        Using Back As New LinearGradientBrush(Rect, Color.WhiteSmoke, Color.Gainsboro, LinearGradientMode.Horizontal)
            g.FillRectangle(Back, Rect)
        End Using
        g.DrawRectangle(Pens.DimGray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            g.DrawString(Format(Value, "#0.0"), TextFont, Brushes.Black, New RectangleF(Rect.X, Rect.Y + 2, Rect.Width, 16), Fmt)
        End Using
        Dim CX As Integer = Rect.X + Rect.Width \ 2
        g.FillRectangle(Brushes.DimGray, CX - 2, TopY, 4, BottomY - TopY)
        ' The line marks 0 dB at the same mapping as the knob.
        Dim ZeroY As Integer = ValueToY(0)
        g.DrawLine(Pens.Gray, Rect.X + 6, ZeroY, Rect.Right - 7, ZeroY)
        Dim Knob As New Rectangle(CX - KnobWidth \ 2, ValueToY(Value) - KnobHeight \ 2, KnobWidth, KnobHeight)
        Using Br As New LinearGradientBrush(Knob, Color.White, Color.SlateGray, LinearGradientMode.Vertical)
            g.FillRectangle(Br, Knob)
        End Using
        g.DrawRectangle(Pens.Black, Knob)
        Return True
    End Function

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseDown(sender, e)
        ' The base handler runs first. Only a left press starts a drag, and wDragging stops a
        ' second press from subscribing the handlers twice.
        If e.Button <> MouseButtons.Left OrElse wDragging Then Exit Sub
        DragContainer = FindContainer()
        ' Without a container there is no way to follow the mouse, so no drag starts.
        If DragContainer Is Nothing Then Exit Sub
        wDragging = True
        DragStartY = e.Y
        DragStartValue = Value
        ' The preview events report moves and releases anywhere in the container, even outside the
        ' fader's Rect.
        AddHandler DragContainer.Preview_MouseMove, AddressOf Container_MouseMove
        AddHandler DragContainer.Preview_MouseUp, AddressOf Container_MouseUp
    End Sub

    Private Sub Container_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean)
        ' The move is cancelled so the container does not pass it on to other elements while the
        ' fader is dragged.
        Cancel = True
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        ' Example: 40 dB over 162 pixels of travel, dragged up 81 pixels, adds 20 dB. Math.Max(1,
        ' ...) guards a zero-length travel.
        Dim NewValue As Double = DragStartValue + (DragStartY - e.Y) * (MaxValue - MinValue) / Math.Max(1, BottomY - TopY)
        ' Rounding to 0.1 dB matches the "#0.0" readout, so ValueChanged fires only when the shown
        ' number changes.
        NewValue = Math.Round(Math.Min(MaxValue, Math.Max(MinValue, NewValue)), 1)
        If NewValue <> Value Then
            Value = NewValue
            Redraw()
            RaiseEvent ValueChanged(Value)
        End If
    End Sub

    ''' <summary>
    ''' The release is not cancelled, so the element that got the press is released as well.
    ''' </summary>
    Private Sub Container_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean)
        EndDrag()
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A release delivered straight to the fader ends the drag too. EndDrag does nothing if the
        ' preview handler already ran.
        EndDrag()
        MyBase.Handler_MouseUp(sender, e)
    End Sub

    Private Sub EndDrag()
        ' EndDrag can be reached from both release paths; the flag makes the second call do
        ' nothing, so SelectionFinished is raised once.
        If Not wDragging Then Exit Sub
        wDragging = False
        ' Both handlers must be removed, or the container would keep calling this fader after it
        ' is hidden.
        RemoveHandler DragContainer.Preview_MouseMove, AddressOf Container_MouseMove
        RemoveHandler DragContainer.Preview_MouseUp, AddressOf Container_MouseUp
        ' The reference is cleared so the next press looks the container up again through
        ' FindContainer.
        DragContainer = Nothing
        RaiseEvent SelectionFinished()
    End Sub

End Class
