Imports Project.VSTUtil
Imports TrackEditor
Imports CommonForms
Imports AudioEngine
Imports System.Math
Imports BriteRel
Imports Project
Imports VSTManager
Imports GlobalDefinitions
Imports GlobalDefinitions.Util

Partial Public Class frmMain
    Inherits Form

    Implements iMainForm
    Implements iMainFormKC


#Region "Clip FX"

    Private Sub FxCheckedListBox_ItemRClick(ByVal ItemIndex As Integer) 'FxCheckedListBox.ItemRClick

        ContextMenuClipFXRClick.Tag = ItemIndex

        Dim enb As Boolean = False

        ' A negative index means the click was not on an FX item. Then only Add is offered; on an
        ' item, only editor, copy and remove are.
        If ItemIndex >= 0 Then
            enb = True
        End If

        ' The Static flag keeps its value across calls, so the Add menu is built only on the first
        ' right-click and is not filled twice.
        Static Flag_DynamicMenuCreated As Boolean = False

        If Not Flag_DynamicMenuCreated Then
            VSTManager.Manager.CreateVSTMenu2(True, Me.mnuClipFXAdd, AddressOf FXAddMenu_Handler)
            Flag_DynamicMenuCreated = True
        End If

        Me.mnuClipfxShowEditor.Visible = enb
        Me.mnuClipfxCopy.Visible = enb
        ' Paste depends only on the shared clipboard, not on what was clicked.
        Me.mnuClipfxPaste.Enabled = (ProjectClass.Clipboard.ClipFXCopy IsNot Nothing)
        Me.mnuClipfxRemove.Visible = enb

        Me.mnuClipFXAdd.Visible = Not enb

        Me.ContextMenuClipFXRClick.Show(Cursor.Position)

    End Sub

    Private Sub pvClipFX_RemoveMultiple()

        If MsgBox("This will remove all effects from all " & vbCrLf & "selected clips" & vbCrLf & "Continue ?",
                  MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.YesNo,
                  "Remove effects") = MsgBoxResult.No Then Exit Sub

        ' A single undo entry with track 0 covers all channels, holding one state per changed
        ' clip.
        Dim un As New UndoClass("remove clip fx", 0, UndoState.UndoStateTypeENUM.EventFx, UndoClass.InternalType.Original)

        Dim bPlaying As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning

        For Each channel As AudioChannel In ProjectOBJ.AudioChannels

            Dim l As List(Of Long) = channel.AudioEngineEvents.GetSelectedEventsIDs

            ' Locking happens only during playback and only for channels that have selected clips.
            ' The unlock below tests the same conditions, so locks stay paired.
            If bPlaying Then
                If l.Count > 0 Then channel.AudioEngineEvents.LockEventList()
            End If

            For Each clipid As Long In l

                Dim clip As WaveEventClass = channel.AudioEngineEvents.GetEvent(clipid)

                ' Clips without FX get no undo state. If none had any, no undo entry is added.
                If clip.FXSettings.FXCount > 0 Then

                    ' The state is saved before RemoveAllFX, so undo can restore the effects.
                    Dim undostate As New UndoState.ClipFxRemoved
                    undostate.EventID = clipid
                    undostate.SaveState(ProjectOBJ, channel.ID)
                    un.States.Add(undostate)

                    clip.FXSettings.RemoveAllFX(True)
                    clip.FXSettings.ChangeFXPathOrderFLAG = True

                End If

            Next

            If bPlaying Then
                If l.Count > 0 Then channel.AudioEngineEvents.UnLockEventList()
            End If

        Next

        If un.States.Count > 0 Then ProjectOBJ.Undo.AddUndo(un)

    End Sub

    Private Sub btnRemoveClipFX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveClipFX.Click

        ' A zero SelectedClipID together with a multiple selection means a bulk action over every
        ' selected clip in every channel.
        If SelectedClipID = 0 And ClipsMultipleSelected Then
            pvClipFX_RemoveMultiple()
            Exit Sub
        End If

        If Me.FxCheckedListBox.SelectedItems.Count = 0 Then Exit Sub

        Dim trackid As Long
        Dim wave As WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, trackid)
        Dim Track As AudioChannel = ProjectOBJ.Channel(trackid)

        Dim un As New UndoClass("remove clip fx", trackid, UndoState.UndoStateTypeENUM.EventFx, UndoClass.InternalType.Original)

        Dim undoItem As New UndoState.ClipFxRemoved
        undoItem.EventID = SelectedClipID
        ' The undo state is saved before any FX is removed.
        undoItem.SaveState(ProjectOBJ, trackid)
        un.States.Add(undoItem)
        ProjectOBJ.Undo.AddUndo(un)

        Dim bPlaying As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning

        If bPlaying Then
            Track.AudioEngineEvents.LockEventList()
            Track.AudioEngineChannel.LockChannel()
        End If

        For Each it As ListViewItem In Me.FxCheckedListBox.SelectedItems
            ' Each row's Tag carries the FX id used by ClipFXPool.
            Dim tagWithTag As StringWithTag_EX1(Of Long) = it.Tag
            Dim fxid As Long = tagWithTag.Tag

            With wave.FXSettings
                ' The FX object is looked up in the pool before its ID is removed from the clip.
                ' It is freed only after the clip no longer lists it.
                Dim fx As VSTFx = AudioEngine.AudioClipFX_Settings.ClipFXPool.VST(fxid)
                .RemoveVSTbyID(CType(tagWithTag.Tag, Long))
                .ChangeFXPathOrderFLAG = True
                fx.Free()
            End With

        Next

        If bPlaying Then
            Track.AudioEngineEvents.UnLockEventList()
            Track.AudioEngineChannel.UnlockChannel()
        End If

        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, trackid)

    End Sub

    Private Sub mnuClipfxRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxRemove.Click
        btnRemoveClipFX_Click(sender, e)
    End Sub

    Private Sub mnuClipfxShowEditor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxShowEditor.Click

        If Me.FxCheckedListBox.SelectedItems.Count <= 0 Then Exit Sub

        ' Only the first selected FX opens its editor.
        Dim it As ListViewItem = Me.FxCheckedListBox.SelectedItems(0)
        Dim tagWithTag As StringWithTag_EX1(Of Long) = it.Tag
        Dim fxid As Long = tagWithTag.Tag

        Dim trackid As Long
        Dim wave As WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, trackid)

        Dim vstObj As VSTFx = AudioEngine.AudioClipFX_Settings.ClipFXPool.VST(fxid)

        If RuntimeSettings.VSTOwnerForm Is Nothing Then
            Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
        End If

        vstObj.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)

    End Sub

    Private Sub mnuClipfxCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxCopy.Click

        If Me.FxCheckedListBox.SelectedItems.Count = 0 Then Exit Sub

        Dim trackid As Long
        Dim wave As WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, trackid)

        ' Copying works on a clone, so the clip's own settings are untouched. Paste reads
        ' VSTDataSnapshot.Items from this clone.
        Dim FXSettings As AudioClipFX_Settings = CType(wave.FXSettings.Clone, AudioClipFX_Settings)

        Dim it As ListViewItem
        For Each it In Me.FxCheckedListBox.SelectedItems

            Dim tagWithTag As StringWithTag_EX1(Of Long) = it.Tag
            Dim fxid As Long = tagWithTag.Tag
            FXSettings.DoFxSnapshot(fxid)

        Next

        ProjectClass.Clipboard.ClipFXCopy = FXSettings

    End Sub

    Private Sub pvClipFX_PasteMultiple()

        ' Every selected clip gets an undo state, even if none of the plug-ins load.
        Dim un As New UndoClass("paste clip fx", 0, UndoState.UndoStateTypeENUM.EventFx, UndoClass.InternalType.Original)
        Dim bPlaying As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning

        For Each track As AudioChannel In ProjectOBJ.AudioChannels

            Dim l As List(Of Long) = track.AudioEngineEvents.GetSelectedEventsIDs

            If bPlaying Then
                If l.Count > 0 Then track.AudioEngineEvents.LockEventList()
            End If


            For Each clipid As Long In l

                Dim wave As WaveEventClass = track.AudioEngineEvents.GetEvent(clipid)

                Dim undostate As New UndoState.ClipFxAdded
                undostate.EventID = clipid
                undostate.SaveState(ProjectOBJ, track.ID)
                un.States.Add(undostate)

                ' Every pasted clip gets new plug-in instances built from the snapshot, so no
                ' instance is shared between clips.
                For Each vstSnapData As AudioEngine.VSTDataSnapshot_Class.VSTData_Item_Class In ProjectClass.Clipboard.ClipFXCopy.VSTDataSnapshot.Items

                    Dim VstPath As String = vstSnapData.VSTPath
                    Dim vstObj As VSTFx = VSTManager.Manager.GetVSTObj(VstPath, AudioEngine.AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock)

                    ' A plug-in that fails to load is skipped. The rest of the snapshot is still
                    ' pasted.
                    If LoadVstEX(vstObj, VstPath, ProjectOBJ.GetHashCode) Then

                        vstObj.workMode = VSTFx.workMode_Enum.lowlatency
                        vstObj.Bypass = vstSnapData.Bypass
                        vstObj.DisplayName = vstSnapData.DisplayName
                        vstObj.Init(0, AE.ASIO_BufferSize, AE.SampleRate)

                        ' The chunk data is loaded only after Init, so the program goes into an
                        ' initialised instance at the current sample rate and buffer size.
                        vstObj.Program_LoadFromArray(vstSnapData.ChunkData)

                        wave.FXSettings.AddVST(vstObj)
                        wave.FXSettings.ChangeFXPathOrderFLAG = True

                    End If

                Next

            Next

            If bPlaying Then
                If l.Count > 0 Then track.AudioEngineEvents.UnLockEventList()
            End If

        Next

        If un.States.Count > 0 Then
            ProjectOBJ.Undo.AddUndo(un)
            ' -1 refreshes the view for all tracks, since the clips may span several channels.
            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
        End If

    End Sub

    Private Sub mnuClipfxPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxPaste.Click

        If SelectedClipID = 0 And ClipsMultipleSelected Then
            pvClipFX_PasteMultiple()
            Exit Sub
        End If

        Dim trackid As Long
        Dim wave As WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, trackid)

        Dim un As New UndoClass("paste clip fx", trackid, UndoState.UndoStateTypeENUM.EventFx, UndoClass.InternalType.Original)
        Dim undoItem As New UndoState.ClipFxAdded

        undoItem.EventID = SelectedClipID
        undoItem.SaveState(ProjectOBJ, trackid)
        un.States.Add(undoItem)

        ProjectOBJ.Undo.AddUndo(un)
        Dim Track As AudioChannel = ProjectOBJ.AudioChannel(trackid)

        Dim bPlaying As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning
        If bPlaying Then
            Track.AudioEngineEvents.LockEventList()
        End If

        For Each vstSnapData As AudioEngine.VSTDataSnapshot_Class.VSTData_Item_Class In ProjectClass.Clipboard.ClipFXCopy.VSTDataSnapshot.Items

            Dim VstPath As String = vstSnapData.VSTPath
            Dim vstObj As VSTFx = VSTManager.Manager.GetVSTObj(VstPath, AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock)


            If LoadVstEX(vstObj, VstPath, ProjectOBJ.GetHashCode) Then

                vstObj.workMode = VSTFx.workMode_Enum.lowlatency
                vstObj.Bypass = vstSnapData.Bypass
                vstObj.DisplayName = vstSnapData.DisplayName
                vstObj.Init(0, AE.ASIO_BufferSize, AE.SampleRate)

                vstObj.Program_LoadFromArray(vstSnapData.ChunkData)

                wave.FXSettings.AddVST(vstObj)
                wave.FXSettings.ChangeFXPathOrderFLAG = True

            End If

        Next

        If bPlaying Then
            Track.AudioEngineEvents.UnLockEventList()
        End If

        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, trackid)

    End Sub

