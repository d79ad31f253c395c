''' <summary>
''' Base of every custom-drawn element that lives in a GFControlContainer. An element has no window
''' of its own: the container hands it mouse, keyboard and paint calls through the Global_* methods,
''' and the element passes them on to its children (topmost first) and then to its own Handler_*
''' overridables. Rect is in container pixels; AddControl moves a child's local rectangle into
''' container coordinates by the parent's corner.
''' </summary>
Public Class GFControlClass
    Implements IComparable(Of GFControlClass)

    Public Rect As Rectangle
    Public Visible As Boolean = True
    ''' <summary>
    ''' A disabled element still takes the mouse from the elements under it, but does not act on it.
    ''' </summary>
    Public Enabled As Boolean = True
    Public Name As String = ""
    Public Tag As Object
    Public zOrder As Integer
    Public ManageDPI As Boolean
    Public HasFocus As Boolean
    ''' <summary>
    ''' True from a handled press until its release. While it is set the container sends every move
    ''' and the release straight to this element, even outside Rect.
    ''' </summary>
    Public HandlingMouseDown As Boolean
    ''' <summary>
    ''' The GFControlContainer or element this one was added to; Nothing once it is removed.
    ''' </summary>
    Public ParentControl As Object
    Public ToolTip As String = ""

    Public Enum KeyboardEvent_Result
        [False]
        Handled
    End Enum

    Public Event GotFocus(ByVal sender As Object)
    Public Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

    ''' <summary>
    ''' The deepest element that took the last press, its Preview_MouseDown included. As WinForms
    ''' clicks only the control that was pressed, a click reaches no other element: not one that a
    ''' drag ended over, nor one under an element that took the press for itself.
    ''' </summary>
    Private Shared Pressed As GFControlClass
    Private wChildControls As New List(Of GFControlClass)
    Private wDPIScaled As Boolean
    Private wMouseInside As Boolean

    Public Function CompareTo(ByVal other As GFControlClass) As Integer Implements System.IComparable(Of GFControlClass).CompareTo
        Return zOrder.CompareTo(other.zOrder)
    End Function

#Region "Children"
    ''' <summary>
    ''' The child's Rect is taken as local to this element and offset into container coordinates
    ''' before its Created runs. KeepPosition only matters for DPI scaling: the child's size is
    ''' scaled but not its position.
    ''' </summary>
    Public Sub AddControl(ByVal Ctrl As GFControlClass, Optional ByVal KeepPosition As Boolean = False)
        Ctrl.ParentControl = Me
        Ctrl.OffsetRectangle(Rect.X, Rect.Y)
        AddHandler Ctrl.GotFocus, AddressOf Child_GotFocus
        Ctrl.addControl_Created()
        If ManageDPI Then
            Ctrl.ManageDPI = True
            Ctrl.addControl_ScaleByDPI(KeepPosition)
        End If
        wChildControls.Add(Ctrl)
    End Sub

    Public Sub RemoveControl(ByVal Ctrl As GFControlClass)
        If wChildControls.Remove(Ctrl) Then
            RemoveHandler Ctrl.GotFocus, AddressOf Child_GotFocus
            Ctrl.ParentControl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A copy in the order the children were added, so callers may remove children while they walk
    ''' it.
    ''' </summary>
    Public Function GetChildControls() As List(Of GFControlClass)
        Return New List(Of GFControlClass)(wChildControls)
    End Function

    ''' <summary>
    ''' Children by zOrder; equal zOrders keep the order they were added in.
    ''' </summary>
    Private Function SortedChildren() As List(Of GFControlClass)
        Return wChildControls.OrderBy(Function(c) c.zOrder).ToList()
    End Function

    Private Sub Child_GotFocus(ByVal sender As Object)
        RaiseEvent GotFocus(sender)
    End Sub

    Public Function FindContainer() As GFControlContainer
        Dim P As Object = ParentControl
        Do While P IsNot Nothing
            If TypeOf P Is GFControlContainer Then Return CType(P, GFControlContainer)
            P = CType(P, GFControlClass).ParentControl
        Loop
        Return Nothing
    End Function
#End Region

