Imports System.ComponentModel
Imports Project.AudioChannel
Imports Project.UndoState
Imports System.IO
Imports WMFLib
Imports VSTManager
Imports Microsoft.VisualBasic
Imports System.Math
Imports AudioEngine
Imports CommonForms
Imports GlobalDefinitions
Imports Project
Imports BriteRel
Imports TrackEditor
Imports System.Drawing.Drawing2D

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements iMainForm
    Implements iMainFormKC

#Region "Project management"

#Region "project file management sub funcs"

    ''' <summary>
    ''' Moves every event at or after StartBeatN on one channel by Distance. Returns True if at
    ''' least one event moved. Returns False when nothing moved or the channel is neither audio nor
    ''' MIDI.
    ''' </summary>
    Private Function util_MoveChannelEvents(ChannelID As Long, StartBeatN As Double, Distance As Double) As Boolean
        Dim ptr = ProjectOBJ.Channel(ChannelID)
        Select Case True
            Case TypeOf ptr Is AudioChannel
                Dim Chn As AudioChannel = ptr
                ' LockEventList and UnLockEventList bracket the whole loop. Any early exit added
                ' inside the loop must still reach UnLockEventList.
                Chn.AudioEngineEvents.LockEventList()
                For Each evn In Chn.AudioEngineEvents.EventsList
                    If evn.BeatPos >= StartBeatN Then
                        ProjectOBJ.Edit.Events.MoveEvent(evn.ID, Distance, ChannelID, False)
                        ' The function name serves as the result variable; it stays False until an
                        ' event is moved.
                        util_MoveChannelEvents = True
                    End If
                Next
                Chn.AudioEngineEvents.UnLockEventList()
                Return util_MoveChannelEvents
            Case TypeOf ptr Is MidiChannel
                Dim Chn As MidiChannel = ptr
                Chn.AudioEngineEvents.LockEventList()
                For Each evn In Chn.AudioEngineEvents.MidiEvents
                    If evn.BeatN >= StartBeatN Then
                        ProjectOBJ.Edit.Events.MoveEvent(evn.ID, Distance, ChannelID, False)
                        util_MoveChannelEvents = True
                    End If
                Next
                Chn.AudioEngineEvents.UnLockEventList()
                Return util_MoveChannelEvents
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Shifts automation nodes after StartBeatN by Distance and returns True if any node moved. The
    ''' test is strict, unlike the &gt;= used for channel events. With StartBeatN 8 and Distance 4,
    ''' a node at 8 stays and a node at 10 moves to 14.
    ''' </summary>
    Private Function util_MoveAutomationPoints(auto As AutomationClass, StartBeatN As Double, Distance As Double) As Boolean
        Dim R As Boolean
        'move all auto nodes. Node and ID0 is at time 0 don't move it.
        For i = 2 To auto.Points.Count - 1
            Dim nd = auto.Points(i)
            If nd.BeatN > StartBeatN Then
                nd.BeatN += Distance
                R = True
            End If
        Next
        Return R
    End Function

#End Region '/project management sub funcs

#Region "Projects Global events handling"

    'In this region are processed events generated from the current project instance or the Global events object
    Private Sub Project_evStartRecording(Cursor As PlaybackCursor)
        btnRecord.BackColor = Color.Pink
        btnRecord.ForeColor = Color.Red
    End Sub

    Private Sub Project_evStopRecording(Cursor As PlaybackCursor)
        btnRecord.BackColor = Color.Transparent
        btnRecord.ForeColor = SystemColors.ControlText
    End Sub

    Private Sub Project_ProjectLengthChanged(Sender As Object)
        UpdateMusicTab()
        UpdateClipTab()
    End Sub

    'project event
    Private Sub Project_UpdateEventsView(Sender As Object, ChannelID As Long)
        UpdateMusicTab()
        UpdateClipTab()
    End Sub
    Private Sub Project_ChangedProjectName(Sender As Object)
        Me.Text = "Easy audio mixer - " & ProjectOBJ.DisplayName
    End Sub

    'project event
    Private Sub TrackEditor_Editor_SelectionChanged()
        UpdateMusicTab()
        ' The clip tab is brought to front only when UpdateClipTab returns True. A failure to
        ' switch tabs is ignored.
        If UpdateClipTab() Then
            Try
                TabBottomPanel.SelectedTab = TabClipProperties
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Project_DoBackup()
        SaveFileManager.SaveProject(ProjectOBJ, True)
    End Sub

    Private Sub Project_UpdateUndoRedoList()
        Dim undoText = ProjectOBJ.Undo.UndoCaption
        ' An empty caption means there is nothing to undo; the button and menu are disabled and
        ' show plain "Undo".
        If undoText = "" Then
            btnUndo.Enabled = False : btnUndo.Text = "Undo"
            mnuUndo.Enabled = False : mnuUndo.Text = "Undo"
        Else
            btnUndo.Enabled = True : btnUndo.Text = "Undo " & undoText
            mnuUndo.Enabled = True : mnuUndo.Text = "Undo " & undoText
        End If

        Dim redoText = ProjectOBJ.Undo.RedoCaption
        ' An empty caption means there is nothing to redo; both controls are disabled.
        If redoText = "" Then
            btnRedo.Enabled = False : btnRedo.Text = "Redo"
            mnuRedo.Enabled = False : mnuRedo.Text = "Redo"
        Else
            btnRedo.Enabled = True : btnRedo.Text = "Redo " & redoText
            mnuRedo.Enabled = True : mnuRedo.Text = "Redo " & redoText
        End If
    End Sub