#End Region 'Clip FX

#Region "Clip panel functions"

    Private Sub lblSelectedClip_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSelectedClip.DoubleClick
        If SelectedClipID = 0 Then Exit Sub

        Dim trackid As Long
        Dim wave As WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, trackid)
        Dim un As New UndoClass("Change Clip name", trackid, UndoState.UndoStateTypeENUM.ClipInfo, UndoClass.InternalType.Original)

        ' The snapshot is taken before the InputBox, so it holds the old title. Cancel or an empty
        ' name exits with no undo entry and no change.
        Dim undoItem As New UndoState.SingleAudioEventCopy
        undoItem.EventID = SelectedClipID
        undoItem.SaveState(ProjectOBJ, trackid)

        Dim name As String = InputBox("Please type new clip name:", "Change name", wave.Title)
        ' A name made only of spaces counts as empty.
        name = Trim(name)
        If name = "" Then Exit Sub

        wave.Title = name

        'UNDO
        un.States.Add(undoItem)
        ProjectOBJ.Undo.AddUndo(un)

        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, trackid)

    End Sub

#Region "Gain"

    Private Sub UpdateClipGain()

        ' Skip_UpdateClipGain is raised only while pvClipPanel_ChangeClipsGain refreshes the
        ' editor, so ClipPanelGainList and trkClipGain.Tag keep the values the drag started from.
        If Me.Skip_UpdateClipGain Then Exit Sub
        If SelectedClipID = 0 And Not ClipsMultipleSelected() Then Exit Sub

        Dim trackid As Long
        Dim l As List(Of Long) = Nothing
        Dim wave As WaveEventClass

        Me.TrackEditor.ProjectHasSelectedAudioClips(l)
        If SelectedClipID <> 0 Then
            l.Add(SelectedClipID)
            wave = ProjectOBJ.Util.FindEvent(l(0), trackid)
        End If

        Me.ClipPanelGainList.Clear()

        Dim SetInfoControl As Boolean = False

        Dim EventGain As Double
        If Not (wave Is Nothing) Then
            EventGain = wave.Gain

            Dim Templ As New List(Of Long)
            Templ.Add(wave.ID)

            pvFill_StartGainList_UsingIDs(Templ, Me.ClipPanelGainList)
        Else

            Me.TrackEditor.ProjectHasSelectedAudioClips(l)
            pvFill_StartGainList_UsingIDs(l, Me.ClipPanelGainList)

            Dim InitialGain As Double
            Dim AllTheSame As Boolean = True
            InitialGain = Me.ClipPanelGainList(0).InitialGain
            For Each item As SelectedClipsGain In Me.ClipPanelGainList
                If item.InitialGain <> InitialGain Then
                    AllTheSame = False
                    Exit For
                End If
            Next
            ' Mixed gains show the slider at 0 with a blank text box. The slider then acts as a
            ' pure offset: clips at -3 and +2 dB moved to +1.5 become -1.5 and +3.5.
            If AllTheSame Then
                EventGain = InitialGain
            Else
                EventGain = 0
                SetInfoControl = True
            End If

        End If

        ' pvClipPanel_ChangeClipsGain locks a channel each time ChannelID changes from the
        ' previous entry, so it relies on the entries of one channel sitting next to each other
        ' after this sort.
        Me.ClipPanelGainList.Sort()

        Try
            ' The trackbar works in tenths of a dB, so -6.5 dB is Value -65. If Value rejects the
            ' number, the Tag line is skipped too and both keep their previous values.
            Me.trkClipGain.Value = EventGain * 10
            Me.trkClipGain.Tag = CInt(EventGain * 10)
        Catch ex As Exception

        End Try

        Me.lblClipGainGlobal.Visible = SetInfoControl
        Me.btnClipGainClear.Visible = SetInfoControl

        If SetInfoControl Then
            Me.txtClipGain.Text = ""
        Else
            Me.txtClipGain.Text = Util2.GetdBCaption(EventGain)
        End If

    End Sub

    Private Sub trkClipGain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkClipGain.MouseUp

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Right-click returns the slider to 0. For a single clip that means 0 dB; in the mixed
            ' case (Tag 0) it restores the starting gains.
            Me.trkClipGain.Value = 0
            trkClipGain_Scroll(Nothing, Nothing)
            Exit Sub
        End If

    End Sub

    Private Sub trkClipGain_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkClipGain.Scroll

        If SelectedClipID = 0 And Not ClipsMultipleSelected() Then Exit Sub

        Me.txtClipGain.Text = Util2.GetdBCaption(trkClipGain.Value / 10.0R)

        ' The offset is measured from the slider's starting position in Tag and is added to each
        ' clip's InitialGain, so it never accumulates. Example: Tag -10, Value 25 gives +3.5 dB on
        ' every selected clip.
        Dim NewGain As Double = ((trkClipGain.Value) - CInt(trkClipGain.Tag)) / 10
        pvClipPanel_ChangeClipsGain(NewGain)

    End Sub

    Private Sub pvClipPanel_ChangeClipsGain(ByVal NewGain As Double)

        Dim SelChannel As AudioChannel = Nothing
        Dim TrackID As Long
        Dim un As UndoClass

        ' Scroll fires repeatedly during a drag. An undo entry is created only when ShouldAddUndo
        ' allows it or ClipPanelGain_DoUndo is set, and the flag is consumed here.
        If ProjectOBJ.Undo.ShouldAddUndo(0, BriteRel.UndoStateTypeENUM.eventsgain) Or ClipPanelGain_DoUndo Then
            un = New UndoClass("Change clip gain", 0, UndoState.UndoStateTypeENUM.ClipInfo, UndoClass.InternalType.ClipGain)
            ClipPanelGain_DoUndo = False
        End If

        For Each item As SelectedClipsGain In Me.ClipPanelGainList

            'needs a new selected channel ?
            If item.ChannelID <> TrackID Then
                If (SelChannel IsNot Nothing) Then
                    SelChannel.AudioEngineEvents.UnLockEventList()
                    Me.Skip_UpdateClipGain = True
                    Me.TrackEditor.UpdateChannelEvents(TrackID)
                    Me.Skip_UpdateClipGain = False
                End If

                If Not (un Is Nothing) Then
                    Dim undostate As New UndoState.EventsCopy
                    undostate.SaveState(ProjectOBJ, item.ChannelID)
                    un.States.Add(undostate)
                End If

                TrackID = item.ChannelID
                SelChannel = ProjectOBJ.AudioChannel(TrackID)
                SelChannel.AudioEngineEvents.LockEventList()
            End If

            Dim FirstGain As Double = item.InitialGain
            ProjectOBJ.Edit.Events.SetEventGain(item.ClipID, FirstGain + NewGain, TrackID)

        Next

        If SelChannel IsNot Nothing Then
            SelChannel.AudioEngineEvents.UnLockEventList()
            Me.Skip_UpdateClipGain = True
            Me.TrackEditor.UpdateChannelEvents(TrackID)
            Me.Skip_UpdateClipGain = False
        End If

        If Not (un Is Nothing) Then
            If un.States.Count > 0 Then ProjectOBJ.Undo.AddUndo(un)
        End If

    End Sub

    Private Sub txtClipGain_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClipGain.KeyPress

        If Not e.KeyChar = ChrW(13) Then Exit Sub

        ' "db" is removed in any case. A comma becomes a dot because Val reads only "." as the
        ' decimal point, and text it cannot parse gives 0.
        Dim s As String = Trim(Replace(Me.txtClipGain.Text, "db", "", , , CompareMethod.Text))
        s = Replace(s, ",", ".")
        Dim newdB As Double
        Try
            newdB = Val(s)
        Catch ex As Exception

        End Try

        ' The typed value is an absolute dB level. Subtracting the slider's start turns it into
        ' the same offset Scroll uses. Example: start -2.0 dB (Tag -20), typed 3 gives an offset
        ' of 5.
        pvClipPanel_ChangeClipsGain(newdB - CInt(Me.trkClipGain.Tag) / 10)
        e.Handled = True
    End Sub

    Private Sub btnClipGainClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipGainClear.Click
        Me.TrackEditor.pvSetSelectedEventsGain(0)
        UpdateClipGain()
    End Sub