#Region "Position and drawing"
    ''' <summary>
    ''' One pixel wider and taller than Rect, so an outline drawn on Rect is repainted too.
    ''' </summary>
    Public Overridable Sub Redraw()
        Dim Cnt As GFControlContainer = FindContainer()
        If Cnt IsNot Nothing Then Cnt.Invalidate(New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1))
    End Sub

    Public Sub SetRectangleTop(ByVal Top As Integer)
        OffsetRectangle(0, Top - Rect.Y)
    End Sub

    Public Sub SetRectangleLeft(ByVal Left As Integer)
        OffsetRectangle(Left - Rect.X, 0)
    End Sub

    ''' <summary>
    ''' Moves this element and all its children.
    ''' </summary>
    Public Sub OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        Rect.Offset(addX, addY)
        Handler_OffsetRectangle(addX, addY)
        For Each Ctrl As GFControlClass In wChildControls
            Ctrl.OffsetRectangle(addX, addY)
        Next
    End Sub

    Public Sub addControl_Created()
        Created()
    End Sub

    ''' <summary>
    ''' Scales an element once: an element removed and added again, or scaled by its parent after
    ''' AddControl already did, keeps its size.
    ''' </summary>
    Public Sub addControl_ScaleByDPI(ByVal KeepPosition As Boolean)
        If wDPIScaled Then Exit Sub
        wDPIScaled = True
        ScaleByDPI(KeepPosition)
    End Sub

    Public Sub SetToolTip(ByVal Ctrl As Control, ByVal Tip As ToolTip)
        Tip.SetToolTip(Ctrl, ToolTip)
    End Sub
#End Region

