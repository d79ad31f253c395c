' Drives the main form's clip panel and music tab. It copies and pastes a clip's VST effect chain,
' renames clips, and edits gain, mute and fades for either the one selected clip (SelectedClipID)
' or every selected clip when ClipsMultipleSelected is set. It also lists music-channel events and
' adds library files to a music channel. Most edits follow the same order: save an undo snapshot,
' lock the affected channel's event list (for FX paste, only while the engine runs), change the
' events, then raise an events-view update. The gain controls share state: UpdateClipGain stores a
' baseline in trkClipGain.Tag and ClipPanelGainList, and later slider or text edits apply offsets
' against that baseline.
#Region "Imports"

Imports PluginEngine
Imports WeifenLuo.WinFormsUI.Docking
Imports Un4seen.Bass

Imports DravaTix.Util

Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Media
Imports Microsoft.Win32
Imports System.ComponentModel

Imports BriteRel

Imports TrackEditor
Imports CommonForms
Imports AudioEngine
Imports ProjectOBJ

Imports System.Security.Permissions
Imports VSTManager

Imports WMFLib


Imports GlobalDefinitions.Util
Imports Project
Imports TrackEditor.frmTrackEditor
Imports System.Runtime.CompilerServices

#End Region

Imports AudioChannel = Project.AudioChannel

Imports MidiChannel = Project.MidiChannel
Imports GlobalDefinitions
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements TrackEditor.iMainForm, iMainFormKC


