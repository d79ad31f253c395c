' Keeps the main form's channel tab in step with the selected channel and turns the tab's controls
' into changes on that channel. Project events refresh the tab only when they come from the
' AudioChannel whose ID equals SelectedChannelID. Volume, pan, mute, solo, record and
' voice-removal controls write to that channel, most of them after saving an undo state.
' Quick-effect panels and the EQ and noise-gate radio buttons load preset files from the
' quick-effect presets folder. When the tab is refreshed, the same controls are set by comparing
' the channel's current effect with those files. A drop-down lists the channel's inserts, each
' with a painted "X" that removes it.
Imports Project
Imports TrackEditor
Imports AudioEngine
Imports VSTManager
Imports System.IO
Imports BriteRel
Imports GlobalDefinitions

Imports AudioChannel = Project.AudioChannel

Imports GlobalDefinitions.GlobalSettings
Partial Public Class frmMain
    Inherits Form
    Implements TrackEditor.iMainForm
    Implements iMainFormKC


    Private Sub Handler_UpdateAllAux(Sender As Object) Handles ProjectOBJ.UpdateAllAux
    End Sub

    ''' <summary>
    ''' Only the effect-template part of the tab is refreshed here, and only when the sender is the
    ''' selected channel; events from other channels are ignored.
    ''' </summary>
    Private Sub Handler_UpdateAllInserts(Sender As Object) Handles ProjectOBJ.UpdateAllChannelInserts
        Dim wChannelID As Long

        If TypeOf (Sender) Is AudioChannel Then
            wChannelID = CType(Sender, AudioChannel).ID
            If wChannelID = SelectedChannelID Then
                UpdateChannelTab_EffectTemplate(CType(Sender, AudioChannel))
            End If


        End If
    End Sub


    ''' <summary>
    ''' Uses the same filter as the inserts handler but rebuilds the whole tab through
    ''' UpdateChannelTab rather than just the template display.
    ''' </summary>
    Private Sub Handler_UpdateProperties(ByVal Sender As Object) Handles ProjectOBJ.UpdateChannelProperties

        If TypeOf (Sender) Is AudioChannel Then
            Dim wChannelID As Long = CType(Sender, AudioChannel).ID

            If wChannelID = SelectedChannelID Then UpdateChannelTab(wChannelID)
        End If
    End Sub

    Private Sub Handler_UpdateAutomatedProperties(Sender As Object) Handles ProjectOBJ.UpdateAutomatedProperties
    End Sub

    Private Sub Handler_UpdateALL(ByVal Sender As Object) Handles ProjectOBJ.UpdateAllControls
    End Sub

    Private Sub Handler_UpdateTitleBar(Sender As Object) Handles ProjectOBJ.UpdateChannelTitleBar
        If TypeOf (Sender) Is AudioChannel Then
            Dim wChannelID As Long = CType(Sender, AudioChannel).ID

            If wChannelID = SelectedChannelID Then UpdateChannelTab(wChannelID)
        End If
    End Sub

    ''' <summary>
    ''' Saves the selected channel's effect chain as a template file, then points the channel at it
    ''' and refreshes the template tree and tab.
    ''' </summary>
    Private Sub btnSaveEffects_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveEffects.Click
        If ProjectOBJ Is Nothing Then Return

        If SelectedChannelID <> -1 Then
            Dim wObj = ProjectOBJ.Channel(SelectedChannelID)

            If TypeOf (wObj) Is AudioChannel Then
                Dim wpath As String

                ' The dialog is pre-filled with the effect currently selected in the tree;
                ' InputBox returns an empty string on Cancel, which the next test treats as "do
                ' nothing".
                wpath = InputBox("Save path", "Save effects settings", FXTreeviewUtil.GetSelectedEffect(FxTreeView))

                If wpath <> "" Then
                    If FXTreeviewUtil.SaveTemplate(wObj, wpath) Then
                        With CType(wObj, AudioChannel)
                            ' FxTemplate is assigned only after the file was written successfully,
                            ' so a failed save leaves the channel's previous template name in
                            ' place.
                            .FxTemplate = wpath

                            FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView, "")

                            UpdateChannelTab_EffectTemplate(wObj)

                            ' The argument 0 is passed here, while the tree double-click passes
                            ' the selected channel's ID to the same event.
                            RaiseEvent FXTemplateListChanged(0)

                        End With
                    Else
                        MsgBox("Error saving file", MsgBoxStyle.Exclamation, "Save Effects")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub btnLockFX_Click(sender As System.Object, e As System.EventArgs) Handles btnLockFX.Click
        If ProjectOBJ Is Nothing Then Return
        ' While locked, a double-click in the templates tree loads nothing (FxTreeView_DoubleClick).
        FxAllowSelect = Not FxAllowSelect
        lblLocked.Visible = Not FxAllowSelect
    End Sub


    ''' <summary>
    ''' Set the volume of the selected channel to 0
    ''' </summary>
    Private Sub CtrlVolume_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles CtrlVolume.MouseUp
        ' Only a right-button release resets; a left release does nothing here because dragging is
        ' handled by ValueChanging.
        If e.Button = MouseButtons.Right Then
            If ProjectOBJ Is Nothing Then Return
            Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
            If TypeOf (wObj) Is AudioChannel Then
                Dim wChn As AudioChannel = CType(wObj, AudioChannel)
                ' The undo state is recorded before the assignment so that undo restores the
                ' volume as it was before the reset.
                wChn.SaveUndoState("Volume change", BriteRel.UndoStateTypeENUM.SignalSettings, 1, 0, False)

                wChn.Volume = 0.0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every step of a drag, so an undo state is saved before each new value is written.
    ''' </summary>
    Private Sub CtrlVolume_ValueChanging(ByVal Sender As System.Object, ByVal NewValue As Double) Handles CtrlVolume.ValueChanging
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)
            wChn.SaveUndoState("Volume change", BriteRel.UndoStateTypeENUM.SignalSettings, 1, 0, False)

            ' AllowVolumeChange is False only while the channel's Volume is being assigned and is
            ' set back to True straight after.
            AllowVolumeChange = False
            wChn.Volume = NewValue
            AllowVolumeChange = True
        End If
    End Sub

    Private Sub TrkBarPan_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles TrkBarPan.MouseUp
        If e.Button = MouseButtons.Right Then
            If ProjectOBJ Is Nothing Then Return
            Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
            If TypeOf (wObj) Is AudioChannel Then
                Dim wChn As AudioChannel = CType(wObj, AudioChannel)
                wChn.SaveUndoState("Pan change", BriteRel.UndoStateTypeENUM.SignalSettings, 2, 0, False)

                ' Pan 0.0 is the value the scroll handler produces for a track-bar position of
                ' 100.
                wChn.Pan = 0.0
            End If
        End If
    End Sub


    Private Sub TrkBarPan_Scroll(sender As Object, e As System.EventArgs) Handles TrkBarPan.Scroll
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)
            wChn.SaveUndoState("Pan change", BriteRel.UndoStateTypeENUM.SignalSettings, 2, 0, False)

            AllowPanChange = False
            ' Maps the bar position onto pan around the centre value 100: position 150 gives
            ' (150-100)/100 = 0.5, position 100 gives 0 and position 0 gives -1.
            wChn.Pan = (TrkBarPan.Value - 100) / 100
            AllowPanChange = True
        End If

    End Sub


    Private Sub btnMute_Click(sender As System.Object, e As System.EventArgs) Handles btnMute.Click
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)

            ' Mute and solo toggle the channel's current state and save no undo state, unlike
            ' volume and pan.
            wChn.Mute = Not wChn.Mute
        End If
    End Sub

    Private Sub btnSolo_Click(sender As System.Object, e As System.EventArgs) Handles btnSolo.Click
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)

            wChn.Solo = Not wChn.Solo
        End If
    End Sub

    Private Sub lblChannelName_Click(sender As System.Object, e As System.EventArgs) Handles lblChannelName.Click
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)
            ' Clicking the name label acts the same as a double-click on the channel's title bar.
            wChn.TitleBarDoubleClick()
        End If
    End Sub

    ''' <summary>
    ''' This event carries the channel ID directly, so no type test on the sender is needed before
    ''' comparing it with the selection.
    ''' </summary>
    Private Sub Project_UpdateChannelPropertiesTab(sender As Object, ChannelID As Long) Handles ProjectOBJ.UpdateChannelPropertiesTab
        If ProjectOBJ Is Nothing Then Return

        If SelectedChannelID = ChannelID Then
            UpdateChannelTab(SelectedChannelID)
        End If
    End Sub


    Private Sub TrkBarVoiceRemoval_Scroll() Handles TrkBarVoiceRemoval.Scroll
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)

            ' Voice removal applies only to music channels; on other channels moving the bar
            ' changes nothing and raises no event.
            If wChn.IsMusicChannel Then
                wChn.SaveUndoState("change voice removal", BriteRel.UndoStateTypeENUM.SignalSettings, 4, 0, False)
                ' VB's "/" is floating-point division, so a bar value of 50 becomes 0.5.
                wChn.VoiceRemoval = TrkBarVoiceRemoval.Value / 100

                RaiseEvent BottomPanel_ValuesChanged(wChn.ID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the voice-removal bar from outside the tab, and only when the given channel is the one
    ''' displayed.
    ''' </summary>
    Private Sub UpdateBottomPanel_VoiceRemovalTrackBar(ChannelID As Long, NewValue As Integer) Implements iMainFormKC.UpdateBottomPanel_VoiceRemovalTrackBar
        If ChannelID = SelectedChannelID Then
            Try
                ' TrackBar.Value throws when the new value lies outside the bar's
                ' Minimum..Maximum; the exception is swallowed, so the bar keeps its old position.
                TrkBarVoiceRemoval.Value = NewValue
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' The ChannelID argument is not used: the template tree is always rebuilt and the tab is
    ''' refreshed for whatever channel is selected.
    ''' </summary>
    Private Sub UpdateBottomPanel_FXTemplateList(ChannelID As Long) Implements iMainFormKC.UpdateBottomPanel_FXTemplateList
        FXTreeviewUtil.UpdateEffectsTreeView(Me.FxTreeView, "")
        UpdateChannelTab(SelectedChannelID)
    End Sub

    ''' <summary>
    ''' Loads the preset stored in the double-clicked node's Tag onto the selected channel. Nodes
    ''' without a Tag are ignored, and so is every double-click while btnLockFX has cleared
    ''' FxAllowSelect.
    ''' </summary>
    Private Sub FxTreeView_DoubleClick(sender As System.Object, e As System.EventArgs) Handles FxTreeView.DoubleClick
        If ProjectOBJ Is Nothing Then Return
        If Not FxAllowSelect Then Return

        If FxTreeView.SelectedNode IsNot Nothing AndAlso FxTreeView.SelectedNode.Tag IsNot Nothing Then
            Dim wChannel = ProjectOBJ.Channel(SelectedChannelID)

            If TypeOf (wChannel) Is AudioChannel Then
                If FXTreeviewUtil.LoadFXPreset(ProjectOBJ, CType(wChannel, AudioChannel), FxTreeView.SelectedNode.Tag) Then
                    UpdateChannelTab(SelectedChannelID)
                    RaiseEvent FXTemplateListChanged(SelectedChannelID)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' One handler serves all eight quick-effect panels. Sender.Tag names the effect, and Index
    ''' picks the button: 0 to 2 load presets 1 to 3, 3 loads preset 4 with bypass, and 4 removes
    ''' the effect.
    ''' </summary>
    Private Sub GfEffectPanel1_ButtonClicked(Sender As GFEffectPanel, Index As Integer) Handles GfEffectPanel1.ButtonClicked, GfEffectPanel2.ButtonClicked, GfEffectPanel3.ButtonClicked, GfEffectPanel4.ButtonClicked, GfEffectPanel5.ButtonClicked, GfEffectPanel6.ButtonClicked, GfEffectPanel7.ButtonClicked, GfEffectPanel8.ButtonClicked
        If ProjectOBJ Is Nothing Then Return
        Dim wChannel = ProjectOBJ.Channel(SelectedChannelID)

        If TypeOf (wChannel) Is AudioChannel Then
            Dim wDir As String
            Dim u As UndoClass
            Dim wUndoVST As UndoState.FxListPlusVSTData
            Dim wBypass As Boolean

            'UNDO
            u = New UndoClass("Change effect settings", SelectedChannelID, BriteRel.UndoStateTypeENUM.FxList, UndoClass.InternalType.None)
            ' The channel's effect list is snapshotted into the undo folder before it changes, so
            ' undo can bring back the chain as it was before the click.
            wUndoVST = New UndoState.FxListPlusVSTData
            With wUndoVST
                .ChannelID = SelectedChannelID
                .UndoFolder = ProjectOBJ.Paths.UndoPath
                .UndoType = BriteRel.UndoStateTypeENUM.FxList
                .SaveState(ProjectOBJ, SelectedChannelID)
            End With
            u.States.Add(wUndoVST)
            ProjectOBJ.Undo.AddUndo(u)


            If Index = 4 Then
                ' Removal looks the effect up by its "gf:" name, for example "gf:Compressor" for a
                ' panel tagged "Compressor", and clears the panel's selection to match.
                CType(wChannel, AudioChannel).Util_RemoveVSTofType("gf:" + Sender.Tag)
                Sender.SelectedButtonIndex = -1
            Else
                If Index = 3 Then wBypass = True
                wDir = Util.GetAbsolutePath(EAM_QuickEffectPresetsPATH, False)
                ' For a panel tagged "Compressor" with Index 1, the file is "<presets>\g.f.
                ' Compressor\2.preset"; with Index 3 it is "4.preset", loaded with bypass set.
                wDir += "\g.f. " + Sender.Tag + "\" + CStr(Index + 1) + ".preset"

                If Not EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, SelectedChannelID, "gf\" + Sender.Tag, wDir, wBypass, Me, VSTFx.VST_FX_Type.Misc_FX) Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")
                End If
            End If
        End If

        Try
            ' Moves focus onto the panel container after the click; any exception from Focus is
            ' ignored.
            PanelEamEffects.Focus()
        Catch ex As Exception

        End Try
    End Sub



    ''' <summary>
    ''' Sets the EQ radio button to match the channel's Graphic EQ. The effect is found in FXList by
    ''' its "gf:Graphic EQ" path, compared without regard to case, and it must also be of type EQ.
    ''' </summary>
    Private Sub EAM_EQ_Setting(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Return

        Dim wFx As VSTFx = Nothing
        Dim wDir = Util.GetAbsolutePath(EAM_QuickEffectPresetsPATH, False)
        Dim wVSTpath As String = "gf:Graphic EQ"

        For Each wFx9 In wChn.AudioEngineChannel.FXList
            If StrComp(wFx9.Info.dllPath, wVSTpath, CompareMethod.Text) = 0 AndAlso wFx9.EffectType = VSTFx.VST_FX_Type.EQ Then
                wFx = wFx9
                Exit For
            End If
        Next

        If wFx IsNot Nothing Then
            Dim wFoundPreset As Boolean = False

            For Each rb As RadioButton In PanelEQButtons.Controls
                Dim wpath As String = wDir
                wpath += "\g.f. Graphic EQ\" + CStr(rb.Tag)
                ' Buttons with an empty Tag, or with a Tag containing ":" such as ":custom:", have
                ' no preset file of their own and are skipped.
                If rb.Tag <> "" AndAlso Not CStr(rb.Tag).Contains(":") Then
                    ' The first button whose preset file matches the effect's current program
                    ' within a tolerance of 0.1 is checked, and the search stops there.
                    If wFx.ComparePrograms(wpath, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                        rb.Checked = True
                        wFoundPreset = True
                        Exit For

                    End If
                End If
            Next

            If Not wFoundPreset Then
                ' EQButton7 is checked when an EQ exists but matches none of the preset files;
                ' EQButton1 is checked when the channel has no EQ at all.
                EQButton7.Checked = True
            End If
        Else
            EQButton1.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' Does the same matching as EAM_EQ_Setting for the noise gate, using GroupBox1's radio
    ''' buttons. It finds the effect by name only, with no type test.
    ''' </summary>
    Private Sub EAM_NoiseGate_Setting(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Return

        Dim wDir = Util.GetAbsolutePath(EAM_QuickEffectPresetsPATH, False)
        Dim wVSTpath As String = "gf:Noise Gate"

        Dim wFx = wChn.util_GetVSTByName(wVSTpath)

        If wFx IsNot Nothing Then
            Dim wFoundPreset As Boolean = False

            For Each c As Control In GroupBox1.Controls
                ' GroupBox1 can hold controls that are not radio buttons, so each control is
                ' type-checked before its Tag is read.
                If TypeOf (c) Is RadioButton Then
                    Dim rb As RadioButton = CType(c, RadioButton)
                    Dim wpath As String = wDir
                    wpath += "\g.f. Noise Gate\" + CStr(rb.Tag)
                    If rb.Tag <> "" AndAlso Not CStr(rb.Tag).Contains(":") Then
                        If wFx.ComparePrograms(wpath, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                            rb.Checked = True
                            wFoundPreset = True
                            Exit For
                        End If
                    End If
                End If
            Next

            If Not wFoundPreset Then
                ' NoiseGateButton5 means "gate present but not a known preset", and
                ' NoiseGateButton1 means "no gate".
                NoiseGateButton5.Checked = True
            End If
        Else
            NoiseGateButton1.Checked = True
        End If
    End Sub


    ''' <summary>
    ''' Reverses the panel click mapping for each quick-effect panel. A match with preset i (1 to 3)
    ''' selects button i-1, a gate that matches none selects button 3, and a missing effect selects
    ''' -1.
    ''' </summary>
    Private Sub EAM_UpdateQuickEffects_Panel(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Return

        Dim wDir As String = Util.GetAbsolutePath(EAM_QuickEffectPresetsPATH, False)

        For Each p As GFEffectPanel In PanelEamEffects.Controls
            Dim wVSTname As String = "gf:" + CStr(p.Tag)
            Dim wFx As VSTFx = wChn.util_GetVSTByName(wVSTname)

            If wFx IsNot Nothing Then
                Dim wFoundPreset As Boolean = False
                ' Only presets 1 to 3 are compared; "4.preset", which button 3 loads with bypass,
                ' is never matched, so button 3 stands for any non-matching program.
                For i As Integer = 1 To 3
                    Dim wpath As String = wDir
                    wpath += "\g.f. " + CStr(p.Tag) + "\" + CStr(i) + ".preset"
                    If wFx.ComparePrograms(wpath, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                        p.SelectedButtonIndex = i - 1
                        wFoundPreset = True
                        Exit For
                    End If
                Next

                If Not wFoundPreset Then
                    p.SelectedButtonIndex = 3
                End If
            Else
                p.SelectedButtonIndex = -1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a drop-down with one entry per insert on the selected channel and shows it just below
    ''' the link label. A channel with no inserts gets no menu.
    ''' </summary>
    Private Sub fxViewActive_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)
            If wChn.AudioEngineChannel.FXList.Count = 0 Then Exit Sub

            fxContextMenu.Items.Clear()
            For Each wfx In wChn.AudioEngineChannel.FXList
                Dim wmenuItem As ToolStripMenuItem
                wmenuItem = fxContextMenu.Items.Add(wfx.DisplayName)
                ' Each item's MouseMove, Click and Paint handlers share the FxMenuItemInfo stored
                ' in its Tag, which holds the insert's ObjectID, the hover flag and the painted
                ' "X" rectangle.
                AddHandler wmenuItem.MouseMove, AddressOf FxViewMenuToolStripMenuItem_MouseMove
                AddHandler wmenuItem.Click, AddressOf FxViewMenuToolStripMenuItem_Click
                AddHandler wmenuItem.Paint, AddressOf FxViewMenuToolStripMenuItem_Paint

                Dim wTagInfo As New FxMenuItemInfo(wmenuItem.GetHashCode)
                wTagInfo.fxID = wfx.ObjectID
                wmenuItem.Tag = wTagInfo
            Next

            ' The offset of Height + 2 places the menu's top edge two pixels below the link label.
            fxContextMenu.Show(fxViewActive, New Point(4, fxViewActive.Height + 2))
        End If


    End Sub


    Private Sub FxViewMenuToolStripMenuItem_Click(sender As Object, e As System.EventArgs)
        Dim wmenu As ToolStripMenuItem
        Dim wTagInfo As FxMenuItemInfo

        wmenu = sender
        wTagInfo = wmenu.Tag

        ' ProjectOBJ.Channel is assigned straight to an AudioChannel variable here, with no TypeOf
        ' test as in the other handlers.
        Dim wChannel As AudioChannel = ProjectOBJ.Channel(SelectedChannelID)
        If wChannel Is Nothing Then Exit Sub

        ' The hover flag set by MouseMove decides the action: a click on the "X" removes the
        ' insert, and a click anywhere else on the item opens the insert's editor.
        If wTagInfo.MouseOver Then
            wChannel.RemoveInsert(wTagInfo.fxID)
        Else
            wChannel.ShowInsertGUI(wTagInfo.fxID)
        End If
    End Sub

    Private Sub FxViewMenuToolStripMenuItem_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim wmenu As ToolStripMenuItem
        Dim wTagInfo As FxMenuItemInfo

        wmenu = sender
        wTagInfo = wmenu.Tag
        ' The rectangle is empty until the item has been painted once, so before the first paint
        ' hovering never changes the flag.
        If Not wTagInfo.Rect.IsEmpty Then
            If wTagInfo.Rect.Contains(e.X, e.Y) Then
                If Not wTagInfo.MouseOver Then
                    ' When the mouse enters one item's "X", the flag is cleared on every item
                    ' first, so at most one item shows as hovered; Invalidate repaints the
                    ' underline change.
                    For Each m As ToolStripMenuItem In fxContextMenu.Items
                        Dim wtag = CType(m.Tag, FxMenuItemInfo)
                        wtag.MouseOver = False
                    Next
                    wTagInfo.MouseOver = True
                    fxContextMenu.Invalidate()
                End If
            Else
                If wTagInfo.MouseOver Then
                    wTagInfo.MouseOver = False
                    fxContextMenu.Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub FxViewMenuToolStripMenuItem_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        Dim wmenu As ToolStripMenuItem
        Dim wFont As Font = CType(fxContextMenu, ToolStripDropDown).Font
        Dim wTagInfo As FxMenuItemInfo
        Dim wSFsize As SizeF
        Dim wX As Integer
        Dim wY As Integer

        wmenu = sender
        wTagInfo = wmenu.Tag
        With e.Graphics
            ' The "X" is right-aligned 4 pixels inside the content area and centred vertically,
            ' plus 1. With a content width of 200, a height of 22 and an "X" of 10 by 14, wX = 186
            ' and wY = 11 - 7 + 1 = 5.
            wSFsize = .MeasureString("X", wFont)
            wX = CInt(wmenu.ContentRectangle.Width - wSFsize.Width - 4)
            wY = CInt((wmenu.ContentRectangle.Height / 2) - (wSFsize.Height / 2) + 1)

            If wTagInfo.MouseOver Then
                ' The underlined font is created only for the hovered item and disposed straight
                ' after drawing.
                Using wUnderlineFont As New Font(wFont, FontStyle.Underline)
                    .DrawString("X", wUnderlineFont, Brushes.Blue, wX, wY)
                End Using
            Else
                .DrawString("X", wFont, Brushes.Blue, wX, wY)
            End If
            ' The hit rectangle is stored only on the first paint and is not recomputed later,
            ' even if the item's size changes.
            If wTagInfo.Rect.IsEmpty Then
                With wTagInfo
                    .Rect.Height = CInt(wSFsize.Height)
                    .Rect.Width = CInt(wSFsize.Width)
                    .Rect.X = wX
                    .Rect.Y = wY
                End With
            End If

        End With


    End Sub


    Private Sub TimerRecReadyActive_Tick(sender As Object, e As System.EventArgs) Handles TimerRecReadyActive.Tick

        ' Each tick swaps the button between transparent and light pink, so it blinks while it is
        ' enabled and has a non-empty Tag; otherwise it is forced back to transparent.
        If btnRecReady.Enabled AndAlso btnRecReady.Tag <> "" Then
            If btnRecReady.Tag <> "" Then
                If btnRecReady.BackColor <> Color.Transparent Then
                    btnRecReady.BackColor = Color.Transparent
                Else
                    btnRecReady.BackColor = Color.LightPink
                End If
            End If
        Else
            If btnRecReady.BackColor <> Color.Transparent Then
                btnRecReady.BackColor = Color.Transparent
            End If
        End If
    End Sub

    Private Sub btnRecReady_Click(sender As System.Object, e As System.EventArgs) Handles btnRecReady.Click
        If ProjectOBJ Is Nothing Then Return

        Dim wObj = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf (wObj) Is AudioChannel Then
            Dim wChn As AudioChannel = CType(wObj, AudioChannel)

            ' Record can be toggled only on non-music channels, which is the opposite of voice
            ' removal, where only music channels react.
            If Not wChn.IsMusicChannel Then
                wChn.Record = Not wChn.Record
            End If
        End If
    End Sub

#Region "EQ buttons"

    ''' <summary>
    ''' Selects an EQ preset by radio-button name, compared without regard to case. A match leaves
    ''' the loop through Exit For before wRb is reset, so wRb keeps the matching button.
    ''' </summary>
    Private Sub SelectEQSetting(ChannelID As Long, RadioButtonName As String) Implements iMainFormKC.SelectEQSetting
        Dim wRb As RadioButton

        For Each wObj As Object In PanelEQButtons.Controls
            If TypeOf (wObj) Is RadioButton Then
                wRb = CType(wObj, RadioButton)

                If StrComp(wRb.Name, RadioButtonName, CompareMethod.Text) = 0 Then
                    Exit For
                End If
            End If

            wRb = Nothing
        Next


        ' For the selected channel the button is clicked, which loads its preset. Other channels
        ' load the preset named by the button's Tag directly.
        If ChannelID = SelectedChannelID Then
            wRb.PerformClick()
        Else
            ' This path reads the preset name from the button's Tag and never changes which button
            ' is checked on the visible tab.
            LoadEQSetting(ProjectOBJ.AudioChannel(ChannelID), CStr(wRb.Tag))

        End If
    End Sub

    ''' <summary>
    ''' Applies an EQ preset to any channel, not only the selected one, after saving an undo
    ''' snapshot of that channel's effect list.
    ''' </summary>
    Private Sub LoadEQSetting(wChn As AudioChannel, Preset As String)
        If TypeOf (wChn) Is AudioChannel Then
            Dim wChannelID As Long = wChn.ID
            Dim u As UndoClass
            Dim wUndoVST As UndoState.FxListPlusVSTData
            Dim wDir As String
            Dim wBypass As Boolean

            u = New UndoClass("Change EQ settings", wChannelID, BriteRel.UndoStateTypeENUM.FxList, UndoClass.InternalType.None)
            wUndoVST = New UndoState.FxListPlusVSTData
            With wUndoVST
                .ChannelID = wChannelID
                .UndoFolder = ProjectOBJ.Paths.UndoPath
                .UndoType = BriteRel.UndoStateTypeENUM.FxList
                .SaveState(ProjectOBJ, wChannelID)
            End With
            u.States.Add(wUndoVST)
            ProjectOBJ.Undo.AddUndo(u)


            ' An empty preset name means "no EQ" and removes the channel's Graphic EQ instead of
            ' loading a file.
            If Preset = "" Then
                wChn.Util_RemoveVSTofType("gf:Graphic EQ")
            Else
                ' The ":custom:" preset is loaded with bypass set; every other name is loaded with
                ' bypass left False.
                If Preset = ":custom:" Then
                    wBypass = True
                End If
                wDir = Util.GetAbsolutePath(EAM_QuickEffectPresetsPATH, False)
                wDir += "\g.f. Graphic EQ\" + Preset

                ' The effect is loaded under the name "gf\Graphic EQ" with type EQ, which is what
                ' EAM_EQ_Setting later looks for as "gf:Graphic EQ" when it matches the buttons.
                If Not EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, wChannelID, "gf\Graphic EQ", wDir, wBypass, Me, VSTFx.VST_FX_Type.EQ) Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")
                End If
            End If
        End If
    End Sub

#End Region

End Class
