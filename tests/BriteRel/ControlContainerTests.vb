Imports BriteRel

Public Class ControlContainerTests

    <Fact>
    Public Sub A_drag_goes_to_the_topmost_element_and_follows_the_mouse_outside_it()
        Dim C As New TestContainer
        ' Over is added first but has the higher zOrder (3 against 2), so the test shows that
        ' zOrder, not the order of adding, picks the target. The two pots overlap at x 40 to 70.
        Dim Under As New GFPotParameter("Low", "", 32, 32) With {.Rect = New Rectangle(10, 10, 60, 70), .zOrder = 2}
        Dim Over As New GFPotParameter("High", "", 32, 32) With {.Rect = New Rectangle(40, 10, 60, 70), .zOrder = 3}
        C.AddControl(Over)
        C.AddControl(Under)
        Dim UnderChanges As Integer
        AddHandler Under.ValueChanged, Sub(s, v) UnderChanges += 1

        C.Press(50, 40)
        ' The drag leaves both pots, going far right and 75 pixels up, and must keep going to
        ' Over. After the release, a held move over Under must not reach Under.
        C.MoveTo(300, 40 - 75, MouseButtons.Left)
        C.Release(300, -35)
        C.MoveTo(60, 10, MouseButtons.Left)

        ' Compared to 3 decimal places.
        Assert.Equal(0.5F, Over.CurValue, 3)
        Assert.Equal(0, UnderChanges)
    End Sub

    <Fact>
    Public Sub A_click_where_two_elements_overlap_goes_to_the_topmost_element()
        Dim C As New TestContainer
        Dim Under As New GFButton("Under", "") With {.Rect = New Rectangle(10, 10, 60, 30), .zOrder = 2}
        Dim Over As New GFButton("Over", "") With {.Rect = New Rectangle(40, 10, 60, 30), .zOrder = 3}
        C.AddControl(Under)
        C.AddControl(Over)
        Dim Fired As New List(Of String)
        AddHandler Under.Click, Sub(b) Fired.Add("under")
        AddHandler Over.Click, Sub(b) Fired.Add("over")

        ' The point (50, 20) lies inside both buttons. Exactly one Click may fire, and it must be
        ' on Over.
        C.ClickAt(50, 20)

        Assert.Equal(New String() {"over"}, Fired.ToArray())
    End Sub

    <Fact>
    Public Sub A_removed_element_gets_no_more_mouse_events()
        Dim C As New TestContainer
        Dim Btn As New GFButton("X", "") With {.Rect = New Rectangle(10, 10, 40, 20)}
        C.AddControl(Btn)
        Dim Ups As Integer
        AddHandler Btn.MouseUp, Sub(s, e) Ups += 1

        C.Press(20, 20)
        ' The element is removed between press and release. The release must then reach no MouseUp
        ' handler, and the element's ParentControl is cleared.
        C.RemoveControl(Btn)
        C.Release(20, 20)

        Assert.Null(Btn.ParentControl)
        Assert.Equal(0, Ups)
    End Sub

    ''' <summary>
    ''' Writes enter and leave events, tagged with its Name, into one shared list, so the order
    ''' across parent and child can be checked.
    ''' </summary>
    Private Class LoggingElement
        Inherits GFControlClass
        Public Log As List(Of String)
        Public Overrides Sub Handler_MouseEnter(sender As Object, e As EventArgs)
            Log.Add("enter " & Name)
        End Sub
        Public Overrides Sub Handler_MouseLeave(sender As Object, e As EventArgs)
            Log.Add("leave " & Name)
        End Sub
    End Class

    <Fact>
    Public Sub Moving_into_a_child_leaves_the_parent_before_entering_the_child_and_back()
        Dim C As New TestContainer
        Dim Log As New List(Of String)
        Dim Parent As New LoggingElement With {.Name = "parent", .Log = Log, .Rect = New Rectangle(100, 100, 100, 100)}
        ' The child's Rect is relative to its parent, so on screen it covers 110 to 130 on both
        ' axes. (115, 115) is inside the child and (150, 180) is inside the parent only.
        Dim Child As New LoggingElement With {.Name = "child", .Log = Log, .Rect = New Rectangle(10, 10, 20, 20)}
        C.AddControl(Parent)
        Parent.AddControl(Child)

        C.MoveTo(150, 180)
        C.MoveTo(115, 115)
        C.MoveTo(150, 180)
        C.MoveTo(500, 500)

        ' Entering the child counts as leaving the parent. Moving back from the child re-enters
        ' the parent, and moving off to (500, 500) leaves it.
        Assert.Equal(New String() {"enter parent", "leave parent", "enter child", "leave child", "enter parent", "leave parent"}, Log.ToArray())
    End Sub

End Class