#End Region 'Gain

#Region "Mute"

    Private Sub chkClipMute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkClipMute.CheckedChanged

        ' "skip" is set by UpdateClipMuteCheckbox while it sets CheckState, so that change is not
        ' applied back to the clips.
        If Me.chkClipMute.Tag = "skip" Then Exit Sub
        Beep()

        If SelectedClipID = 0 And Not ClipsMultipleSelected Then Exit Sub

        ' True lets Mute_SelectedClips record its own undo entry.
        Dim l As List(Of Long) = ProjectOBJ.Edit.Events.Mute_SelectedClips(chkClipMute.Checked, True) 'DOUNDO

        For Each clipid As Long In l
            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, clipid)
        Next

    End Sub

    Private Sub UpdateClipMuteCheckbox()

        If SelectedClipID = 0 And Not ClipsMultipleSelected Then Exit Sub

        Dim l As List(Of Long) = Nothing

        If SelectedClipID <> 0 Then

            l = New List(Of Long)()
            l.Add(SelectedClipID)

        Else

            Me.TrackEditor.ProjectHasSelectedAudioClips(l)

        End If

        Me.chkClipMute.Tag = "skip"
        Me.chkClipMute.CheckState = Me.TrackEditor.GetClipsMuteStatus(l)

        Me.chkClipMute.Tag = Nothing

    End Sub