#Region "FX"
    ''' <summary>
    ''' Copies the selected clip's effects into the project clipboard. Only the effects ticked in
    ''' FxCheckedListBox are snapshotted, and the paste handlers read them back from
    ''' VSTDataSnapshot.
    ''' </summary>
    Private Sub mnuClipfxCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxCopy.Click
        If FxCheckedListBox.SelectedItems.Count = 0 Then Exit Sub
        Dim fxID As Long
        Dim TagInfoFX As GlobalDefinitions.Util.StringWithTag_EX1(Of Long)
        Dim Num As Long
        Dim Me_Event = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, Num, True), WaveEventClass)
        ' The settings are cloned, so snapshotting for the clipboard does not touch the clip's own
        ' FXSettings object.
        Dim FX_Settings = CType(Me_Event.FXSettings.Clone(), AudioClipFX_Settings)

        For Each Item As ListViewItem In FxCheckedListBox.SelectedItems
            TagInfoFX = DirectCast(Item.Tag, GlobalDefinitions.Util.StringWithTag_EX1(Of Long))
            fxID = TagInfoFX.Tag

            ' Each selected list item carries the effect's ID in its tag, and that ID selects
            ' which effect goes into the snapshot.
            FX_Settings.DoFxSnapshot(fxID, True)
        Next

        ' The clipboard keeps the whole cloned settings object; only its VSTDataSnapshot is used
        ' when pasting.
        ProjectClass.Clipboard.ClipFXCopy = FX_Settings

    End Sub

    ''' <summary>
    ''' Appends the clipboard effects to every selected event on every audio channel. One undo entry
    ''' collects one ClipFxAdded state per event, each saved before that event is modified.
    ''' </summary>
    Private Sub pvClipFX_PasteMultiple()
        Dim undo As New UndoClass("paste clip fx", 0, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
        Dim IsRunning = ProjectOBJ.AudioEngineOBJ.IsRunning

        For Each Chn In ProjectOBJ.AudioChannels
            Dim AllEvents = Chn.AudioEngineEvents.GetSelectedEventsIDs
            ' The event list is locked only when the engine is running and the channel actually
            ' has selected events, so idle channels are never locked.
            Dim LockEventList = IsRunning AndAlso (AllEvents.Count > 0)

            If LockEventList Then
                Chn.AudioEngineEvents.LockEventList()
            End If
            For Each Ev In AllEvents
                Dim AudioEvent = CType(Chn.AudioEngineEvents.GetEvent(Ev), WaveEventClass)
                Dim newUndoState As New UndoState.ClipFxAdded
                newUndoState.EventID = Ev
                newUndoState.SaveState(ProjectOBJ, Chn.ID)
                undo.States.Add(newUndoState)

                ' Each pasted effect is a freshly loaded plugin instance configured from the
                ' snapshot, so pasted events do not share plugin objects with the source clip or
                ' with each other.
                For Each FxItem In ProjectClass.Clipboard.ClipFXCopy.VSTDataSnapshot.Items
                    Dim filename = FxItem.VSTPath
                    Dim VSTObj = TryCast(VSTManager.Manager.GetVSTObj(filename, AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock), VSTFx)
                    ' If the plugin fails to load, that effect is skipped and the rest are still
                    ' pasted.
                    If VSTUtil.LoadVstEX(VSTObj, filename, ProjectOBJ.GetHashCode) Then
                        VSTObj.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                        VSTObj.Bypass = FxItem.Bypass
                        VSTObj.DisplayName = FxItem.DisplayName
                        ' The plugin is initialised with the engine's buffer size and sample rate
                        ' before its saved chunk is loaded into it.
                        VSTObj.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
                        VSTObj.Program_LoadFromArray(FxItem.ChunkData)

                        AudioEvent.FXSettings.AddVST(VSTObj)
                        ' Marks the event's effect order as changed after each added plugin.
                        AudioEvent.FXSettings.ChangeFXPathOrderFLAG = True
                    End If
                Next

            Next
            If LockEventList Then
                Chn.AudioEngineEvents.UnLockEventList()
            End If
        Next

        ' The undo is recorded and the view refreshed (-1) only when at least one selected event
        ' was processed.
        If undo.States.Count > 0 Then
            ProjectOBJ.Undo.AddUndo(undo)
            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
        End If
    End Sub

    ''' <summary>
    ''' Pastes clipboard effects. The multi-clip path is used only when no single clip is current
    ''' and several clips are selected; otherwise the effects go onto the event found for
    ''' SelectedClipID.
    ''' </summary>
    Private Sub mnuClipfxPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClipfxPaste.Click

        If SelectedClipID = 0 And ClipsMultipleSelected Then
            pvClipFX_PasteMultiple()
            Exit Sub
        End If

        Dim Num As Long
        Dim Me_Event = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, Num, True), WaveEventClass)

        ' In this path the undo entry is registered before any effect is added, and the state
        ' saved is the event's pre-paste FX.
        Dim Undo As New UndoClass("paste clip fx", Num, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
        Dim newUndoState As New UndoState.ClipFxAdded()
        newUndoState.EventID = SelectedClipID
        newUndoState.SaveState(ProjectOBJ, Num)
        Undo.States.Add(newUndoState)

        ProjectOBJ.Undo.AddUndo(Undo)
        Dim chn = ProjectOBJ.AudioChannel(Num)
        Dim IsRunning = ProjectOBJ.AudioEngineOBJ.IsRunning
        ' The running state is read once, so the lock and the unlock further down always pair up.
        If IsRunning Then
            chn.AudioEngineEvents.LockEventList()
        End If
        For Each FxItem In ProjectClass.Clipboard.ClipFXCopy.VSTDataSnapshot.Items

            Dim filename = FxItem.VSTPath
            Dim VSTObj = TryCast(VSTManager.Manager.GetVSTObj(filename, AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock), VSTFx)
            If VSTUtil.LoadVstEX(VSTObj, filename, ProjectOBJ.GetHashCode) Then
                VSTObj.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                VSTObj.Bypass = FxItem.Bypass
                VSTObj.DisplayName = FxItem.DisplayName
                VSTObj.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
                VSTObj.Program_LoadFromArray(FxItem.ChunkData)

                Me_Event.FXSettings.AddVST(VSTObj)
                Me_Event.FXSettings.ChangeFXPathOrderFLAG = True
            End If
        Next

        If IsRunning Then
            chn.AudioEngineEvents.UnLockEventList()
        End If

        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, Num)
    End Sub
#End Region