#End Region

#Region "Channel Events handling"
    ''' <summary>
    ''' Rebuilds the channel part of the Channel menu. Every item whose Tag starts with "chn:" is
    ''' removed, then one item per ID is appended in ChannelsOrder order. Untagged menu items are
    ''' left in place.
    ''' </summary>
    Private Sub UpdateChannelsMenu()
        'enable main menu if possible
        Try
            Dim mnu = ChannelToolStripMenuItem.DropDownItems.Find("mnuAddMain", True)
            mnu(0).Enabled = ProjectOBJ.Audio.CanAddNewMainChannel()
        Catch ex As Exception
            Debug.Print("Exception: Channel Bar Right click, SUB Show_ChannelTitleBar_ContextMenu")
        End Try

        ' Tagged items are first gathered into a separate collection and only then removed.
        ' Removing them directly would change DropDownItems while it is being enumerated.
        Dim itms As New Collection
        For Each a In ChannelToolStripMenuItem.DropDownItems
            If TypeOf (a) Is System.Windows.Forms.ToolStripMenuItem AndAlso Not a.Tag Is Nothing Then
                If Microsoft.VisualBasic.Left(a.Tag, 4) = "chn:" Then itms.Add(a)
            End If
        Next
        For Each a In itms
            ChannelToolStripMenuItem.DropDownItems.Remove(a)
        Next

        With ChannelToolStripMenuItem.DropDownItems
            For Each ID In ProjectOBJ.ChannelsOrder
                Dim t = ProjectOBJ.Util.GetChannelName(ID)
                Dim itm = CType(.Add(t, Nothing, AddressOf ChannelItemClicked), System.Windows.Forms.ToolStripMenuItem)
                itm.Tag = "chn:" & ID
            Next
        End With
    End Sub

    Private Sub ChannelItemClicked(Sender As Object, e As EventArgs)
        Dim tmp As String = CType(Sender, System.Windows.Forms.ToolStripMenuItem).Tag
        ' The "chn:" prefix is cut off and the rest is passed as the channel ID. For example, Tag
        ' "chn:12" has length 6, so Right(tmp, 2) gives "12".
        TrackEditor.FocusChannel(Microsoft.VisualBasic.Right(tmp, Len(tmp) - 4))
    End Sub

    Private Sub SelectChannel(ChannelID As Long) Implements iMainFormKC.SelectChannel
        TrackEditor.FocusChannel(ChannelID)
    End Sub
    Private Sub Project_UpdateTracksView(Sender As Object)
        UpdateChannelsMenu()
        UpdateChannelTab(SelectedChannelID)
    End Sub

#End Region '/Channel events handling

#Region "Transport"


    Private Sub btnVolume_Click(sender As Object, e As EventArgs)
        tmrBtnVolIcon.Enabled = False
        Dim btn = CType(sender, ToolStripButton)
        Dim pnt As Point = mainBar.PointToScreen(New Point(btn.Bounds.Left, mainBar.Height))

        Dim frmtmp As New CommonForms.frmMainVolume
        frmtmp.frmMainObj = Me
        frmtmp.Left = pnt.X
        frmtmp.Top = pnt.Y
        frmtmp.Show(Me)
        ' The volume factor is scaled to the trackbar range, so 0.75 gives 75. PrevVol keeps this
        ' starting value.
        frmtmp.TrackBar1.Value = AudioEngine.AE_WDM.WDM_VolumeFactor * 100
        PrevVol = frmtmp.TrackBar1.Value
    End Sub

    Private Sub btnStartIdle_Click(sender As Object, e As EventArgs)
        ProjectOBJ.StartIdle()
        Debug.Print("Start Idle")
    End Sub

    Private Sub ibtnStart_Click(sender As Object, e As EventArgs)
        btnStart_Click(sender, e)
    End Sub

    Sub btnStart_Click(sender As Object, e As EventArgs)

        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsPlayingOrRecording Then
            ' While playing or recording, the start button acts by SpaceKeyBehaviour.
            ' ToggleActions stops when record-ready is enabled and pauses otherwise. Unknown
            ' values stop.
            Select Case GlobalSettings.MainWindow.SpaceKeyBehaviour
                Case GFSettings.MainWindowSettingsClass.SpaceKeyBehaviourENUM.PauseOnly
                    btnPause_Click(Me, Nothing)
                Case GFSettings.MainWindowSettingsClass.SpaceKeyBehaviourENUM.StopOnly
                    btnStop_Click(Me, Nothing)
                Case GFSettings.MainWindowSettingsClass.SpaceKeyBehaviourENUM.ToggleActions
                    If ProjectOBJ.Util.RecordReadyEnabled Then
                        btnStop_Click(Me, Nothing)
                    Else
                        btnPause_Click(Me, Nothing)
                    End If
                Case Else 'universal default
                    btnStop_Click(Me, Nothing)
            End Select
        Else
            ProjectOBJ.StartPlayback()
        End If

    End Sub

    Private Sub iMainFormKC_btnStop_Click(sender As Object, e As EventArgs) Implements iMainFormKC.btnStop_Click
        ' Recording always ends with a full stop. Otherwise JumpBackAfterPlayback selects the
        ' pause path, which calls StopPlayback(True).
        If ProjectOBJ.IsRecording Then
            btnStop_Click(sender, e)
        Else
            If ProjectOBJ.Settings.JumpBackAfterPlayback Then btnPause_Click(sender, e) Else btnStop_Click(sender, e)
        End If
    End Sub
    Private Sub btnStop_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Recording is ended first, then playback, then idle is re-evaluated. This sequence is the
        ' same as btnPause_Click except for the StopPlayback argument.
        mainBar.Enabled = False
        If ProjectOBJ.IsRecording Then ProjectOBJ.StopRecording()
        ProjectOBJ.StopPlayback(False)
        ProjectOBJ.StartStopIdleIfNecessary()
        mainBar.Enabled = True
    End Sub

    Private Sub btnPause_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        mainBar.Enabled = False
        If ProjectOBJ.IsRecording Then ProjectOBJ.StopRecording()
        ProjectOBJ.StopPlayback(True)
        ProjectOBJ.StartStopIdleIfNecessary()
        mainBar.Enabled = True
    End Sub

#End Region 'transport

#Region "Menu file"
    Private Sub mnuAbout_Click(sender As Object, e As EventArgs)
        Dim tpm = Logo.IsLogoCorrect
        frmEAMAbout.ShowDialog(Me)
    End Sub

    Sub mnuOpen_Click(sender As Object, e As EventArgs) Implements iMainFormKC.OpenProjectClick
        ' Only Cancel aborts; any other answer continues to the open dialog.
        Select Case SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True)
            Case MsgBoxResult.Cancel
                Exit Sub
        End Select
        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            LoadProject(OpenFileDialog1.FileName)
        End If
    End Sub


    Private Sub btnUndo_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' The flag is cleared before DoUndo and checked afterwards. UpdateClipTab runs here only
        ' if the flag is still False, so a refresh already made during the undo is not repeated.
        ClipPanel_UpdateCalled = False
        ProjectOBJ.Undo.DoUndo()
        If Not ClipPanel_UpdateCalled Then UpdateClipTab()
    End Sub

    Private Sub UndoClick() Implements iMainFormKC.UndoClick
        btnUndo_Click(Nothing, Nothing)
    End Sub

    Private Function btnSave_Click(sender As Object, e As EventArgs) As Boolean
        If ProjectOBJ Is Nothing Then Exit Function
        ' The save manager is given the current track editor before every save.
        Project.SaveFileManager.TrackEditor = TrackEditor
        If Not SaveFileManager.SaveProject(ProjectOBJ, False) Then
            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Error")
            Return False
        Else
            Return True
        End If
    End Function

    Private Function SaveProjectClick() As Boolean Implements iMainFormKC.SaveProjectClick
        Return btnSave_Click(Nothing, Nothing)
    End Function

    Private Sub NewToolStripMenuItem_Click(sender As Object, e As EventArgs)
        ' Only Cancel aborts creating a new project.
        Select Case SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True)
            Case MsgBoxResult.Cancel
                Exit Sub
        End Select

        ShowNewProjectWindow("")

    End Sub
    Private Sub mnuSaveAs_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Save As is refused while recording. During playback, playback is stopped before the
        ' dialog opens.
        If ProjectOBJ.IsPlayingOrRecording Then
            If ProjectOBJ.IsPlaying Then
                ProjectOBJ.StopPlayback(False)
            Else
                Exit Sub
            End If
        End If
        Dim frmtmp As New CommonForms.frmSaveAs
        frmtmp.Project = ProjectOBJ
        frmtmp.ShowDialog(Me)
    End Sub


#End Region 'File

#Region "Edition functions"

    Private Sub btnCut_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectClass.Clipboard.Copy(True, (TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Block))
    End Sub

    Private Sub SetTimeSignatureMenuItem_Click(sender As Object, e As EventArgs)
        ' The default answer is 4. Cancel returns an empty string and leaves the signature
        ' unchanged. Only the first entry of TimeSignatureList is changed, and it gets a new ID
        ' from IDCounter.
        Dim txt = InputBox("New time signature", , 4)
        If txt <> "" Then
            ProjectOBJ.TimeSignatureList.Item(0).Data(0) = txt
            ProjectOBJ.TimeSignatureList.Item(0).ID = CInt(ProjectOBJ.IDCounter)
        End If
    End Sub

    Private Sub SetTempoMenuItem_Click(sender As Object, e As EventArgs)
        Dim txt = InputBox("New tempo", , ProjectOBJ.AudioEngineOBJ.MidiClock.BPM)
        ' An empty answer, including Cancel, keeps the current BPM.
        If txt <> "" Then
            ProjectOBJ.AudioEngineOBJ.MidiClock.BPM() = txt
        End If
    End Sub

    Private Sub ibtnRecord_ButtonClick(sender As Object, e As EventArgs)
        btnRecord_ButtonClick(sender, e)
    End Sub
    ''' <summary>
    ''' Adds an audio channel, with its undo entry. Makes it the only selected channel and arms it
    ''' for recording, then tells the channel handler it was selected.
    ''' </summary>
    Private Sub pvAutoCreateRecordingChannel()
        Dim ID = mnuAddAudioChannel_Click(Nothing, Nothing)
        Dim Chn = ProjectOBJ.AudioChannel(ID)
        ProjectOBJ.Util.ClearChannelSelection()
        Chn.Selected = True
        Chn.Record = True
        ProjectOBJ.ChannelEventsHandler.handlerChannelSelected(Chn.ID)
    End Sub

    Sub btnRecord_ButtonClick(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsRecording Then
            btnStop_Click(Nothing, Nothing)
            Exit Sub
        End If
        'select an audio input if not selected yet and select an "I" track
        Dim EnableRecording = False 'if any channel is selected for record then start playing
        ' An armed audio channel counts only when it has an input device; InputDeviceID -1 does
        ' not enable recording. Any armed MIDI channel is enough.
        For Each a In ProjectOBJ.AudioChannels
            If a.Record And a.InputDeviceID <> -1 Then
                EnableRecording = True
                Exit For
            End If
        Next
        If EnableRecording = False Then
            For Each a In ProjectOBJ.MidiChannels
                If a.Record Then
                    EnableRecording = True
                    Exit For
                End If
            Next
        End If
        ' With single-input mode and nothing armed, a recording channel is created automatically.
        ' This happens only when no non-music AudioTrack exists yet; otherwise the help window is
        ' shown.
        If ProjectOBJ.Settings.MultipleInputs = False And EnableRecording = False Then
            Dim needTrack = True
            Dim atlist = False
            For Each chn In ProjectOBJ.AudioChannels
                If chn.IsMusicChannel = False AndAlso chn.Type = AudioChannelType.AudioTrack Then
                    atlist = True
                    Exit For
                End If
            Next
            If atlist = False Then
                pvAutoCreateRecordingChannel()
                EnableRecording = True
            End If
        End If

        If EnableRecording Then
            If ProjectOBJ.IsRecording Then
                btnStart_Click(Me, Nothing)
            Else
                ProjectOBJ.StartRecording()
                If RuntimeSettings.frmRecordHelpObj IsNot Nothing Then RuntimeSettings.frmRecordHelpObj.Close()
            End If
        Else
            ' Nothing is armed: beep, and open the record help window or bring the existing one to
            ' front instead of opening a second one.
            Beep()
            If RuntimeSettings.frmRecordHelpObj IsNot Nothing Then
                RuntimeSettings.frmRecordHelpObj.BringToFront()
            Else
                RuntimeSettings.frmRecordHelpObj = New CommonForms.frmRecordHelp
                RuntimeSettings.frmRecordHelpObj.Show(Me)
            End If

        End If
    End Sub

    Private Sub UpdateRecordButtonToolTip()
        'on record mode change change the button tooltip.
        Select Case ProjectOBJ.Settings.RecordMode
            Case Project_Settings.RecordModeENUM.Blend : btnRecord.ToolTipText = "Record (Blend)"
            Case Project_Settings.RecordModeENUM.Replace : btnRecord.ToolTipText = "Record (Replace)"
            Case Project_Settings.RecordModeENUM.ReplaceWzMute : btnRecord.ToolTipText = "Record (Replace with mute)"
        End Select
    End Sub

    Private Sub OverlapToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' The record mode is not changed while recording. The tooltip is still refreshed from the
        ' current mode.
        If ProjectOBJ.IsRecording = False Then ProjectOBJ.Settings.RecordMode = Project_Settings.RecordModeENUM.Blend
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsRecording = False Then ProjectOBJ.Settings.RecordMode = Project_Settings.RecordModeENUM.Replace
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInwithMuteToolStripMenuItem_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsRecording = False Then ProjectOBJ.Settings.RecordMode = Project_Settings.RecordModeENUM.ReplaceWzMute
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub mnuAlign1_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim mnu As ToolStripMenuItem = sender
        ' The menu item's Tag holds the alignment value. The dropdown handler is rerun so the
        ' check marks follow the new value.
        TrackEditor.AlignXValue = mnu.Tag
        btnAlign_DropDownOpening(Me, Nothing)
    End Sub

    Private Sub btnAlign_DropDownOpening(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If Not TrackEditor Is Nothing Then
            mnuAlignToClips.Checked = TrackEditor.AlignToClips
            For Each m In btnAlign.DropDownItems
                If TypeOf m Is ToolStripMenuItem Then
                    Dim mnu = CType(m, ToolStripMenuItem)
                    If mnu.Tag IsNot Nothing Then
                        ' Only items with a Tag take part. The tag is compared as a Double against
                        ' AlignXValue, and exactly one matching item ends up checked.
                        If CDbl(mnu.Tag) = TrackEditor.AlignXValue Then mnu.Checked = True Else mnu.Checked = False
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub mnuUndo_Click(sender As Object, e As EventArgs)
        ProjectOBJ.Undo.DoUndo()
    End Sub

    Private Sub mnuRedo_Click(sender As Object, e As EventArgs)
        ProjectOBJ.Undo.DoRedo()
    End Sub


    Private Sub mnuCut_Click(sender As Object, e As EventArgs)
        ProjectClass.Clipboard.Copy(True, (TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Block))
    End Sub

    Private Sub mnuCopy_Click(sender As Object, e As EventArgs)
        ProjectClass.Clipboard.Copy(False, (TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Block))
    End Sub

    Private Sub mnuPaste_Click(sender As Object, e As EventArgs)
        ' Passing a non-Nothing sender makes btnPaste_Click try the direct paste at the cursor
        ' first. mnuPasteAt_Click passes Nothing, so it always goes to the Paste At dialog.
        btnPaste_Click(New Object, Nothing)
    End Sub

    Private Sub mnuPasteAt_Click(sender As Object, e As EventArgs)
        btnPaste_Click(Nothing, Nothing)
    End Sub

    Private Sub mnuDelete_Click(sender As Object, e As EventArgs)
        TrackEditor.DeleteSelectedEvents(-1)
    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Seeks 5 cursor units back from the current position; btnForward_Click moves 5 forward.
        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position - 5)
    End Sub

    Private Sub btnForward_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + 5)
    End Sub

    Private Sub btnGoToEnd_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectOBJ.Seek(ProjectOBJ.Util.GetProjectLength)
    End Sub


    Private Sub ProjectChannelEvents_ChannelSoloMuteChanged()
        ' True when at least one channel is soloed; it drives the Clear Solo highlight.
        Dim changes = (ProjectOBJ.Util.SoloedChannelsCount(True) > 0)
        Dim mut = (ProjectOBJ.Util.MutedChannelsCount(True) > 0)

        If changes Then
            btnClearSolo.BackColor = Color.DarkSeaGreen
        Else
            btnClearSolo.BackColor = Color.Transparent
        End If

        If mut Then
            btnClearMute.BackColor = Color.Gold
        Else
            btnClearMute.BackColor = Color.Transparent
        End If
        ' The properties panel is refreshed only when the selected ID resolves to an audio
        ' channel.
        Dim C = ProjectOBJ.AudioChannel(SelectedChannelID)
        If C IsNot Nothing Then UpdateChannelTab_Properties(C)
    End Sub

#End Region 'edition funcs

#Region "Add channels"

    ''' <summary>
    ''' Wraps the new channel in a single-state undo group of type ChnList. SaveState runs after the
    ''' channel already exists, so the state describes the added channel.
    ''' </summary>
    Private Sub utilAddNewChannelUndo(NewChannelID As Long, UndoCaption As String)
        Dim grp As New UndoClass("add " & UndoCaption, NewChannelID, UndoStateTypeENUM.ChnList, UndoClass.InternalType.undo)
        Dim st As New ChannelAdded
        st.ChannelID = NewChannelID
        st.UndoType = UndoStateTypeENUM.ChnList
        st.SaveState(ProjectOBJ, NewChannelID)
        grp.States.Add(st)
        ProjectOBJ.Undo.AddUndo(grp)
    End Sub

    Private Function iMainFormKC_mnuAddRecordingChannel_Click(sender As Object) As Long Implements iMainFormKC.mnuAddRecordingChannel_Click
        Return mnuAddAudioChannel_Click(sender, Nothing)
    End Function

    Private Function mnuAddAudioChannel_Click(sender As Object, e As EventArgs) As Long
        Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewAudioTrack()
        utilAddNewChannelUndo(NewChannelID, "channel")
        Dim omr = TrackEditor.ScrollUp
        ' Every add path calls PutMainsAtLast after the undo entry is recorded, so the channel
        ' order is adjusted after the addition.
        ProjectOBJ.Edit.Track.PutMainsAtLast()
        Return NewChannelID
    End Function

    Private Sub mnuAddAuxiliar_Click(sender As Object, e As EventArgs)
        Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewAuxiliar()
        utilAddNewChannelUndo(NewChannelID, "auxiliar")
        Dim omr = TrackEditor.ScrollUp
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub

    Private Function iMainFormKC_mnuAddMusicChannel_Click(sender As Object) As Long Implements iMainFormKC.mnuAddMusicChannel_Click
        Return mnuAddMusicChannel_Click(sender, Nothing)
    End Function
    Private Function mnuAddMusicChannel_Click(sender As Object, e As EventArgs) As Long
        Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewMusicTrack()
        utilAddNewChannelUndo(NewChannelID, "music channel")
        Dim omr = TrackEditor.ScrollUp
        ProjectOBJ.Edit.Track.PutMainsAtLast()
        Return NewChannelID
    End Function

    Private Sub mnuAddSubGroup_Click(sender As Object, e As EventArgs)
        Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewSubGroup()
        utilAddNewChannelUndo(NewChannelID, "subgroup")
        Dim omr = TrackEditor.ScrollUp
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMain_Click(sender As Object, e As EventArgs)
        ' CanAddNewMainChannel gates this the same way it enables mnuAddMain in
        ' UpdateChannelsMenu.
        If ProjectOBJ.Audio.CanAddNewMainChannel() = False Then
            MsgBox("All outputs already have main faders assigned to them", MsgBoxStyle.OkOnly, "Easy audio mixer")
        Else
            Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewMain()
            utilAddNewChannelUndo(NewChannelID, "main")
            Dim omr = TrackEditor.ScrollUp
            ProjectOBJ.Edit.Track.PutMainsAtLast()
        End If

    End Sub

    Private Sub mnuAddMidiChannel_Click(sender As Object, e As EventArgs)
        Dim NewChannelID = ProjectOBJ.Edit.Track.AddNewMidiTrack()
        utilAddNewChannelUndo(NewChannelID, "midi")
        Dim omr = TrackEditor.ScrollUp
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub

#End Region 'Add channel

    Private Sub btnCopy_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectClass.Clipboard.Copy(False, (TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Block))
    End Sub

    Private Sub ibtnRewind_Click(sender As Object, e As EventArgs)
        btnRewind_Click(sender, e)
    End Sub

    Sub btnRewind_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectOBJ.Seek(0)
    End Sub


    Private Sub btnRedo_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ClipPanel_UpdateCalled = False
        ProjectOBJ.Undo.DoRedo()
        If Not ClipPanel_UpdateCalled Then UpdateClipTab()
    End Sub

    Private Sub RedoClick() Implements iMainFormKC.RedoClick
        btnRedo_Click(Nothing, Nothing)
    End Sub

    Sub btnPaste_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsPlayingOrRecording Then Beep() : Exit Sub
        ' Only a non-Nothing sender tries the quick paste. If PrepareToPaste returns False, or
        ' sender is Nothing, control falls through to the frmPasteAt dialog below.
        If sender IsNot Nothing Then
            If ProjectClass.Clipboard.PrepareToPaste(ProjectOBJ.FirstSelectedChannel) Then
                ProjectClass.Clipboard.PasteAt(ProjectOBJ.Cursor.Position, Me, False)
                ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)
                Exit Sub
            End If
        End If


        ' The dialog starts at the first selected channel, else the first channel in order. It
        ' stays -1 when the project has no channels.
        Dim StartChannelId = ProjectOBJ.FirstSelectedChannel
        If StartChannelId = -1 Then
            If ProjectOBJ.ChannelsOrder.Count > 0 Then StartChannelId = ProjectOBJ.ChannelsOrder(0)
        End If
        Dim frmtmp As New CommonForms.frmPasteAt
        frmtmp.StartChannelID = StartChannelId
        frmtmp.Project = ProjectOBJ
        frmtmp.ShowDialog(Me)
        ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)

    End Sub

    Private Sub ClearAllMute() Implements iMainFormKC.ClearAllMute
        btnClearMute_Click(Nothing, Nothing)
    End Sub

    Private Sub btnClearMute_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Audio and MIDI channels are both cleared, since either kind can be muted.
        For Each chn In ProjectOBJ.AudioChannels
            chn.Mute = False
        Next
        For Each chn In ProjectOBJ.MidiChannels
            chn.Mute = False
        Next
    End Sub

    Private Sub ClearAllSolo() Implements iMainFormKC.ClearAllSolo
        btnClearSolo_Click(Nothing, Nothing)
    End Sub

    Private Sub btnClearSolo_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        For Each chn In ProjectOBJ.AudioChannels
            chn.Solo = False
        Next
        For Each chn In ProjectOBJ.MidiChannels
            chn.Solo = False
        Next
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs)
        If Not TrackEditor Is Nothing Then
            ' Delete and Split reuse the track editor's key handler with a synthetic key, so they
            ' behave exactly like pressing Delete or S there.
            Dim ev = New KeyEventArgs(Keys.Delete)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, ev)
        End If
    End Sub


    Private Sub btnSplit_Click(sender As Object, e As EventArgs)
        If Not TrackEditor Is Nothing Then
            Dim ev = New KeyEventArgs(Keys.S)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, ev)
        End If
    End Sub

#End Region '/Edition funcs

    ''' <summary>
    ''' Records each clip's current gain together with its channel, one entry per event ID, in list
    ''' order.
    ''' </summary>
    Private Sub pvFill_StartGainList_UsingIDs(EventsIDs As List(Of Long), wList As List(Of SelectedClipsGain))
        For Each evid In EventsIDs
            Dim ChannelID As Long = 0
            Dim evn As WaveEventClass = ProjectOBJ.Util.FindEvent(evid, ChannelID, True)
            wList.Add(New SelectedClipsGain(evn.ID, ChannelID, evn.Gain))
        Next
    End Sub

    Private Sub TrackEditor_ClipGainShortCut()
        btnClipGain_Click(Me, Nothing)
    End Sub

End Class