#End Region 'Mute

#Region "Fade"

    Private Sub UpdateClipFadeValues()

        If SelectedClipID = 0 And Not ClipsMultipleSelected Then Exit Sub

        Dim l As List(Of Long) = Nothing
        If SelectedClipID <> 0 Then

            l = New List(Of Long)()
            l.Add(SelectedClipID)

        Else
            Me.TrackEditor.ProjectHasSelectedAudioClips(l)
        End If

        Dim fadein As Nullable(Of Integer)
        Dim fadeout As Nullable(Of Integer)
        ProjectOBJ.Util.GetSelectedClipsFadeTimes(l,
                                                fadein, fadeout)

        ' A fade without a value leaves its box blank.
        If fadein.HasValue Then
            Me.txtClipFadeIN.Text = ProjectOBJ.Util.GetSecsOrMS_Caption(fadein)
        Else
            Me.txtClipFadeIN.Text = ""
        End If

        If fadeout.HasValue Then
            Me.txtClipFadeOUT.Text = ProjectOBJ.Util.GetSecsOrMS_Caption(fadeout)
        Else
            Me.txtClipFadeOUT.Text = ""
        End If

    End Sub

    Private Sub txtClipFadeINOUT_KeyDown(ByVal sender As System.Windows.Forms.TextBox, ByVal e As System.Windows.Forms.KeyEventArgs) _
