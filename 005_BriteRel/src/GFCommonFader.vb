Imports System.Drawing.Drawing2D

''' <summary>
''' A vertical gain fader of the graphic equalizer: title on top, the value in dB at the bottom.
''' Its range is fixed at -12..+12 dB (the owner sets no range). The knob travels Rect.Height - 48
''' pixels; dragging it or pressing on the track sets the value, a right click returns it to 0 dB.
''' </summary>
Public Class GFCommonFader
    Inherits GFControlClass

    Public Title As String = ""
    Public TitleBrush As Brush = Brushes.Black
    ''' <summary>
    ''' Writing this field directly neither redraws nor raises ValueChanged. Values outside -12..12
    ''' are drawn at the track ends.
    ''' </summary>
    Public CurValue As Single

    Private Const MinValue As Single = -12
    Private Const MaxValue As Single = 12
    Private Const KnobHeight As Integer = 10
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Y of the top (MaxValue) and bottom (MinValue) knob centre positions.
    ''' </summary>
    Private Sub Travel(ByRef TopY As Integer, ByRef BottomY As Integer)
        ' The knob centre runs from 21 pixels below the top to Rect.Bottom - 27. For Height 148
        ' that is 100 pixels for 24 dB, or 0.24 dB per pixel.
        TopY = Rect.Y + 16 + KnobHeight \ 2
        BottomY = Rect.Bottom - 32 + KnobHeight \ 2
    End Sub

    Private Function ValueToY(ByVal Value As Single) As Integer
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        Dim F As Single = (Math.Min(MaxValue, Math.Max(MinValue, Value)) - MinValue) / (MaxValue - MinValue)
        ' A value of 6 gives F = (6 + 12) / 24 = 0.75, so with a 100-pixel travel the knob centre
        ' sits 75 pixels above BottomY.
        Return CInt(BottomY - F * (BottomY - TopY))
    End Function

    Private Function YToValue(ByVal Y As Integer) As Single
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        ' A height of exactly 48 leaves no travel. This return avoids dividing by zero.
        If BottomY = TopY Then Return 0
        Dim F As Single = CSng(BottomY - Y) / (BottomY - TopY)
        ' F is clamped to 0..1, so a press above or below the track gives +12 or -12. The result
        ' is not quantised.
        Return MinValue + Math.Min(1, Math.Max(0, F)) * (MaxValue - MinValue)
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim TopY, BottomY As Integer
        Travel(TopY, BottomY)
        Dim CX As Integer = Rect.X + Rect.Width \ 2
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.TopCenter)
            g.DrawString(Title, TextFont, TitleBrush, New RectangleF(Rect.X - 4, Rect.Y, Rect.Width + 8, 14), Fmt)
            ' The value is shown with one decimal, in the same 14-pixel-high band that holds the
            ' title at the top.
            g.DrawString(Format(CurValue, "0.0"), TextFont, Brushes.Black, New RectangleF(Rect.X - 4, Rect.Bottom - 14, Rect.Width + 8, 14), Fmt)
        End Using
        g.FillRectangle(Brushes.DimGray, CX - 2, TopY, 4, BottomY - TopY)
        ' The zero line always falls halfway along the travel, since the range is symmetric.
        Dim ZeroY As Integer = ValueToY(0)
        g.DrawLine(Pens.Gray, Rect.X + 4, ZeroY, Rect.Right - 4, ZeroY)
        Dim Knob As New Rectangle(CX - 9, ValueToY(CurValue) - KnobHeight \ 2, 18, KnobHeight)
        Using Br As New LinearGradientBrush(Knob, Color.WhiteSmoke, Color.DarkGray, LinearGradientMode.Vertical)
            g.FillRectangle(Br, Knob)
        End Using
        g.DrawRectangle(Pens.DimGray, Knob)
        Return True
    End Function

    Private Sub SetValue(ByVal NewValue As Single)
        ' Equal values skip the redraw and the event, so a drag that stays on one pixel raises
        ' nothing.
        If NewValue = CurValue Then Exit Sub
        CurValue = NewValue
        Redraw()
        RaiseEvent ValueChanged(Me, CurValue)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            ' A right press resets to 0 dB. It raises ValueChanged only if the value was not
            ' already 0.
            SetValue(0)
        ElseIf e.Button = MouseButtons.Left Then
            SetValue(YToValue(e.Y))
        End If
        ' The base raises MouseDown after the value has been updated.
        MyBase.Handler_MouseDown(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The button check keeps drags from reacting after the left button is no longer held, even
        ' while HandlingMouseDown is still set.
        If HandlingMouseDown AndAlso e.Button = MouseButtons.Left Then SetValue(YToValue(e.Y))
        MyBase.Handler_MouseMove(sender, e)
    End Sub

End Class
