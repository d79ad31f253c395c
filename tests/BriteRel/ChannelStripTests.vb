Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions

Public Class ChannelStripTests

    ''' <summary>
    ''' Each field is built fresh for every test, because xUnit creates a new class instance per
    ''' test. C is the container under the mouse calls, Ch the fake channel that records what the
    ''' strip does, and Strip the controller being tested.
    ''' </summary>
    Private C As New TestContainer
    Private Ch As New FakeAudioChannel
    Private Strip As New AudioChannelController

    ''' <summary>
    ''' A strip as the track editor builds one: placed, given its channel, added, laid out.
    ''' </summary>
    Public Sub New()
        ' One aux with ID 1 and two inserts, IDs 10 and 11, at positions 0 and 1. The insert test
        ' depends on these IDs: after the reorder it expects ID 11 to open.
        Ch.Auxes.Add(New AuxDataClass With {.ID = 1L, .Name = "Reverb", .AuxNumber = 0})
        Ch.Inserts.Add(New InsertDataClass With {.ID = 10L, .Name = "Compressor", .InsertNumber = 0})
        Ch.Inserts.Add(New InsertDataClass With {.ID = 11L, .Name = "EQ", .InsertNumber = 1})
        ' The strip's top-left corner is (66, 10) and its height is 300, so Rect.Bottom is 310.
        ' The move test's press at (80, 15) lands in the strip's top area, and the resize press at
        ' 309 lands on its last row.
        Strip.Rect = New Rectangle(66, 10, AudioChannelController.WidthDPI96, 300)
        Strip.AudioChannel = Ch
        C.AddControl(Strip)
        ' Layout and the property refresh run after the strip has both its channel and its
        ' container. The tests then find the trim button by "0.0 dB", which is Ch.Trim of 0 in the
        ' "#0.0 dB" format checked later.
        Strip.ResizeVertical()
        Strip.UpdateAllProperties()
    End Sub

    ''' <summary>
    ''' Takes the first descendant of type T inside the strip. It therefore suits control types the
    ''' strip holds once; the aux test checks that there is exactly one GFAuxPanel.
    ''' </summary>
    Private Function Find(Of T As GFControlClass)() As T
        Return TestContainer.FindAll(Of T)(Strip)(0)
    End Function

    ''' <summary>
    ''' Matches the whole caption exactly. A button whose caption shows a value, such as the trim,
    ''' can only be found this way while that value is known.
    ''' </summary>
    Private Function Button(ByVal Text As String) As GFButton
        Return TestContainer.FindAll(Of GFButton)(Strip).Find(Function(b) b.Text = Text)
    End Function

    <Fact>
    Public Sub Dragging_the_volume_bar_sets_the_channel_volume_with_undo()
        Dim Bar As GFHVolumeBar = Find(Of GFHVolumeBar)()
        ' Presses 2 pixels into the bar and drags 40 pixels past its right end, so the value
        ' should stop at the top of the range rather than run past it.
        C.Press(Bar.Rect.X + 2, Bar.Rect.Y + 5)
        C.MoveTo(Bar.Rect.Right + 40, Bar.Rect.Y + 5, MouseButtons.Left)
        C.Release(Bar.Rect.Right + 40, Bar.Rect.Y + 5)

        ' 6.0 dB is the clamped maximum. The undo entry has the form
        ' Title|UndoType|TypeID|DataStoreMode, as the fake's SaveUndoState joins it.
        Assert.Equal(6.0, Ch.Volume)
        Assert.Equal(6.0, Bar.Value)
        Assert.Contains("Volume change|SignalSettings|1|0", Ch.UndoCalls)
    End Sub

    <Fact>
    Public Sub The_trim_button_pops_a_fader_that_follows_the_drag_and_goes_on_release()
        Dim Trim As GFButton = Button("0.0 dB")
        Dim P As Point = TestContainer.Center(Trim)
        C.Press(P.X, P.Y)
        ' The popup fader is looked up among the container's own children, not the strip's.
        ' Single() fails the test if there is none or more than one.
        Dim Fader As GFVerticalFader = C.ChildControls.OfType(Of GFVerticalFader).Single()
        Assert.True(Fader.Visible)
        ' Dragging 30 pixels upward is expected to raise the trim above 5 dB. Releasing must then
        ' hide the fader, end the button's press state, and rewrite its caption from the new trim.
        C.MoveTo(P.X, P.Y - 30, MouseButtons.Left)
        C.Release(P.X, P.Y - 30)

        Assert.True(Ch.Trim > 5)
        Assert.Contains("Trim change|SignalSettings|3|0", Ch.UndoCalls)
        Assert.False(Fader.Visible)
        Assert.False(Trim.HandlingMouseDown)
        Assert.Equal(Format(Ch.Trim, "#0.0 dB"), Trim.Text)

        ' A right-click on the trim button is expected to reset the trim to 0.0.
        C.ClickAt(P.X, P.Y, MouseButtons.Right)
        Assert.Equal(0.0, Ch.Trim)
    End Sub

    <Fact>
    Public Sub Clicking_the_title_selects_this_channel_alone()
        Dim Title As GFLabel = TestContainer.FindAll(Of GFLabel)(Strip).Find(Function(l) l.Text = "Guitar")
        C.ClickAt(Title.Rect.X + 5, Title.Rect.Y + 5)

        Assert.True(Ch.Selected)
        ' Selecting "alone" means the strip clears the other channels once (ClearChannelSelection)
        ' and marks this one Selected.
        Assert.Equal(1, Ch.ClearSelectionCalls)
    End Sub

    <Fact>
    Public Sub Losing_the_focus_during_a_press_on_the_title_ends_the_press_quietly()
        ' As when the double-click's rename box opens before the release.
        Dim Title As GFLabel = TestContainer.FindAll(Of GFLabel)(Strip).Find(Function(l) l.Text = "Guitar")
        C.Press(Title.Rect.X + 5, Title.Rect.Y + 5)
        ' OnLostFocus is protected on Control, so reflection with Instance Or NonPublic is the
        ' only way the test can raise it on the container. The press has to be started first so
        ' there is something to cancel.
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(C, {EventArgs.Empty})
        Assert.False(Title.HandlingMouseDown)
    End Sub

    <Fact>
    Public Sub Dragging_the_title_starts_a_move_and_the_bottom_edge_a_resize()
        Dim Moves, Resizes As Integer
        AddHandler Strip.BeginVerticalMove, Sub(s, e) Moves += 1
        AddHandler Strip.BeginVerticalResize, Sub(s, e) Resizes += 1

        ' A 5-pixel drag must not start a move yet. The later moves go 15 and 25 pixels from the
        ' press, and the event must fire once for the whole drag, not once per mouse move.
        C.Press(80, 15)
        C.MoveTo(80, 20, MouseButtons.Left)
        Assert.Equal(0, Moves)
        C.MoveTo(80, 30, MouseButtons.Left)
        C.MoveTo(80, 40, MouseButtons.Left)
        C.Release(80, 40)
        Assert.Equal(1, Moves)

        ' A press alone on the strip's last pixel row is enough to start a resize; no movement is
        ' needed.
        C.Press(100, Strip.Rect.Bottom - 1)
        Assert.Equal(1, Resizes)
    End Sub

    <Fact>
    Public Sub The_mute_button_toggles_the_channel_mute()
        Dim P As Point = TestContainer.Center(Button("M"))
        C.ClickAt(P.X, P.Y)
        Assert.True(Ch.Mute)
        C.ClickAt(P.X, P.Y)
        Assert.False(Ch.Mute)
    End Sub

    <Fact>
    Public Sub Inserts_are_bypassed_and_reordered_through_the_host_with_undo()
        Dim Panel As GFInsertPanel = Find(Of GFInsertPanel)()
        ' The point (8, 9) from the panel's corner hits the first insert row's bypass area. The
        ' undo caption comes from the program's setting, with TypeID 0 and DataStoreMode 100.
        C.ClickAt(Panel.Rect.X + 8, Panel.Rect.Y + 9)
        Assert.True(Ch.Inserts(0).Bypass)
        ' The caption is the program's setting (the main program names inserts "Effect").
        Assert.Contains(BriteRel.Settings.InsertCaption & " bypass status|FxList|0|100", Ch.UndoCalls)

        ' Dragging from 27 pixels down to 2 pixels down moves the second insert, EQ, to the top.
        C.Press(Panel.Rect.X + 40, Panel.Rect.Y + 27)
        C.MoveTo(Panel.Rect.X + 40, Panel.Rect.Y + 2, MouseButtons.Left)
        C.Release(Panel.Rect.X + 40, Panel.Rect.Y + 2)
        ' The fake keeps its list order and only rewrites InsertNumber. EQ therefore stays at
        ' index 1 with number 0, while the panel's own InsertList is reordered.
        Assert.Equal(0, Ch.Inserts(1).InsertNumber)
        Assert.Equal(1, Ch.Inserts(0).InsertNumber)
        Assert.Equal("EQ", Panel.InsertList(0).Name)
        Assert.Contains(BriteRel.Settings.InsertCaption & " order change|FxList|0|100", Ch.UndoCalls)

        ' After the reorder the first row is EQ, so a double-click there must open the GUI for ID
        ' 11.
        C.DoubleClickAt(Panel.Rect.X + 40, Panel.Rect.Y + 9)
        Assert.Equal(11L, Ch.ShownInsert)
    End Sub

    <Fact>
    Public Sub An_aux_send_level_and_mute_are_changed_through_the_host()
        Dim Aux As GFAuxPanel = Find(Of GFAuxPanel)()
        ' A click near the panel's bottom-left edge is expected to set the send to its lowest
        ' level, -60 dB. The mute click near the top-right must not create a second aux panel.
        C.ClickAt(Aux.Rect.X + 2, Aux.Rect.Bottom - 5)
        Assert.Equal(-60.0, Ch.Auxes(0).Level)

        C.ClickAt(Aux.Rect.Right - 25, Aux.Rect.Y + 5)
        Assert.True(Ch.Auxes(0).Muted)
        Assert.Single(TestContainer.FindAll(Of GFAuxPanel)(Strip))
    End Sub

    ''' <summary>
    ''' The meter's left bar spans -60..+6 dB over its height less 6 pixels at each end.
    ''' </summary>
    Private Function LitAt(ByVal Shot As Bitmap, ByVal Db As Double) As Boolean
        Dim Meter As GFVUMeter = Find(Of GFVUMeter)()
        ' Example: for a meter 100 pixels high at Y = 0, Top is 6 and Bottom is 94, a span of 88.
        ' For -22 dB this gives 94 - 38/66*88 = 43.3, which rounds to row 43.
        Dim Top As Integer = Meter.Rect.Y + 6, Bottom As Integer = Meter.Rect.Bottom - 6
        Dim Y As Integer = CInt(Bottom - (Db + 60) / 66 * (Bottom - Top))
        Dim Px As Color = Shot.GetPixel(Meter.Rect.X + 6, Y)
        ' Px.R is widened with CInt first, because adding two Byte values in VB stays Byte and
        ' overflows above 255. A pixel counts as lit when red plus green exceeds 100.
        Return CInt(Px.R) + Px.G > 100
    End Function

    <Fact>
    Public Sub The_meter_shows_the_output_or_while_recording_the_input_level()
        ' With an output of -20 dB, the bar must reach -22 but not -18. The last two arguments are
        ' the input values, which matter only once Record is on.
        Strip.SetVUMeterValue(-20, -20, -100, -100)
        Dim Shot As Bitmap = C.Shot()
        Assert.True(LitAt(Shot, -22))
        Assert.False(LitAt(Shot, -18))

        Ch.Record = True
        Strip.SetVUMeterValue(-20, -20, -3, -3)
        Shot = C.Shot()
        Assert.True(LitAt(Shot, -5))

        Dim Meter As GFVUMeter = Find(Of GFVUMeter)()
        ' A right-click on the meter is expected to switch the channel to always showing the
        ' output.
        C.ClickAt(Meter.Rect.X + 5, Meter.Rect.Y + 50, MouseButtons.Right)
        Assert.True(Ch.VU_Meter_AlwaysOutputMode)
    End Sub

    <Fact>
    Public Sub The_default_channel_height_is_the_medium_preset()
        ' The fake reports HeightPixels of 100, so HeightMedium must be 100. From the medium
        ' height, next is large and previous is small.
        Assert.Equal(Ch.HeightPixels, Strip.HeightMedium)
        Strip.Rect.Height = Strip.HeightMedium
        Assert.Equal(Strip.HeightLarge, Strip.GetNextHeight())
        Assert.Equal(Strip.HeightSmall, Strip.GetPreviousHeight())
    End Sub

End Class