Handles txtClipFadeOUT.KeyDown, txtClipFadeIN.KeyDown

        If SelectedClipID = 0 And Not ClipsMultipleSelected Then Exit Sub

        If e.KeyCode <> Keys.Enter Then Exit Sub

        Dim fadeinmS As Nullable(Of Integer) = ProjectOBJ.Util.ConvertSecsOrMS_To_IntMS(sender.Text)
        ' A literal 0 is always taken as 0 ms, whatever the conversion returns.
        If Trim(sender.Text) = "0" Then fadeinmS = 0

        Dim msg As String = "in"
        Dim bfadein As Boolean = True
        ' One handler serves both boxes; the sender decides which fade is set.
        If sender Is txtClipFadeOUT Then
            msg = "out"
            bfadein = False
        End If

        If (Not fadeinmS.HasValue) Then
            MsgBox("Invalid value", MsgBoxStyle.OkOnly, "Fade " & msg)
            e.Handled = True
            Exit Sub
        End If

        Dim un As New UndoClass("set fade " & msg, 0, UndoState.UndoStateTypeENUM.ClipInfo, UndoClass.InternalType.Original)
        Dim l As New List(Of Long)

        Dim l2 As List(Of Long)
        Me.TrackEditor.ProjectHasSelectedAudioClips(l2)

        For Each cID As Long In l2

            Dim chanID As Long = 0
            Dim clip As WaveEventClass = ProjectOBJ.Util.FindEvent(cID, chanID)
            ' Each channel's events are saved once, before its first clip is changed. The channel
            ' list is also used for the refresh below.
            If Not l.Contains(chanID) Then

                l.Add(chanID)

                Dim undostate As New UndoState.EventsCopy
                undostate.SaveState(ProjectOBJ, chanID)
                un.States.Add(undostate)

            End If


            If bfadein Then
                ProjectOBJ.Edit.Events.SetFadeInMS(clip, fadeinmS)
            Else
                ProjectOBJ.Edit.Events.SetFadeOutMS(clip, fadeinmS)
            End If

        Next

        For Each chanID As Long In l
            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, chanID)
        Next

        ProjectOBJ.Undo.AddUndo(un)


        e.Handled = True

    End Sub

    Private Sub txtClipFadeINOUT_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClipFadeOUT.KeyUp, txtClipFadeIN.KeyUp
        If e.KeyCode <> Keys.Enter Then Exit Sub
        ' Enter is also marked handled on KeyUp, matching KeyDown.
        e.Handled = True
    End Sub