#Region "Clip Panel"

    ''' <summary>
    ''' Double-clicking the clip label renames the current clip through an input box.
    ''' </summary>
    Private Sub lblSelectedClip_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSelectedClip.DoubleClick
        If SelectedClipID = 0 Then Exit Sub
        Dim chnNum As Long
        Dim Me_Event = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, chnNum, True), WaveEventClass)
        Dim newUndo As New UndoClass("Change Clip name", chnNum, BriteRel.UndoStateTypeENUM.Events, UndoClass.InternalType.None)

        Dim newUndoState As New UndoState.SingleAudioEventCopy
        newUndoState.EventID = SelectedClipID
        ' The snapshot is taken before the prompt, but it is only added to the undo history if a
        ' name is actually applied.
        newUndoState.SaveState(ProjectOBJ, chnNum)

        Dim newtitle As String = InputBox("Please type new clip name:", "Change name", Me_Event.Title)
        newtitle = Trim(newtitle)
        ' Cancelling the InputBox returns an empty string, so cancelling and entering only spaces
        ' both leave the clip unchanged.
        If newtitle = "" Then Exit Sub

        Me_Event.Title = newtitle
        newUndo.States.Add(newUndoState)
        ProjectOBJ.Undo.AddUndo(newUndo)
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, chnNum)
    End Sub
#End Region

#Region "Clip Gain"

    ''' <summary>
    ''' Refreshes the gain slider and text from the selection and rebuilds ClipPanelGainList, which
    ''' stores each clip's starting gain. trkClipGain.Tag holds the baseline in tenths of a dB.
    ''' Edits then add (slider value − Tag)/10 to each clip's own starting gain, so repeated scroll
    ''' events never accumulate.
    ''' </summary>
    Private Sub UpdateClipGain()
        ' This flag is raised while pvClipPanel_ChangeClipsGain refreshes channels, so the
        ' baseline is not rebuilt in the middle of applying a change.
        If Skip_UpdateClipGain Then Exit Sub
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub

        Dim ChID As Long

        Dim SelectedIDs As List(Of Long)
        TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)

        Dim AudioEvent As WaveEventClass
        If SelectedClipID <> 0 Then
            SelectedIDs.Add(SelectedClipID)
            AudioEvent = CType(ProjectOBJ.Util.FindEvent(SelectedIDs(0), ChID, True), WaveEventClass)
        End If

        ClipPanelGainList.Clear()

        Dim newgain As Double
        Dim enableOtherControls As Boolean = False
        ' With a single current clip, the list holds just that clip and the slider shows its exact
        ' gain.
        If AudioEvent IsNot Nothing Then
            newgain = AudioEvent.Gain

            Dim list As New List(Of Long)
            list.Add(AudioEvent.ID)

            pvFill_StartGainList_UsingIDs(list, ClipPanelGainList)
        Else

            TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)
            pvFill_StartGainList_UsingIDs(SelectedIDs, ClipPanelGainList)
            Dim allEventsHasSameGain As Boolean = True

            ' With several clips, the first entry's gain is compared against all the others to
            ' decide whether one common value can be shown.
            Dim Gain = ClipPanelGainList(0).InitialGain
            For Each Item In ClipPanelGainList
                If Item.InitialGain <> Gain Then
                    allEventsHasSameGain = False
                    Exit For
                End If
            Next
            If allEventsHasSameGain = True Then
                newgain = Gain
            Else
                ' When gains differ, the baseline becomes 0 and the slider acts as a relative
                ' offset. For example, clips at -2 and +1 dB with the slider moved to 30 give a
                ' diff of 3, so the clips become 1 and 4 dB. The text is blanked and the global
                ' label and clear button are shown.
                newgain = 0
                enableOtherControls = True
            End If
        End If

        ClipPanelGainList.Sort()


        ' The slider works in tenths of a dB, so -3.5 dB becomes -35. Tag is assigned before
        ' Value, so the baseline is kept even when Value rejects a number outside the trackbar's
        ' range and the exception is swallowed.
        Try
            trkClipGain.Tag = CInt(newgain * 10)
            trkClipGain.Value = CInt(newgain * 10)
        Catch ex As Exception

        End Try

        lblClipGainGlobal.Visible = enableOtherControls
        btnClipGainClear.Visible = enableOtherControls
        If enableOtherControls = True Then
            txtClipGain.Text = ""
        Else
            txtClipGain.Text = Util2.GetdBCaption(newgain)
        End If

    End Sub

    ''' <summary>
    ''' A right-click resets the slider to 0 and applies it through the scroll handler. The clips
    ''' therefore move by minus the baseline, which brings the shown value to 0 dB.
    ''' </summary>
    Private Sub trkClipGain_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trkClipGain.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            trkClipGain.Value = 0
            trkClipGain_Scroll(Nothing, Nothing)
        End If
    End Sub

    Private Sub trkClipGain_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkClipGain.Scroll
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub

        txtClipGain.Text = Util2.GetdBCaption(trkClipGain.Value / 10)

        ' The change relative to the baseline captured by UpdateClipGain, in dB. For example, a
        ' Tag of 30 and a Value of 45 give 1.5.
        Dim diff = (trkClipGain.Value - CInt(trkClipGain.Tag)) / 10


        pvClipPanel_ChangeClipsGain(diff)
    End Sub

    ''' <summary>
    ''' NewGain is an offset: each clip is set to its stored starting gain plus this value. Each run
    ''' of items from one channel is handled under a single lock of that channel, which is unlocked
    ''' and refreshed when the channel changes. Items from the same channel therefore need to be
    ''' next to each other; otherwise the channel is locked, snapshotted and refreshed again.
    ''' </summary>
    Private Sub pvClipPanel_ChangeClipsGain(ByVal NewGain As Double)
        Dim DoUndo As UndoClass
        ' A new undo is created when the undo manager says a fresh ClipGain step is due, or when
        ' ClipPanelGain_DoUndo forces one. The force flag is reset once it has been used.
        ' Otherwise the edit is applied without adding another undo entry.
        If ProjectOBJ.Undo.ShouldAddUndo(0, UndoStateTypeENUM.Events, UndoClass.InternalType.ClipGain) Or ClipPanelGain_DoUndo Then
            DoUndo = New UndoClass("Change clip gain", 0, BriteRel.UndoStateTypeENUM.Events, UndoClass.InternalType.ClipGain)
            ClipPanelGain_DoUndo = False
        End If

        Dim currentChnID As Long
        Dim currentChannel As AudioChannel
        For Each Item In ClipPanelGainList
            If Item.ChannelID <> currentChnID Then
                If currentChannel IsNot Nothing Then
                    currentChannel.AudioEngineEvents.UnLockEventList()
                    ' Skip_UpdateClipGain is raised around the channel refresh so that, should the
                    ' refresh lead back into UpdateClipGain, the baseline and the list stay as
                    ' they are.
                    Skip_UpdateClipGain = True
                    TrackEditor.UpdateChannelEvents(currentChnID)
                    Skip_UpdateClipGain = False
                End If
                If DoUndo IsNot Nothing Then
                    ' One EventsCopy is taken per channel, before any of that channel's gains are
                    ' changed.
                    Dim efx As New UndoState.EventsCopy
                    efx.SaveState(ProjectOBJ, Item.ChannelID)
                    DoUndo.States.Add(efx)
                End If
                currentChnID = Item.ChannelID
                currentChannel = ProjectOBJ.AudioChannel(currentChnID)
                currentChannel.AudioEngineEvents.LockEventList()
            End If
            Dim initialgain = Item.InitialGain
            ProjectOBJ.Edit.Events.SetEventGain(Item.ClipID, initialgain + NewGain, currentChnID)
        Next
        ' Closes the last channel's lock, which the loop itself never reaches.
        If currentChannel IsNot Nothing Then
            currentChannel.AudioEngineEvents.UnLockEventList()
            Skip_UpdateClipGain = True
            TrackEditor.UpdateChannelEvents(currentChnID)
            Skip_UpdateClipGain = False
        End If
        If DoUndo IsNot Nothing Then
            If DoUndo.States.Count > 0 Then
                ProjectOBJ.Undo.AddUndo(DoUndo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' On Enter, parses the typed dB value and applies it as an offset from the baseline. For
    ''' example, "-3,5 dB" becomes "-3.5"; with Tag 20 the offset is -3.5 - 2 = -5.5.
    ''' </summary>
    Private Sub txtClipGain_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtClipGain.KeyPress
        If e.KeyChar = Chr(13) Then
            Dim text As String
            ' The "db" suffix is removed case-insensitively, and a decimal comma is turned into a
            ' point because Val only reads a point.
            text = Trim(Replace(txtClipGain.Text, "db", "", , , CompareMethod.Text))
            text = Replace(text, ",", ".", , , CompareMethod.Binary)
            Dim newgain As Double
            Try
                ' Val reads the leading number and returns 0 for text that does not start with
                ' one.
                newgain = Val(text)
            Catch ex As Exception

            End Try


            pvClipPanel_ChangeClipsGain(newgain - CInt(trkClipGain.Tag) / 10)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Sets every selected event's gain to 0 and then re-reads the panel so that the baseline
    ''' matches the new gains.
    ''' </summary>
    Private Sub btnClipGainClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipGainClear.Click
        TrackEditor.pvSetSelectedEventsGain(0)
        UpdateClipGain()
    End Sub

#End Region

#Region "Clip Mute"
    Private Sub chkClipMute_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkClipMute.CheckedChanged
        ' The "skip" tag marks a change made by UpdateClipMuteCheckbox, so setting the checkbox
        ' from code does not mute or unmute anything.
        If chkClipMute.Tag = "skip" Then Exit Sub
        Beep()
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub
        ' The call returns the IDs of the channels whose clips changed, and only those channels
        ' are redrawn.
        Dim ChIDs As List(Of Long) = ProjectOBJ.Edit.Events.Mute_SelectedClips(chkClipMute.Checked, True)

        For Each ChID In ChIDs
            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, ChID)
        Next
    End Sub

    ''' <summary>
    ''' Shows the mute state of either the current clip or the whole selection, as a CheckState
    ''' supplied by GetClipsMuteStatus.
    ''' </summary>
    Private Sub UpdateClipMuteCheckbox()
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub

        Dim SelectedIDs As List(Of Long)
        If SelectedClipID <> 0 Then
            SelectedIDs = New List(Of Long)
            SelectedIDs.Add(SelectedClipID)
        Else
            TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)
        End If

        chkClipMute.Tag = "skip"
        chkClipMute.CheckState = TrackEditor.GetClipsMuteStatus(SelectedIDs)
        chkClipMute.Tag = Nothing
    End Sub
#End Region

#Region "Clip Fade"

    ''' <summary>
    ''' Fills the fade-in and fade-out boxes from the selected clips. A value with no result leaves
    ''' its box empty.
    ''' </summary>
    Private Sub UpdateClipFadeValues()
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub

        Dim SelectedIDs As List(Of Long)
        If SelectedClipID <> 0 Then
            SelectedIDs = New List(Of Long)
            SelectedIDs.Add(SelectedClipID)
        Else
            TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)
        End If

        Dim firstClip_FadeIN, firstClip_FadeOUT As Integer?


        ProjectOBJ.Util.GetSelectedClipsFadeTimes(SelectedIDs, firstClip_FadeIN, firstClip_FadeOUT)

        If firstClip_FadeIN.HasValue Then
            txtClipFadeIN.Text = ProjectOBJ.Util.GetSecsOrMS_Caption(firstClip_FadeIN)
        Else
            txtClipFadeIN.Text = ""
        End If

        If firstClip_FadeOUT.HasValue Then
            txtClipFadeOUT.Text = ProjectOBJ.Util.GetSecsOrMS_Caption(firstClip_FadeOUT)
        Else
            txtClipFadeOUT.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' On Enter, applies the typed fade length, in seconds or milliseconds, to every selected audio
    ''' clip. The same handler serves both boxes, and the sender decides whether the fade in or the
    ''' fade out is set.
    ''' </summary>
    Private Sub txtClipFadeINOUT_KeyDown(sender As TextBox, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtClipFadeOUT.KeyDown, txtClipFadeIN.KeyDown
        If SelectedClipID = 0 And ClipsMultipleSelected = False Then Exit Sub

        If e.KeyCode = Keys.Enter Then

            Dim fadems? = ProjectOBJ.Util.ConvertSecsOrMS_To_IntMS(sender.Text)
            ' A bare "0" is accepted as zero ms whatever the converter returns for it.
            If Trim(sender.Text) = "0" Then fadems = 0

            Dim fadeString = "in"
            Dim fadeIn = True
            If sender Is txtClipFadeOUT Then
                fadeString = "out"
                fadeIn = False
            End If

            ' Unparsable input only shows a message; nothing is changed and no undo is recorded.
            If fadems Is Nothing Then
                MsgBox("Invalid value", vbOKOnly, "Fade " & fadeString)
            Else

                Dim DoUndo = New UndoClass("set fade " & fadeString, 0, BriteRel.UndoStateTypeENUM.Events, UndoClass.InternalType.None)
                Dim ChIDs As New List(Of Long)
                Dim SelectedIDs As List(Of Long)
                ' The target clips come from the project selection, not from SelectedClipID.
                TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)
                For Each Item In SelectedIDs
                    Dim ChID As Long = 0
                    Dim AudEvent As WaveEventClass = CType(ProjectOBJ.Util.FindEvent(Item, ChID, True), WaveEventClass)

                    ' Each channel is snapshotted once, before its first clip is changed. The same
                    ' list is then used to redraw each affected channel once.
                    If ChIDs.Contains(ChID) = False Then
                        ChIDs.Add(ChID)
                        Dim EG As New UndoState.EventsCopy
                        EG.SaveState(ProjectOBJ, ChID)
                        DoUndo.States.Add(EG)
                    End If

                    If fadeIn Then
                        ProjectOBJ.Edit.Events.SetFadeInMS(AudEvent, fadems)
                    Else
                        ProjectOBJ.Edit.Events.SetFadeOutMS(AudEvent, fadems)
                    End If
                Next
                For Each ChID In ChIDs
                    ProjectOBJ.RaiseEvent_UpdateEventsView(Me, ChID)
                Next

                ProjectOBJ.Undo.AddUndo(DoUndo)
            End If
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Marks Enter as handled on key-up too, so both halves of the key press are consumed by the
    ''' fade boxes.
    ''' </summary>
    Private Sub txtClipFadeINOUT_KeyUp(sender As Object, e As KeyEventArgs) Handles txtClipFadeOUT.KeyUp, txtClipFadeIN.KeyUp
        If e.KeyCode = Keys.Enter Then e.Handled = True
    End Sub

