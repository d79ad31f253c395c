Imports AudioEngine

''' <summary>
''' The channel tab's effects: the quick-effect panels, the EQ and noise-gate buttons with the
''' presets the build installs, the effects templates tree (save, load, lock) and the
''' active-effects menu, run through the main window's handlers.
''' </summary>
<Collection("AudioEngine")>
Public Class Panel_EffectsTabTests

    <Fact>
    Public Sub QuickEffectButtonsLoadTheirPresets()
        Using H As New MainWindowHarness
            ' Missing, a preset would be reported in a message box.
            Assert.True(IO.File.Exists(PanelSong.QuickPreset("Compressor", "2.preset")))
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            Dim Compressor = S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel1")
            Dim Reverb = S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel2")

            ' Button 1 loads "2.preset". Button 2 loads "3.preset" in the template test, so the
            ' preset number is one above the button index.
            S.Run("GfEffectPanel1_ButtonClicked", Compressor, 1)
            ' Inserts are looked up by their "gf:"-prefixed name.
            Dim Fx As VSTFx = S.Music.util_GetVSTByName("gf:Compressor")
            Assert.Equal(VSTFx.ComparePrograms_Result.Equal, Fx.ComparePrograms(PanelSong.QuickPreset("Compressor", "2.preset")))
            Assert.Equal("Change effect settings", S.P.Undo.UndoCaption)
            ' "On" adds the effect with its own settings, which the panel shows as no preset.
            S.Run("GfEffectPanel1_ButtonClicked", Reverb, 3)
            ' UpdateChannelTab rebuilds the tab from the channel, so the next asserts check the
            ' state read back from the channel, not just what was clicked.
            S.Run("UpdateChannelTab", S.Music.ID)
            Assert.Equal(1, Compressor.SelectedButtonIndex)
            Assert.Equal(3, Reverb.SelectedButtonIndex)

            ' Button 4 removes the compressor, and the panel is left with no button selected (-1).
            S.Run("GfEffectPanel1_ButtonClicked", Compressor, 4)
            Assert.Null(S.Music.util_GetVSTByName("gf:Compressor"))
            Assert.Equal(-1, Compressor.SelectedButtonIndex)
        End Using
    End Sub

    <Fact>
    Public Sub EqAndNoiseGateButtonsLoadTheirPresetsAndNoneRemovesThem()
        Using H As New MainWindowHarness
            Assert.True(IO.File.Exists(PanelSong.QuickPreset("Graphic EQ", "treble.preset")))
            Assert.True(IO.File.Exists(PanelSong.QuickPreset("Noise Gate", "high.preset")))
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Recording)
            S.Field(Of RadioButton)("EQButton3").PerformClick()
            S.Field(Of RadioButton)("NoiseGateButton4").PerformClick()
            ' The radio buttons' handlers are given 200 to finish before the inserts are read.
            MainWindowHarness.Pump(200)
            Dim Eq As VSTFx = S.Recording.util_GetVSTByName("gf:Graphic EQ")
            ' The loaded EQ insert is typed as EQ, not just named as one.
            Assert.Equal(VSTFx.VST_FX_Type.EQ, Eq.EffectType)
            Assert.Equal(VSTFx.ComparePrograms_Result.Equal, Eq.ComparePrograms(PanelSong.QuickPreset("Graphic EQ", "treble.preset")))
            Dim Gate As VSTFx = S.Recording.util_GetVSTByName("gf:Noise Gate")
            Assert.Equal(VSTFx.ComparePrograms_Result.Equal, Gate.ComparePrograms(PanelSong.QuickPreset("Noise Gate", "high.preset")))

            ' Showing another channel and this one again checks the buttons of its presets.
            S.SelectChannel(S.Music)
            Assert.True(S.Field(Of RadioButton)("EQButton1").Checked)
            S.SelectChannel(S.Recording)
            Assert.True(S.Field(Of RadioButton)("EQButton3").Checked)
            Assert.True(S.Field(Of RadioButton)("NoiseGateButton4").Checked)

            S.Field(Of RadioButton)("EQButton1").PerformClick()
            S.Field(Of RadioButton)("NoiseGateButton1").PerformClick()
            MainWindowHarness.Pump(200)
            ' Both removals leave the recording channel with no inserts at all.
            Assert.Empty(PanelSong.Inserts(S.Recording))
        End Using
    End Sub

    ''' <summary>Runs Test with the effects templates kept in the test's own folder.</summary>
    Private Shared Sub WithOwnTemplates(ByVal Test As Action(Of MainWindowHarness, PanelSong))
        ' The shared global path is saved first and restored in Finally, so other tests in the
        ' process see it unchanged even if Test throws.
        Dim Saved As String = GlobalDefinitions.GlobalSettings.EffectsTemplatePath
        Using H As New MainWindowHarness
            Try
                ' The path is built from the {LocalApplicationData} token and the harness folder's
                ' name. The tests then look for the template files under that folder's Effects
                ' subfolder.
                GlobalDefinitions.GlobalSettings.EffectsTemplatePath = "{LocalApplicationData}\" & IO.Path.GetFileName(H.Folder) & "\Effects"
                ' The PanelSong is created only after the path is changed, so the window builds
                ' its template tree from the test's folder.
                Test(H, New PanelSong(H))
            Finally
                GlobalDefinitions.GlobalSettings.EffectsTemplatePath = Saved
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EffectsTemplateIsSavedAndLoadedUnlessLocked()
        WithOwnTemplates(Sub(H, S)
                             S.SelectChannel(S.Music)
                             ' Button 2 on the compressor panel. That preset ("3.preset") is what
                             ' the later load is compared against.
                             S.Run("GfEffectPanel1_ButtonClicked", S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel1"), 2)
                             ' The backslashes in the name become nested folders, giving
                             ' Songs\Voices\Lead.xml.
                             H.OnInputBox("Save effects settings", "Songs\Voices\Lead")
                             S.Run("btnSaveEffects_Click", S.Main, EventArgs.Empty)
                             Assert.True(IO.File.Exists(IO.Path.Combine(H.Folder, "Effects", "Songs", "Voices", "Lead.xml")))
                             ' The channel remembers the template it was saved as.
                             Assert.Equal("Songs\Voices\Lead", S.Music.FxTemplate)
                             ' The template shows in its folders, marked as the channel's.
                             Dim Tree = S.Field(Of TreeView)("FxTreeView")
                             ' Single throws unless exactly one top-level node is "Songs".
                             Dim Node As TreeNode = Tree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Songs").Nodes(0)
                             Assert.Equal("Voices", Node.Text)
                             Node = Node.Nodes(0)
                             Assert.Equal("Lead", Node.Text)
                             Assert.Same(Node, Tree.SelectedNode)

                             ' A double-click on it loads it into the selected channel, except while locked.
                             S.SelectChannel(S.Recording)
                             ' The double-click acts on the tree's selected node, so the node is
                             ' selected directly.
                             Tree.SelectedNode = Node
                             S.Run("btnLockFX_Click", S.Main, EventArgs.Empty)
                             S.Run("FxTreeView_DoubleClick", Tree, EventArgs.Empty)
                             Assert.Empty(PanelSong.Inserts(S.Recording))
                             S.Run("btnLockFX_Click", S.Main, EventArgs.Empty)
                             S.Run("FxTreeView_DoubleClick", Tree, EventArgs.Empty)
                             Dim Fx As VSTFx = S.Recording.util_GetVSTByName("gf:Compressor")
                             Assert.Equal(VSTFx.ComparePrograms_Result.Equal, Fx.ComparePrograms(PanelSong.QuickPreset("Compressor", "3.preset")))
                             ' The selection stays on the same node after the load.
                             Assert.Same(Node, Tree.SelectedNode)
                         End Sub)
    End Sub

    <Fact>
    Public Sub TemplateSavedAgainUnderItsNameLoadsItsNewEffects()
        WithOwnTemplates(Sub(H, S)
                             Dim Tree = S.Field(Of TreeView)("FxTreeView")
                             ' Selects the recording channel, picks the top-level "Mix" node and
                             ' double-clicks it. It is reused for both loads.
                             Dim LoadIntoRecording = Sub()
                                                         S.SelectChannel(S.Recording)
                                                         Tree.SelectedNode = Tree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Mix")
                                                         S.Run("FxTreeView_DoubleClick", Tree, EventArgs.Empty)
                                                     End Sub
                             S.SelectChannel(S.Music)
                             ' Button 3 turns the compressor on with its own settings.
                             S.Run("GfEffectPanel1_ButtonClicked", S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel1"), 3)
                             H.OnInputBox("Save effects settings", "Mix")
                             S.Run("btnSaveEffects_Click", S.Main, EventArgs.Empty)
                             LoadIntoRecording()

                             S.SelectChannel(S.Music)
                             ' The same handler is run with the third panel as sender, adding a
                             ' delay to the music channel.
                             S.Run("GfEffectPanel1_ButtonClicked", S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel3"), 3)
                             H.OnInputBox("Save effects settings", "Mix")
                             S.Run("btnSaveEffects_Click", S.Main, EventArgs.Empty)
                             LoadIntoRecording()
                             ' The exact two-entry list shows the second load brought the re-saved
                             ' delay without doubling the compressor from the first load. The
                             ' names are lower-cased before comparing.
                             Assert.Equal({"gf:compressor", "gf:delay"}, PanelSong.Inserts(S.Recording).Select(Function(p) p.ToLower()).ToArray())
                         End Sub)
    End Sub

    <Fact>
    Public Sub ActiveEffectsMenuListsTheInsertsAndItsCrossRemovesOne()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            S.Run("GfEffectPanel1_ButtonClicked", S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel1"), 3)
            S.Run("GfEffectPanel1_ButtonClicked", S.Field(Of BriteRel.GFEffectPanel)("GfEffectPanel3"), 3)
            Dim Menu = S.Field(Of ContextMenuStrip)("fxContextMenu")
            S.Run("fxViewActive_LinkClicked", S.Main, Nothing)
            ' The menu names the inserts without their "gf:" prefix.
            Assert.Equal({"Compressor", "Delay"}, Menu.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray())

            ' The pointer over the item's "X" (placed when the item is painted), then a click.
            Dim Item As ToolStripItem = Menu.Items(0)
            ' Tag is read late-bound. Its Rect stays empty until the item is painted, so it is
            ' polled.
            MainWindowHarness.WaitFor("painted", Function() Not DirectCast(Item.Tag.Rect, Rectangle).IsEmpty)
            Dim Cross As Rectangle = DirectCast(Item.Tag.Rect, Rectangle)
            ' The pointer is placed 2 pixels inside the cross's top-left corner, so the click that
            ' follows lands on the X rather than on the item.
            S.Run("FxViewMenuToolStripMenuItem_MouseMove", Item, New MouseEventArgs(MouseButtons.None, 0, Cross.X + 2, Cross.Y + 2, 0))
            S.Run("FxViewMenuToolStripMenuItem_Click", Item, EventArgs.Empty)
            Menu.Close()
            ' Only the delay remains after the compressor's cross is clicked.
            Assert.Equal({"gf:delay"}, PanelSong.Inserts(S.Music).Select(Function(p) p.ToLower()).ToArray())
        End Using
    End Sub

End Class
