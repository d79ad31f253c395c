Imports AudioEngine

''' <summary>
''' The clip tab on the clips selected in the editor: clip effects, gain, mute, fades, name and
''' the EQ bars, run through the main window's handlers.
''' </summary>
<Collection("AudioEngine")>
Public Class Panel_ClipTabTests

    ''' <summary>The "+" button's menu, and the built-in effect picked in it.</summary>
    Private Shared Sub AddClipEffect(ByVal S As PanelSong, ByVal Name As String)
        ' The "+" button's click handler opens the menu that AddClipEffect then searches.
        Dim Add = S.Field(Of Button)("btnClipAddFX")
        S.Run("btnClipAddFX_Click", Add, EventArgs.Empty)
        Dim Menu = S.Field(Of ToolStripMenuItem)("mnuClipFXNew")
        ' The "+" menu holds submenus whose items are the effects. Both levels are flattened and
        ' the first item with matching text is clicked. First throws if no effect has that name.
        Dim Items = Menu.DropDownItems.Cast(Of ToolStripItem)().SelectMany(Function(i) CType(i, ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem)())
        Items.First(Function(i) i.Text = Name).PerformClick()
        ' The context menu is closed explicitly, and pumping for 100 lets the queued work finish
        ' before the caller inspects the clip.
        S.Field(Of ContextMenuStrip)("ContextMnuAddClipFX").Close()
        MainWindowHarness.Pump(100)
    End Sub

    ''' <summary>
    ''' Returns a point 30 pixels into the row and halfway down it, in the list's client
    ''' coordinates. For example, a row at Y 20 with height 17 gives Y 20 + 8 = 28.
    ''' </summary>
    Private Shared Function ListItemPoint(ByVal S As PanelSong, ByVal Index As Integer) As Point
        Dim Bounds As Rectangle = S.Field(Of ListView)("FxCheckedListBox").Items(Index).Bounds
        Return New Point(Bounds.X + 30, Bounds.Y + Bounds.Height \ 2)
    End Function

    <Fact>
    Public Sub ClipEffectsAreAddedReorderedBypassedCopiedAndRemoved()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            Dim Clip = S.Clips(0)
            S.SelectClips(Clip)
            Assert.Equal("tone1", S.Field(Of Label)("lblSelectedClip").Text)
            AddClipEffect(S, "Delay")
            AddClipEffect(S, "Chorus")
            ' The clip's effects are listed in the order they were added.
            Assert.Equal({"Delay", "Chorus"}, PanelSong.ClipEffects(Clip))

            ' Dragged from the first row onto the second.
            Dim List = S.Field(Of ListView)("FxCheckedListBox")
            Dim From As Point = ListItemPoint(S, 0)
            ' The drop point is converted to screen coordinates because DragEventArgs carries
            ' screen coordinates. The MouseDown below uses client ones.
            Dim Onto As Point = List.PointToScreen(ListItemPoint(S, 1))
            S.Run("FxCheckedListBox_MouseDown", List, New MouseEventArgs(MouseButtons.Left, 1, From.X, From.Y, 0))
            ' The drag data carries the first row's Tag under the format name "VSTItemIndex".
            Dim Data As New DataObject("VSTItemIndex", List.Items(0).Tag)
            S.Run("FxCheckedListBox_DragDrop", List, New DragEventArgs(Data, 0, Onto.X, Onto.Y, DragDropEffects.Move, DragDropEffects.Move))
            Assert.Equal({"Chorus", "Delay"}, PanelSong.ClipEffects(Clip))
            ' The reorder is recorded as an undo step with this caption.
            Assert.Equal("change clip fx order", S.P.Undo.UndoCaption)

            ' The unchecked box bypasses the effect.
            List.Items(0).Checked = False
            ' Unchecking is picked up by the list's own event, and the pump lets it run before
            ' Bypass is read.
            MainWindowHarness.Pump(100)
            Assert.True(Clip.FXSettings.FXList(0).Bypass)

            List.Items(0).Selected = True
            ' Copy acts on the selected row, which is Chorus at index 0 after the reorder.
            S.Run("mnuClipfxCopy_Click", S.Main, EventArgs.Empty)
            S.SelectClips(S.Clips(1))
            S.Run("mnuClipfxPaste_Click", S.Main, EventArgs.Empty)
            Assert.Equal({"Chorus"}, PanelSong.ClipEffects(S.Clips(1)))
            ' The pasted effect keeps the bypass state it was copied with.
            Assert.True(S.Clips(1).FXSettings.FXList(0).Bypass)

            ' The menu's "Show editor" opens the editor again once it was closed.
            S.SelectClips(Clip)
            ' ToList snapshots the matching forms, because closing a form removes it from
            ' Application.OpenForms while the loop would still be walking it.
            For Each Editor In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Text = "Delay").ToList()
                Editor.Close()
            Next
            ' Row 1 holds Delay after the reorder, so this reopens the editor that was just
            ' closed.
            List.Items(1).Selected = True
            S.Run("mnuClipfxShowEditor_Click", S.Main, EventArgs.Empty)
            MainWindowHarness.WaitFor("editor", Function() Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Text = "Delay" AndAlso f.Visible))

            ' Remove acts on the still-selected row 1, leaving only Chorus.
            S.Run("btnRemoveClipFX_Click", S.Main, EventArgs.Empty)
            Assert.Equal({"Chorus"}, PanelSong.ClipEffects(Clip))
        End Using
    End Sub

    <Fact>
    Public Sub ClipEffectsArePastedOnAndRemovedFromEverySelectedClip()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectClips(S.Clips(0))
            AddClipEffect(S, "Flanger")
            S.Field(Of ListView)("FxCheckedListBox").Items(0).Selected = True
            S.Run("mnuClipfxCopy_Click", S.Main, EventArgs.Empty)
            ' Clip 0 already holds the Flanger, so pasting onto both gives it a second copy and
            ' clip 1 its first.
            S.SelectClips(S.Clips(0), S.Clips(1))
            S.Run("mnuClipfxPaste_Click", S.Main, EventArgs.Empty)
            Assert.Equal({"Flanger", "Flanger"}, PanelSong.ClipEffects(S.Clips(0)))
            Assert.Equal({"Flanger"}, PanelSong.ClipEffects(S.Clips(1)))

            ' Removing from several clips removes all their effects, once confirmed.
            H.OnMessageBox("Yes")
            S.Run("btnRemoveClipFX_Click", S.Main, EventArgs.Empty)
            Assert.Equal(0, H.Unanswered)
            Assert.Empty(PanelSong.ClipEffects(S.Clips(0)))
            Assert.Empty(PanelSong.ClipEffects(S.Clips(1)))
        End Using
    End Sub

    <Fact>
    Public Sub ClipGainMuteFadeAndNameChangeTheSelectedClip()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            Dim Clip = S.Clips(0)
            S.SelectClips(Clip)
            ' 30 on the gain slider is expected to read as 3.0 dB.
            S.Field(Of TrackBar)("trkClipGain").Value = 30
            S.Run("trkClipGain_Scroll", S.Main, EventArgs.Empty)
            Assert.Equal(3.0, Clip.Gain, 3)

            ' Setting Checked fires the box's own handler, so mute needs no Run call.
            S.Field(Of CheckBox)("chkClipMute").Checked = True
            Assert.True(Clip.Muted)

            Dim FadeIn = S.Field(Of TextBox)("txtClipFadeIN")
            FadeIn.Text = "500 ms"
            ' The fade applies on Enter. "500 ms" becomes a positive length in beats, while the
            ' box keeps the text as typed.
            S.Run("txtClipFadeINOUT_KeyDown", FadeIn, New KeyEventArgs(Keys.Enter))
            Assert.True(Clip.FadeIN_LengthBeats > 0)
            Assert.Equal("500 ms", FadeIn.Text)
            Assert.Equal("set fade in", S.P.Undo.UndoCaption)

            H.OnInputBox("Change name", "Intro")
            S.Run("lblSelectedClip_DoubleClick", S.Main, EventArgs.Empty)
            Assert.Equal("Intro", Clip.Title)
            Assert.Equal("Intro", S.Field(Of Label)("lblSelectedClip").Text)
            ' Clip 1 keeps mute off and 0.0 gain, so every change went to the selected clip only.
            Assert.False(S.Clips(1).Muted)
            Assert.Equal(0.0, S.Clips(1).Gain, 3)
        End Using
    End Sub

    <Fact>
    Public Sub GainOfAClipOutsideTheSlidersRangeMovesFromItsOwnGain()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            Dim Clip = S.Clips(0)
            ' The clip starts at 8 dB, yet slider value 30 yields 3.0 dB. The slider value becomes
            ' the gain instead of being added to 8.
            Clip.Gain = 8
            S.SelectClips(Clip)
            S.Field(Of TrackBar)("trkClipGain").Value = 30
            S.Run("trkClipGain_Scroll", S.Main, EventArgs.Empty)
            Assert.Equal(3.0, Clip.Gain, 3)
        End Using
    End Sub

    <Fact>
    Public Sub GainOfClipsWithDifferentGainsMovesEachByTheSameStep()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectClips(S.Clips(0))
            ' Clip 0 is set to 3.0 dB first so the two clips differ, at 3.0 and 0.0.
            S.Field(Of TrackBar)("trkClipGain").Value = 30
            S.Run("trkClipGain_Scroll", S.Main, EventArgs.Empty)
            S.SelectClips(S.Clips(0), S.Clips(1))
            Assert.Equal("Multiple selected", S.Field(Of Label)("lblSelectedClip").Text)
            Assert.True(S.Field(Of Label)("lblClipGainGlobal").Visible)
            S.Field(Of TrackBar)("trkClipGain").Value = 20
            ' With both selected, 20 acts as a 2.0 dB step on each clip's own gain: 3.0 becomes
            ' 5.0 and 0.0 becomes 2.0, keeping the 3 dB gap.
            S.Run("trkClipGain_Scroll", S.Main, EventArgs.Empty)
            Assert.Equal(5.0, S.Clips(0).Gain, 3)
            Assert.Equal(2.0, S.Clips(1).Gain, 3)
        End Using
    End Sub

    <Fact>
    Public Sub InvalidFadeIsRefusedWithAMessage()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectClips(S.Clips(0))
            Dim FadeOut = S.Field(Of TextBox)("txtClipFadeOUT")
            FadeOut.Text = "soon"
            ' The OK answer is registered before Enter. The refusal box must appear (zero
            ' unanswered), and the fade-out stays 0.
            H.OnMessageBox("OK")
            S.Run("txtClipFadeINOUT_KeyDown", FadeOut, New KeyEventArgs(Keys.Enter))
            Assert.Equal(0, H.Unanswered)
            Assert.Equal(0.0, S.Clips(0).FadeOUT_LengthBeats, 6)
        End Using
    End Sub

    <Fact>
    Public Sub ClipEqBarSetsTheBandOfTheSelectedClipAndShowsEachClipsOwn()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectClips(S.Clips(0))
            Dim Bar = S.Field(Of VScrollBar)("VScrollEQBand2")
            Bar.Value = 60
            ' The handler takes the bar as sender, so one handler serves each EQ band bar.
            S.Run("VScrollEQBand_Scroll", Bar, New ScrollEventArgs(ScrollEventType.EndScroll, 60))
            Assert.Equal(6.0, S.Clips(0).FXSettings.Band2Gain, 3)
            ' Only the selected clip's band changes.
            Assert.Equal(0.0, S.Clips(1).FXSettings.Band2Gain, 3)

            S.SelectClips(S.Clips(1))
            ' Clip 1, at 0.0 dB, shows as 120, so the bar's range from 120 down to 60 covers 0 to
            ' 6 dB.
            Assert.Equal(120, Bar.Value)
            S.SelectClips(S.Clips(0))
            Assert.Equal(60, Bar.Value)
            ' The bar's Tag holds its value label, which shows 6 dB as "06.0dB".
            Assert.Equal("06.0dB", DirectCast(Bar.Tag, Label).Text)
        End Using
    End Sub

End Class