#End Region


#Region "DEBUG STUFF"
    Private Sub DebugShowButtons()
    End Sub

    Private Sub TrackEditor_ShowDebugInfo(info As DebugInfo) Handles TrackEditor.ShowDebugInfo
        ' Debug information that carries an exception is rethrown here, so it propagates up from
        ' this event handler.
        If info.Ex IsNot Nothing Then Throw info.Ex
    End Sub

    Private Sub TrackEditor_ShowAdditionalDebugInfo(text As String) Handles TrackEditor.ShowAdditionalDebugInfo
    End Sub

    ''' <summary>
    ''' Adds and selects the debug tab and shows the error message only the first time. Later errors
    ''' find the tab already present and stay silent.
    ''' </summary>
    Private Sub ShowDebugTab()
        If TabBottomPanel.TabPages.Contains(tabDebugPage) = False Then
            TabBottomPanel.TabPages.Add(tabDebugPage)
            TabBottomPanel.SelectTab(tabDebugPage)
            MsgBox("An error has occurred and has been logged into the Debug Panel (Bottom of the window)", MsgBoxStyle.Critical, "Error logged")
        End If
    End Sub

    Private Sub BtnDebug2_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub BtnDebug1_Click(sender As Object, e As EventArgs)
    End Sub
#End Region