#Region "Overridables"
    Protected Overridable Sub Created()
    End Sub

    Protected Overridable Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        If Not KeepPosition Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)
        For Each Ctrl As GFControlClass In wChildControls
            Ctrl.addControl_ScaleByDPI(KeepPosition)
        Next
    End Sub

    Public Overridable Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
    End Sub

    Public Overridable Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
    End Sub

    Protected Overridable Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
    End Sub

    Public Overridable Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent MouseDown(Me, e)
    End Sub

    Public Overridable Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent MouseMove(Me, e)
    End Sub

    Public Overridable Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent MouseUp(Me, e)
    End Sub

    Public Overridable Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Overridable Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' True keeps the move from the children; this element then counts as hovered.
    ''' </summary>
    Public Overridable Function Preview_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal PrevHoverCtrl As GFControlClass) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' True consumes the press: neither the children nor Handler_MouseDown see it, and no drag
    ''' starts, so the release goes through Preview_MouseUp again.
    ''' </summary>
    Public Overridable Function Preview_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) As Boolean
        Return False
    End Function

    Public Overridable Function Preview_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Draws the element under its children. The children and Handler_PaintForeground are drawn
    ''' whatever it returns.
    ''' </summary>
    Public Overridable Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Return True
    End Function

    Public Overridable Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As PaintEventArgs)
    End Sub

    Protected Overridable Function Handler_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) As KeyboardEvent_Result
        Return KeyboardEvent_Result.False
    End Function

    Protected Overridable Function Handler_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) As KeyboardEvent_Result
        Return KeyboardEvent_Result.False
    End Function
#End Region

#Region "Dispatch from the container"
    ''' <summary>
    ''' Returns True when the point is inside this element, so the container stops looking.
    ''' </summary>
    Public Function Global_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs) As Boolean
        If Not Rect.Contains(X, Y) Then Return False
        Dim Children As List(Of GFControlClass) = SortedChildren()
        For i As Integer = Children.Count - 1 To 0 Step -1
            If Children(i).Visible AndAlso Children(i).Global_Click(sender, X, Y, Button) Then Return True
        Next
        If Enabled AndAlso Pressed Is Me Then Handler_Click(sender, X, Y, Button)
        Return True
    End Function

    Public Function Global_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs) As Boolean
        If Not Rect.Contains(X, Y) Then Return False
        Dim Children As List(Of GFControlClass) = SortedChildren()
        For i As Integer = Children.Count - 1 To 0 Step -1
            If Children(i).Visible AndAlso Children(i).Global_DoubleClick(sender, X, Y, Button) Then Return True
        Next
        If Enabled Then Handler_DoubleClick(sender, X, Y, Button)
        Return True
    End Function

    Public Function Global_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) As Boolean
        If Not Rect.Contains(e.X, e.Y) Then Return False
        Pressed = Me
        If Preview_MouseDown(sender, e) Then Return True
        Dim Children As List(Of GFControlClass) = SortedChildren()
        For i As Integer = Children.Count - 1 To 0 Step -1
            If Children(i).Visible AndAlso Children(i).Global_MouseDown(sender, e) Then Return True
        Next
        If Not Enabled Then Return True
        HandlingMouseDown = (e.Button = MouseButtons.Left)
        HasFocus = True
        RaiseEvent GotFocus(Me)
        Handler_MouseDown(sender, e)
        Return True
    End Function

    ''' <summary>
    ''' Returns the deepest element under the mouse, or Nothing when the point is outside. The
    ''' element that the mouse enters gets Handler_MouseEnter after the previous one got
    ''' Handler_MouseLeave.
    ''' </summary>
    Public Function Global_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal PrevHover As GFControlClass) As GFControlClass
        If Not Rect.Contains(e.X, e.Y) Then Return Nothing
        Dim Previewed As Boolean = Preview_MouseMove(sender, e, PrevHover)
        If Not Previewed Then
            Dim Children As List(Of GFControlClass) = SortedChildren()
            For i As Integer = Children.Count - 1 To 0 Step -1
                If Children(i).Visible Then
                    Dim Hovered As GFControlClass = Children(i).Global_MouseMove(sender, e, PrevHover)
                    If Hovered IsNot Nothing Then Return Hovered
                End If
            Next
        End If
        If Not (PrevHover Is Me) Then
            If PrevHover IsNot Nothing Then PrevHover.Global_MouseLeave(sender, EventArgs.Empty)
            wMouseInside = True
            Handler_MouseEnter(sender, EventArgs.Empty)
        End If
        If Not Previewed AndAlso Enabled Then Handler_MouseMove(sender, e)
        Return Me
    End Function

    Public Sub Global_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        If Not wMouseInside Then Exit Sub
        wMouseInside = False
        Handler_MouseLeave(sender, e)
    End Sub

    Public Function Global_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) As Boolean
        If Not Rect.Contains(e.X, e.Y) Then Return False
        If Preview_MouseUp(sender, e) Then Return True
        Dim Children As List(Of GFControlClass) = SortedChildren()
        For i As Integer = Children.Count - 1 To 0 Step -1
            If Children(i).Visible AndAlso Children(i).Global_MouseUp(sender, e) Then Return True
        Next
        HandlingMouseDown = False
        If Enabled Then Handler_MouseUp(sender, e)
        Return True
    End Function

    ''' <summary>
    ''' The focused element gets the key first; otherwise the children are asked in turn.
    ''' </summary>
    Public Function Global_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) As KeyboardEvent_Result
        If Not Visible Then Return KeyboardEvent_Result.False
        If HasFocus Then Return Handler_KeyDown(sender, e)
        For Each Ctrl As GFControlClass In SortedChildren()
            Dim Result As KeyboardEvent_Result = Ctrl.Global_KeyDown(sender, e)
            If Result <> KeyboardEvent_Result.False Then Return Result
        Next
        Return KeyboardEvent_Result.False
    End Function

    Public Function Global_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) As KeyboardEvent_Result
        If Not Visible Then Return KeyboardEvent_Result.False
        If HasFocus Then Return Handler_KeyUp(sender, e)
        For Each Ctrl As GFControlClass In SortedChildren()
            Dim Result As KeyboardEvent_Result = Ctrl.Global_KeyUp(sender, e)
            If Result <> KeyboardEvent_Result.False Then Return Result
        Next
        Return KeyboardEvent_Result.False
    End Function

    ''' <summary>
    ''' Paints this element, then its visible children in zOrder, then its foreground.
    ''' </summary>
    Public Sub Global_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        If Not Visible Then Exit Sub
        Handler_Paint(sender, e)
        For Each Ctrl As GFControlClass In SortedChildren()
            Ctrl.Global_Paint(sender, e)
        Next
        Handler_PaintForeground(sender, e)
    End Sub
#End Region

End Class
