Imports BriteRel

''' <summary>
''' A GFControlContainer that the tests drive with the mouse events WinForms would raise, and paint.
''' </summary>
Public Class TestContainer
    Inherits GFControlContainer

    Public Sub New()
        Size = New Size(800, 600)
    End Sub

    Public Sub MoveTo(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.None)
        OnMouseMove(New MouseEventArgs(Button, 0, X, Y, 0))
    End Sub

    ''' <summary>
    ''' Moves to the point, as the pointer does before a press, and presses.
    ''' </summary>
    Public Sub Press(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        MoveTo(X, Y)
        OnMouseDown(New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    Public Sub Release(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        OnMouseUp(New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    ''' <summary>
    ''' Press and release; WinForms then raises Click, which the container hands to the element.
    ''' </summary>
    Public Sub ClickAt(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Press(X, Y, Button)
        Release(X, Y, Button)
        OnClick(EventArgs.Empty)
    End Sub

    Public Sub DoubleClickAt(ByVal X As Integer, ByVal Y As Integer)
        ClickAt(X, Y)
        Press(X, Y)
        Release(X, Y)
        OnDoubleClick(EventArgs.Empty)
    End Sub

    Public Function Shot() As Bitmap
        Dim Bmp As New Bitmap(Width, Height)
        DrawToBitmap(Bmp, New Rectangle(0, 0, Width, Height))
        Return Bmp
    End Function

    ''' <summary>
    ''' Every element of a type below Root, in the order they were added.
    ''' </summary>
    Public Shared Function FindAll(Of T As GFControlClass)(ByVal Root As GFControlClass) As List(Of T)
        Dim Found As New List(Of T)
        For Each Child As GFControlClass In Root.GetChildControls()
            If TypeOf Child Is T Then Found.Add(CType(Child, T))
            Found.AddRange(FindAll(Of T)(Child))
        Next
        Return Found
    End Function

    Public Shared Function Center(ByVal Ctrl As GFControlClass) As Point
        Return New Point(Ctrl.Rect.X + Ctrl.Rect.Width \ 2, Ctrl.Rect.Y + Ctrl.Rect.Height \ 2)
    End Function
End Class