#Region "Music Tab"


    ''' <summary>
    ''' Rebuilds the music tab list from the events of every music channel. Entries are sorted and
    ''' shown with a time caption taken from their beat position, and each list item keeps its
    ''' MusicTabEvent in its Tag.
    ''' </summary>
    Private Sub UpdateMusicTab()
        Dim updateselectionFlag As Boolean = False


        ' A non-Nothing Tag makes MusicEventsView1_ItemSelectionChanged ignore the selection
        ' changes caused by clearing and refilling the list.
        MusicEventsView1.Tag = 1 'skip ItemSelectionEvent
        MusicEventsView1.Items.Clear()

        Dim sList As New List(Of MusicTabEvent)
        For Each Item In ProjectOBJ.AudioChannels
            If Item.IsMusicChannel Then
                For Each ev In Item.AudioEngineEvents.EventsList
                    Dim newIev As New MusicTabEvent
                    newIev.BeatPos = ev.BeatPos
                    newIev.ID = ev.ID
                    newIev.ChannelID = Item.ID
                    newIev.Title = ev.Title
                    newIev.Selected = ev.Selected
                    sList.Add(newIev)
                Next
            End If
        Next
        If sList.Count = 0 Then
            Exit Sub
        End If
        sList.Sort()
        ' The items are built into an array and added with a single AddRange call.
        Dim items(sList.Count - 1) As ListViewItem
        Dim i = 0

        For Each item In sList
            items(i) = New ListViewItem(GetMinutesSecsCaption(item.BeatPos, False, False))
            items(i).SubItems.Add(item.Title)
            items(i).Tag = item
            items(i).Selected = item.Selected

            i += 1
        Next

        MusicEventsView1.Items.AddRange(items)
        ' Clearing the Tag re-enables selection syncing once the list is complete.
        MusicEventsView1.Tag = Nothing
    End Sub

    ''' <summary>
    ''' Activating an entry scrolls the track editor to the entry's beat position and moves the
    ''' cursor there. Nothing happens while the project is playing or recording.
    ''' </summary>
    Private Sub MusicEventsView1_ItemActivate(sender As Object, e As EventArgs) Handles MusicEventsView1.ItemActivate
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim item = CType(MusicEventsView1.SelectedItems(0).Tag, MusicTabEvent)
        If item Is Nothing Then Exit Sub
        If ProjectOBJ.IsPlayingOrRecording Then Exit Sub
        If TrackEditor.HScrollBar1.Enabled Then
            ' The scroll value is passed through FixBound with 0 and the scrollbar's Maximum, so a
            ' beat position past the scroll range is not written to the scrollbar directly.
            TrackEditor.HScrollBar1.Value = FixBound(item.BeatPos, 0, TrackEditor.HScrollBar1.Maximum)
        End If
        ' The cursor goes to the clip also when the whole project fits the view (no scrolling).
        ProjectOBJ.Cursor.SetPosition(item.BeatPos)
    End Sub


    ''' <summary>
    ''' Pushes the selection state of every list item, not only the changed one, to the track
    ''' editor, unless the list is being rebuilt.
    ''' </summary>
    Private Sub MusicEventsView1_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs)
        If MusicEventsView1.Tag Is Nothing Then
            For Each item As ListViewItem In MusicEventsView1.Items
                If item IsNot Nothing Then
                    Dim data = CType(item.Tag, MusicTabEvent)

                    TrackEditor.MusicTab_SelectEvent(data.ID, item.Selected)
                End If
            Next
        End If
    End Sub

#Region "iMainFormKC "
    ''' <summary>
    ''' Exposes the add-music-file action through the iMainFormKC interface.
    ''' </summary>
    Private Sub iMainFormKC_btnAddMusicFile_Click(sender As Object) Implements iMainFormKC.btnAddMusicFile_Click
        btnChnTAB_AddMusicFile_Click(sender, Nothing)
    End Sub