#End Region 'Fade

#End Region 'Clip panel functions

#Region "Debug"

    Private Sub DebugShowButtons()

    End Sub

    Private Sub BtnDebug2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDebug2.Click


    End Sub

    Private Sub BtnDebug1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDebug1.Click


    End Sub

#End Region 'Debug

#Region "Music tab"

    Private Sub UpdateMusicTab()

        Dim cliplist As New List(Of MusicTabEvent)

        ' Tag is 1 while the list is being rebuilt, so handlers can tell these changes from user
        ' selections.
        Me.MusicEventsView1.Tag = 1
        Me.MusicEventsView1.Items.Clear()

        For Each track As AudioChannel In ProjectOBJ.AudioChannels
            If Not track.IsMusicChannel Then Continue For
            For Each wave As WaveEventClass In track.AudioEngineEvents.EventsList
                Dim music As New MusicTabEvent()
                music.BeatPos = wave.BeatPos
                music.ID = wave.ID
                music.ChannelID = track.ID
                music.Title = wave.Title
                music.Selected = wave.Selected
                cliplist.Add(music)
            Next
        Next

        If cliplist.Count = 0 Then
            Exit Sub
        End If

        cliplist.Sort()

        ' All rows are built first and added in one AddRange call.
        Dim arr(cliplist.Count - 1) As ListViewItem
        Dim i As Integer = 0
        For Each item As MusicTabEvent In cliplist
            arr(i) = New ListViewItem(GlobalDefinitions.Util.GetMinutesSecsCaption(item.BeatPos, False))
            arr(i).SubItems.Add(item.Title)
            arr(i).Tag = item
            arr(i).Selected = item.Selected
            i = i + 1
        Next

        Me.MusicEventsView1.Items.AddRange(arr)

        Me.MusicEventsView1.Tag = Nothing

    End Sub

    Private Sub MusicEventsView1_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicEventsView1.ItemActivate

        If (ProjectOBJ Is Nothing) Then Exit Sub

        Dim item As MusicTabEvent = CType(MusicEventsView1.SelectedItems(0).Tag, MusicTabEvent)
        If (item Is Nothing) Then Exit Sub

        ' Jumping is ignored while playing or recording.
        If ProjectOBJ.IsPlayingOrRecording Then Exit Sub

        If Not Me.TrackEditor.HScrollBar1.Enabled Then Exit Sub
        ' The beat position is clamped to 0..Maximum, since the scrollbar rejects values outside
        ' its range.
        Me.TrackEditor.HScrollBar1.Value = FixBound(item.BeatPos, 0, Me.TrackEditor.HScrollBar1.Maximum)
        ProjectOBJ.Cursor.SetPosition(item.BeatPos)

    End Sub

#End Region 'Music tab

End Class
