''' <summary>
''' A parameter shown as text: the title, then a value box at ParameterBox_X (pixels from the left
''' edge). Dragging up or down in the box changes the value (200 pixels span the range); a double
''' click asks for a number to type.
''' </summary>
Public Class GFTextParameterCtrl
    Inherits GFControlClass

    Public CurValue As Single
    Public MinValue As Single = 0
    Public MaxValue As Single = 1
    Public FormatString As String = "#0.0"
    Public ParameterBox_X As Integer = 50

    Private Title As String
    Private Units As String

    Private Const DragPixels As Integer = 200
    Private DragStartY As Integer
    Private DragStartValue As Single
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)

    Public Sub New(ByVal Title As String, ByVal Units As String)
        Me.Title = Title
        Me.Units = Units
    End Sub

    Private Function BoxRect() As Rectangle
        ' The box runs from ParameterBox_X to the right edge minus 1 and is at least 1 pixel wide.
        ' Height-1 keeps its bottom border inside Rect.
        Return New Rectangle(Rect.X + ParameterBox_X, Rect.Y, Math.Max(1, Rect.Width - ParameterBox_X - 1), Rect.Height - 1)
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim Box As Rectangle = BoxRect()
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleLeft)
            ' The title is laid out only in the area left of the box.
            g.DrawString(Title, TextFont, Brushes.Black, New RectangleF(Rect.X, Rect.Y, ParameterBox_X, Rect.Height), Fmt)
        End Using
        g.FillRectangle(Brushes.White, Box)
        g.DrawRectangle(Pens.Gray, Box)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            g.DrawString(Format(CurValue, FormatString) & " " & Units, TextFont, Brushes.Black, Box, Fmt)
        End Using
        Return True
    End Function

    Private Sub SetValue(ByVal NewValue As Single)
        ' Dragging and typed input both pass through here, so both are clamped to
        ' MinValue..MaxValue.
        NewValue = Math.Min(MaxValue, Math.Max(MinValue, NewValue))
        ' An unchanged value causes no redraw and no event, for example when dragging beyond a
        ' limit.
        If NewValue = CurValue Then Exit Sub
        CurValue = NewValue
        Redraw()
        RaiseEvent ValueChanged(Me, CurValue)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        DragStartY = e.Y
        DragStartValue = CurValue
        MyBase.Handler_MouseDown(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If HandlingMouseDown AndAlso e.Button = MouseButtons.Left Then
            ' Example: range 0..10, dragged up 40 pixels from the press, sets 0 + 40*10/200 = 2
            ' above the start value.
            SetValue(DragStartValue + (DragStartY - e.Y) * (MaxValue - MinValue) / DragPixels)
        End If
        MyBase.Handler_MouseMove(sender, e)
    End Sub

    Protected Overrides Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        ' A double click on the title area is ignored; only the value box opens the prompt.
        If Not BoxRect().Contains(X, Y) Then Exit Sub
        ' The prompt shows the allowed range, and its default text is the current value in
        ' FormatString.
        Dim Typed As String = InputBox(Title & " (" & Format(MinValue, FormatString) & " - " & Format(MaxValue, FormatString) & " " & Units & ")", Title, Format(CurValue, FormatString))
        ' A cancelled or non-numeric answer leaves the value unchanged. A number out of range is
        ' clamped by SetValue.
        If IsNumeric(Typed) Then SetValue(CSng(Typed))
    End Sub

End Class