#End Region


    ''' <summary>
    ''' Adds a library audio file to the selected music channel. If the selected channel is not a
    ''' music channel, the handler picks the music channel with the shortest content, or creates one
    ''' if none exists. It then selects that channel and jumps back to andnow for one more attempt.
    ''' searchedMusicChn limits this to a single retry; a second failure shows a message.
    ''' </summary>
    Private Sub btnChnTAB_AddMusicFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Reimplement = False
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsPlayingOrRecording Or Reimplement Then Exit Sub

        Dim searchedMusicChn As Boolean = False
andnow:
        If SelectedChannelID > 0 Then
            Dim obj = ProjectOBJ.Channel(SelectedChannelID)
            If TypeOf obj Is AudioChannel Then
                Dim AudioChn = DirectCast(obj, AudioChannel)

                If AudioChn.IsMusicChannel Then
                    Using FrmAudioLibrary1 As New frmAudioLibrary

                    FrmAudioLibrary1.pvAudioLibrary = GlobalObjs.MusicLibrary

                    FrmAudioLibrary1.Text = "Add audio file [" & AudioChn.ChannelName & "]"
                    FrmAudioLibrary1.Tag = FrmAudioLibrary1.Text

                    FrmAudioLibrary1.UpdateFileListView(Nothing)
                    ' Cancelling the library dialog or the placement dialog adds nothing. The
                    ' placement dialog supplies the final beat position and whether later material
                    ' should be moved out of the way.
                    If FrmAudioLibrary1.ShowDialog(Me) = DialogResult.OK Then
                        Dim NewFile As New AudioFileInfo(FrmAudioLibrary1.SelectedFile)
                        If NewFile.Valid Then
                            Dim CurPos = ProjectOBJ.Cursor.Position

                            Using NewFrmAddAudioFile As New frmAddAudioFile
                            NewFrmAddAudioFile.File = FrmAudioLibrary1.SelectedFile
                            NewFrmAddAudioFile.Project = ProjectOBJ
                            NewFrmAddAudioFile.CurPosition = CurPos
                            If (NewFrmAddAudioFile.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel) Then Exit Sub

                            pvAddAudioFile(NewFile, AudioChn, NewFrmAddAudioFile.CurPosition, NewFrmAddAudioFile.CheckBox2.Checked)
                            End Using
                        Else
                            MsgBox("Invalid file", , "Error")
                        End If
                    End If
                    End Using
                    Exit Sub
                End If
            End If
        End If
        If searchedMusicChn Then
            MsgBox("Please select a music channel first", MsgBoxStyle.Exclamation, "Add audio file")
            Exit Sub
        End If


        searchedMusicChn = True

        ' The starting bound is the project length plus 100, so any music channel whose length is
        ' below that bound can be chosen.
        Dim minEnd As Double = ProjectOBJ.Util.GetProjectLength + 100
        Dim chn As AudioChannel = Nothing
        For Each item In ProjectOBJ.AudioChannels
            If item.IsMusicChannel Then
                If item.AudioEngineEvents.ChannelLength < minEnd Then
                    minEnd = item.AudioEngineEvents.ChannelLength
                    chn = item
                End If
            End If
        Next
        If chn Is Nothing = False Then
            ProjectOBJ.Util.ClearChannelSelection()
            chn.Selected = True
            ProjectOBJ.ChannelEventsHandler.handlerChannelSelected(chn.ID)
        Else
            ' The new music channel's ID is returned by the menu handler, and the new channel is
            ' selected the same way as an existing one.
            Dim chID = mnuAddMusicChannel_Click(Nothing, Nothing)
            chn = CType(ProjectOBJ.Channel(chID), AudioChannel)
            ProjectOBJ.Util.ClearChannelSelection()
            chn.Selected = True
            ProjectOBJ.ChannelEventsHandler.handlerChannelSelected(chn.ID)
        End If


        GoTo andnow
    End Sub

    ''' <summary>
    ''' Inserts an audio file as a new event on musicChannel at wBeatPos. When MoveEvents is set, it
    ''' first shifts the automation points and events of every channel to make room for the file.
    ''' The undo entry starts with a snapshot of the music channel, and the snapshots of channels
    ''' that actually changed are added to it.
    ''' </summary>
    Public Sub pvAddAudioFile(ByVal File As AudioFileInfo, ByVal musicChannel As AudioChannel, ByVal wBeatPos As Double,
                              ByVal MoveEvents As Boolean)
        Dim newUndo As New UndoClass
        newUndo.ChannelID = musicChannel.ID
        newUndo.UndoType = BriteRel.UndoStateTypeENUM.Events
        newUndo.Title = "add audio file"

        Dim newUndoState_Copy As New UndoState.EventsCopy
        newUndoState_Copy.SaveState(ProjectOBJ, musicChannel.ID)
        newUndo.States.Add(newUndoState_Copy)


        If MoveEvents Then
            '-------------------------------------------------------------- MOVE 'N' STUFF
            Dim mclock = ProjectOBJ.AudioEngineOBJ.MidiClock
            ' Converts the start beat to a sample, adds the file length in samples, and converts
            ' back to beats. The difference is the file's length in beats at that position. For
            ' example, if the clock maps one second to two beats, a 4-second file gives 8 beats.
            Dim FirstEndSample As Long = mclock.GetSample_From_BeatN(wBeatPos, 0) + File.FileLengthSecs * AE.SampleRate
            Dim FirstEndBeat As Double = mclock.GetBeatN_From_Sample(FirstEndSample, 0) - wBeatPos

            mclock = Nothing
            For Each ChID In ProjectOBJ.ChannelsOrder
                Dim AutomationItem As List(Of AutomationClass) = Nothing

                Dim ch = ProjectOBJ.Channel(ChID)

                If TypeOf ch Is AudioChannel Then
                    AutomationItem = CType(ch, AudioChannel).Automation
                ElseIf TypeOf ch Is MidiChannel Then
                    AutomationItem = CType(ch, MidiChannel).Automation
                End If

                For Each Auto In AutomationItem
                    Dim newUndoState_Auto As New UndoState.AutomationEvents
                    newUndoState_Auto.AutomationID = Auto.ID
                    ' Every automation lane is snapshotted before it is moved, but the snapshot is
                    ' kept only if util_MoveAutomationPoints reports that points moved. In that
                    ' case the undo becomes a multi-channel undo.
                    newUndoState_Auto.SaveState(ProjectOBJ, ChID)

                    If util_MoveAutomationPoints(Auto, wBeatPos, FirstEndBeat) Then
                        newUndo.States.Add(newUndoState_Auto)
                        newUndo.ChannelID = Nothing
                        newUndo.UndoType = BriteRel.UndoStateTypeENUM.MultipleChannels
                    End If
                Next
                ' Each other channel gets a fresh event snapshot taken before
                ' util_MoveChannelEvents runs. The snapshot is added to the undo only if events
                ' actually moved.
                If ChID <> musicChannel.ID Then
                    newUndoState_Copy = New UndoState.EventsCopy
                    newUndoState_Copy.SaveState(ProjectOBJ, ChID)
                End If

                If util_MoveChannelEvents(ChID, wBeatPos, FirstEndBeat) Then
                    newUndo.States.Add(newUndoState_Copy)
                    newUndo.ChannelID = Nothing
                End If
            Next
        End If

        ' The event list is locked while the new event is added, so the list is not changed while
        ' it is being used elsewhere.
        musicChannel.AudioEngineEvents.LockEventList()
        Dim AudioEvent = ProjectOBJ.Edit.Events.AddAudioEvent(musicChannel.ID, wBeatPos, File, True)

        musicChannel.AudioEngineEvents.UnLockEventList()

        ProjectOBJ.Undo.AddUndo(newUndo)
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
        ' Adding the file can extend the project, so a length change is announced along with the
        ' view refresh.
        ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)
    End Sub

#End Region


End Class
