' Connects project events and toolbar and menu clicks to ProjectOBJ and the TrackEditor control.
' Project events such as recording start and stop, length, view, name and undo-list changes
' refresh the record button, tabs, channel menu, title and undo/redo controls. Transport actions
' go through btnStart_Click, btnStop_Click and btnPause_Click, which the keyboard and track-editor
' interface members also call. Most click handlers return early when ProjectOBJ is Nothing.
' Channel menu entries carry a "chn:<id>" tag that UpdateChannelsMenu writes and
' ChannelItemClicked parses back.
Imports CommonForms

Partial Public Class frmMain
    Implements Global.TrackEditor.iMainForm
    Implements iMainFormKC

    ''' <summary>
    ''' Shifts every event on the channel that starts at or after StartBeatN by Distance, and
    ''' returns True if at least one event was moved. The channel's event list is locked for the
    ''' whole loop and unlocked after it. A channel that is neither audio nor MIDI returns False and
    ''' nothing is moved.
    ''' </summary>
    Private Function util_MoveChannelEvents(ByVal ChannelID As Long, ByVal StartBeatN As Double, ByVal Distance As Double) As Boolean
        Dim obj As Object = ProjectOBJ.Channel(ChannelID)
        Dim Moved As Boolean = False
        If TypeOf obj Is Project.AudioChannel Then
            Dim AudioChn As Project.AudioChannel = CType(obj, Project.AudioChannel)
            AudioChn.AudioEngineEvents.LockEventList()
            For Each ev As AudioEngine.WaveEventClass In AudioChn.AudioEngineEvents.EventsList
                ' The comparison is inclusive: with StartBeatN = 8, an event at beat 8 moves and
                ' an event at beat 7.9 stays.
                If ev.BeatPos >= StartBeatN Then
                    ProjectOBJ.Edit.Events.MoveEvent(ev.ID, Distance, ChannelID, False)
                    Moved = True
                End If
            Next
            AudioChn.AudioEngineEvents.UnLockEventList()
            Return Moved

        ElseIf TypeOf obj Is Project.MidiChannel Then
            Dim MidiChn As Project.MidiChannel = CType(obj, Project.MidiChannel)
            MidiChn.AudioEngineEvents.LockEventList()
            For Each ev As AudioEngine.MidiEvent In MidiChn.AudioEngineEvents.MidiEvents
                If ev.BeatN >= StartBeatN Then
                    ProjectOBJ.Edit.Events.MoveEvent(ev.ID, Distance, ChannelID, False)
                    Moved = True
                End If
            Next
            MidiChn.AudioEngineEvents.UnLockEventList()
            Return Moved
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes the points in place rather than through Edit.Events. Returns True only if some point
    ''' from index 2 onward lay after StartBeatN. With fewer than three points the loop runs zero
    ''' times and the result is False.
    ''' </summary>
    Private Function util_MoveAutomationPoints(ByVal auto As AudioEngine.AutomationClass, ByVal StartBeatN As Double, ByVal Distance As Double) As Boolean
        Dim Moved As Boolean = False
        'Don't move the first 2 points
        For i As Integer = 2 To auto.Points.Count - 1
            Dim Point As AudioEngine.AutomationClass.AutomationPointClass = auto.Points(i)
            ' The test is strict, unlike the channel version. With StartBeatN = 4 and Distance =
            ' 2, a point at beat 4 stays and a point at beat 5 moves to 7.
            If Point.BeatN > StartBeatN Then
                Point.BeatN += Distance
                Moved = True
            End If
        Next
        Return Moved

    End Function

    Private Sub Project_evStartRecording(ByVal Cursor As Project.PlaybackCursor) Handles ProjectOBJ.evStartRecording
        ' Pink and red mark the record button while recording is active, and evStopRecording
        ' restores it.
        btnRecord.BackColor = Color.Pink
        btnRecord.ForeColor = Color.Red
    End Sub

    Private Sub Project_evStopRecording(ByVal Cursor As Project.PlaybackCursor) Handles ProjectOBJ.evStopRecording
        ' Restores the default look that the start-recording handler overrode.
        btnRecord.BackColor = Color.Transparent
        btnRecord.ForeColor = SystemColors.ControlText
    End Sub

    Private Sub Project_ProjectLengthChanged(ByVal Sender As Object) Handles ProjectOBJ.ProjectLengthChanged
        UpdateMusicTab()
        UpdateClipTab()
    End Sub

    ''' <summary>
    ''' Both tabs are refreshed for any channel, exactly as a project-length change does.
    ''' </summary>
    Private Sub Project_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long) Handles ProjectOBJ.UpdateEventsView
        UpdateMusicTab()
        UpdateClipTab()
    End Sub

    Private Sub Project_ChangedProjectName(ByVal Sender As Object) Handles ProjectOBJ.ChangedProjectName
        Me.Text = "Easy audio mixer - " & ProjectOBJ.DisplayName
    End Sub

    Private Sub TrackEditor_Editor_SelectionChanged() Handles TrackEditor.Editor_SelectionChanged
        UpdateMusicTab()
        ' UpdateClipTab returns True when the clip panel has something to show, and only then is
        ' the clip properties tab brought to the front. Any exception from switching tabs is
        ' swallowed, so a selection change never fails here.
        If UpdateClipTab() Then
            Try
                TabBottomPanel.SelectedTab = TabClipProperties
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub Project_DoBackup() Handles ProjectOBJ.DoBackup
        ' A backup passes True as the second argument, whereas btnSave_Click passes False.
        Project.SaveFileManager.SaveProject(ProjectOBJ, True)
    End Sub

    Private Sub Project_UpdateUndoRedoList() Handles ProjectOBJ.UpdateUndoRedoList
        'Button
        Dim str As String = ProjectOBJ.Undo.UndoCaption
        ' An empty caption means there is nothing to undo: the button and menu item are disabled
        ' and show the bare label. Otherwise the caption is appended, so "Move clip" gives "Undo
        ' Move clip". The redo half below follows the same rule.
        If str = "" Then
            btnUndo.Enabled = False
            btnUndo.Text = "Undo"
            mnuUndo.Enabled = False
            mnuUndo.Text = "Undo"
        Else
            btnUndo.Enabled = True
            btnUndo.Text = "Undo " & str
            mnuUndo.Enabled = True
            mnuUndo.Text = "Undo " & str
        End If

        str = ProjectOBJ.Undo.RedoCaption
        If str = "" Then
            btnRedo.Enabled = False
            btnRedo.Text = "Redo"
            mnuRedo.Enabled = False
            mnuRedo.Text = "Redo"
        Else
            btnRedo.Enabled = True
            btnRedo.Text = "Redo " & str
            mnuRedo.Enabled = True
            mnuRedo.Text = "Redo " & str
        End If
    End Sub

    Private Sub UpdateChannelsMenu()
        Dim SelectedItems As New Collection

        ' If no "mnuAddMain" item exists, items(0) throws on the empty array, and the Try swallows
        ' that so the rebuild still runs.
        Try
            Dim items() As ToolStripItem = ChannelToolStripMenuItem.DropDownItems.Find("mnuAddMain", True)
            items(0).Enabled = ProjectOBJ.Audio.CanAddNewMainChannel
        Catch ex As Exception

        End Try

        'Remove old menu items
        Dim obj As Object
        ' Items are collected first and removed in a second loop, because removing them while
        ' enumerating DropDownItems would invalidate the enumerator.
        For Each obj In ChannelToolStripMenuItem.DropDownItems
            ' Only entries tagged "chn:" are treated as channel entries, so fixed menu items
            ' without such a tag survive the rebuild.
            If TypeOf obj Is ToolStripMenuItem AndAlso obj.Tag IsNot Nothing AndAlso Strings.Left(CStr(obj.Tag), 4) = "chn:" Then
                SelectedItems.Add(obj)
            End If
        Next
        For Each obj In SelectedItems
            ChannelToolStripMenuItem.DropDownItems.Remove(obj)
        Next

        'Add new menu items
        For Each ChnID As Long In ProjectOBJ.ChannelsOrder
            Dim Caption As String = ProjectOBJ.Util.GetChannelName(ChnID)
            Dim mnu As ToolStripMenuItem = ChannelToolStripMenuItem.DropDownItems.Add(Caption, Nothing, AddressOf ChannelItemClicked)
            ' The tag for channel 12 is "chn:12", and ChannelItemClicked strips the prefix from
            ' it.
            mnu.Tag = "chn:" & CStr(ChnID)
        Next
    End Sub

    Private Sub ChannelItemClicked(ByVal Sender As Object, ByVal e As EventArgs)
        Dim tag As String = CStr(CType(Sender, ToolStripMenuItem).Tag)
        ' Drops the four-character prefix: "chn:12" has length 6, so Right(tag, 2) gives "12" and
        ' the channel ID is 12.
        Dim ChannelID As Long = CLng(Strings.Right(tag, Len(tag) - 4))
        TrackEditor.FocusChannel(ChannelID)
    End Sub

    Private Sub SelectChannel(ByVal ChannelID As Long) Implements iMainFormKC.SelectChannel
        TrackEditor.FocusChannel(ChannelID)
    End Sub


    Private Sub Project_UpdateTracksView(ByVal Sender As Object) Handles ProjectOBJ.UpdateTracksView
        UpdateChannelsMenu()
        ' A tracks-view change can add, remove or rename channels, so both the channel menu and
        ' the channel tab are rebuilt.
        UpdateChannelTab(SelectedChannelID)
    End Sub


    Private Sub btnVolume_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        tmrBtnVolIcon.Enabled = False

        Dim b As ToolStripButton = CType(sender, ToolStripButton)
        ' Converts the button's left edge at the bottom of mainBar to screen coordinates, so the
        ' volume form opens directly under the button.
        Dim pt As Point = Me.mainBar.PointToScreen(New Point(b.Bounds.Left, Me.mainBar.Height))
        Dim frm As New CommonForms.frmMainVolume
        frm.frmMainObj = Me
        frm.Left = pt.X
        frm.Top = pt.Y
        frm.Show(Me)
        ' The slider is set after Show and scaled by 100, so a factor of 0.75 shows 75. PrevVol
        ' keeps this starting value.
        frm.TrackBar1.Value = CInt(AudioEngine.AE_WDM.WDM_VolumeFactor * 100)
        PrevVol = frm.TrackBar1.Value

    End Sub

    Private Sub btnStartIdle_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ProjectOBJ.StartIdle()
    End Sub

    Private Sub ibtnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        btnStart_Click(sender, e)
    End Sub


    Public Sub btnStart_Click(ByVal sender As Object, ByVal e As EventArgs) Implements iMainFormKC.btnStart_Click, Global.TrackEditor.iMainForm.btnStart_Click
        ' The button toggles. While playing or recording, SpaceKeyBehaviour chooses between
        ' pausing and stopping, and any unknown setting value stops. Otherwise playback starts.
        If ProjectOBJ Is Nothing Then Exit Sub

        If ProjectOBJ.IsPlayingOrRecording Then 'Pause
            Select Case GlobalDefinitions.GlobalSettings.MainWindow.SpaceKeyBehaviour
                Case 0 'Pause
                    btnPause_Click(Me, Nothing)

                Case 1 'Stop
                    btnStop_Click(Me, Nothing)

                Case 2
                    If ProjectOBJ.Util.RecordReadyEnabled Then  'Stop 
                        btnStop_Click(Me, Nothing)
                    Else 'Pause
                        btnPause_Click(Me, Nothing)
                    End If

                Case Else 'Stop
                    btnStop_Click(Me, Nothing)
            End Select

        Else 'Start play
            ProjectOBJ.StartPlayback()
        End If
    End Sub

    Private Sub btnStopKC_Click(ByVal sender As Object, ByVal e As EventArgs) Implements iMainFormKC.btnStop_Click
        ' A recording is always fully stopped. During playback, the JumpBackAfterPlayback setting
        ' sends the call through the pause path instead of the stop path.
        If ProjectOBJ.IsRecording Then
            btnStop_Click(sender, e)
        Else
            If ProjectOBJ.Settings.JumpBackAfterPlayback Then
                btnPause_Click(sender, e)
            Else
                btnStop_Click(sender, e)
            End If
        End If
    End Sub
    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' StopPlayback stops recording before playback, with the toolbar disabled until both are
        ' done. Stop and pause differ only in the argument to StopPlayback.
        mainBar.Enabled = False
        ProjectOBJ.StopPlayback(False)
        ProjectOBJ.StartStopIdleIfNecessary()
        mainBar.Enabled = True
    End Sub

    Private Sub btnPause_Click(ByVal sender As Object, ByVal e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        mainBar.Enabled = False
        ProjectOBJ.StopPlayback(True)
        ProjectOBJ.StartStopIdleIfNecessary()
        mainBar.Enabled = True
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        My.Forms.frmEAMAbout.ShowDialog(Me)
    End Sub
    Public Sub mnuOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Cancel in the save-changes prompt aborts the open, and any other answer goes on to the
        ' file dialog.
        If Project.SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then Exit Sub

        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            LoadProject(OpenFileDialog1.FileName)
        End If
    End Sub
    Private Sub btnUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' The flag is cleared before undoing, and the clip tab is refreshed afterwards only if
        ' nothing during DoUndo set it, which avoids a second refresh.
        ClipPanel_UpdateCalled = False
        ProjectOBJ.Undo.DoUndo()
        If Not ClipPanel_UpdateCalled Then UpdateClipTab()
    End Sub
    Private Sub UndoClick() Implements iMainFormKC.UndoClick
        btnUndo_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Returns False when no project is loaded (Exit Function leaves the default False) or when the
    ''' save fails after the message box. Returns True on success. SaveFileManager receives the
    ''' TrackEditor before saving.
    ''' </summary>
    Private Function btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
        If ProjectOBJ Is Nothing Then Exit Function
        Project.SaveFileManager.TrackEditor = TrackEditor

        If Not Project.SaveFileManager.SaveProject(ProjectOBJ, False) Then
            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Error")
            Return False
        End If
        Return True
    End Function
    Private Function SaveProjectClick() As Boolean Implements iMainFormKC.SaveProjectClick
        Return btnSave_Click(Nothing, Nothing)
    End Function

    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' As with opening, Cancel in the save-changes prompt keeps the current project.
        If Project.SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then Exit Sub
        ShowNewProjectWindow("")
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Playback is stopped before the Save As dialog opens. While recording
        ' (playing-or-recording but not playing), the command does nothing.
        If ProjectOBJ.IsPlayingOrRecording Then
            If ProjectOBJ.IsPlaying Then
                ProjectOBJ.StopPlayback(False)
            Else
                Exit Sub
            End If
        End If
        Dim frm As New frmSaveAs
        frm.Project = ProjectOBJ
        frm.ShowDialog(Me)
    End Sub

    Private Sub btnCut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Passes True as the first Copy argument, and whether the editor is in Brush mode as the
        ' second. mnuCut_Click makes the same call.
        Project.ProjectClass.Clipboard.Copy(True, TrackEditor.Mode = Global.TrackEditor.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub
    Private Sub SetTimeSignatureMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim str As String = InputBox("New time signature", , "4")
        ' An empty or non-numeric answer, which includes Cancel, leaves the signature unchanged.
        ' Only the first entry in the list is changed, and it gets a fresh ID from IDCounter.
        If IsNumeric(str) Then
            ProjectOBJ.TimeSignatureList.Item(0).Data(0) = CInt(str)
            ProjectOBJ.TimeSignatureList.Item(0).ID = CInt(ProjectOBJ.IDCounter)
        End If
    End Sub

    Private Sub SetTempoMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Current BPM is offered as the default; an empty or non-numeric answer keeps it.
        Dim str As String = InputBox("New tempo", , CStr(ProjectOBJ.AudioEngineOBJ.MidiClock.BPM))
        If IsNumeric(str) Then
            ' CDbl accepts fractional tempos, so "120.5" sets 120.5 BPM.
            ProjectOBJ.AudioEngineOBJ.MidiClock.BPM = CDbl(str)
        End If
    End Sub
    Private Sub ibtnRecord_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        btnRecord_ButtonClick(sender, e)
    End Sub
    Private Sub pvAutoCreateRecordingChannel()
        ' The add-channel menu handler returns the new channel's ID. The new channel then becomes
        ' the only selected channel, is armed for recording, and the selection handler is
        ' notified.
        Dim ChnID As Long = mnuAddAudioChannel_Click(Nothing, Nothing)
        Dim Chn As Project.AudioChannel = ProjectOBJ.AudioChannel(ChnID)
        ProjectOBJ.Util.ClearChannelSelection()
        Chn.Selected = True
        Chn.Record = True
        ProjectOBJ.ChannelEventsHandler.handlerChannelSelected(Chn.ID)
    End Sub
    Public Sub btnRecord_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Implements iMainFormKC.btnRecord_ButtonClick, Global.TrackEditor.iMainForm.btnRecord_ButtonClick
        If ProjectOBJ Is Nothing Then Exit Sub

        ' Pressing record during a recording acts as stop.
        If ProjectOBJ.IsRecording Then
            btnStop_Click(Nothing, Nothing)
            Exit Sub
        End If


        Dim FoundRecordingChn As Boolean = False

        For Each achn As Project.AudioChannel In ProjectOBJ.AudioChannels
            ' An armed audio channel counts only if it has an input device (InputDeviceID is not
            ' -1). Any armed MIDI channel counts.
            If achn.Record And achn.InputDeviceID <> -1 Then
                FoundRecordingChn = True
                Exit For
            End If
        Next

        If Not FoundRecordingChn Then
            For Each mchn As Project.MidiChannel In ProjectOBJ.MidiChannels
                If mchn.Record Then
                    FoundRecordingChn = True
                    Exit For
                End If
            Next
        End If

        ' Auto-creation happens only with MultipleInputs off, no armed channel, and no non-music
        ' audio channel of Input type. For example, a project holding only music channels gets a
        ' new armed channel. A project with an unarmed input channel falls through to the beep
        ' branch instead.
        If Not ProjectOBJ.Settings.MultipleInputs And Not FoundRecordingChn Then
            Dim HasSingleInputChn As Boolean = False
            For Each achn As Project.AudioChannel In ProjectOBJ.AudioChannels
                If Not achn.IsMusicChannel AndAlso achn.Type = Project.AudioChannel.AudioChannelType.Input Then
                    HasSingleInputChn = True
                    Exit For
                End If
            Next
            If Not HasSingleInputChn Then
                pvAutoCreateRecordingChannel()
                FoundRecordingChn = True
            End If
        End If

        If FoundRecordingChn Then 'At least 1 recording channel 
            If ProjectOBJ.IsRecording Then 'Pause
                btnStart_Click(Me, Nothing)

            Else 'Start record
                ' A successful start closes the recording help window if it is open.
                ProjectOBJ.StartRecording()
                If GlobalDefinitions.RuntimeSettings.frmRecordHelpObj IsNot Nothing Then GlobalDefinitions.RuntimeSettings.frmRecordHelpObj.Close()
            End If

        Else 'No recording channel
            ' With nothing to record from, the user hears a beep and sees the help window. An
            ' existing window is raised rather than a second one opened.
            Beep()
            If GlobalDefinitions.RuntimeSettings.frmRecordHelpObj IsNot Nothing Then
                GlobalDefinitions.RuntimeSettings.frmRecordHelpObj.BringToFront()
            Else
                GlobalDefinitions.RuntimeSettings.frmRecordHelpObj = New frmRecordHelp
                GlobalDefinitions.RuntimeSettings.frmRecordHelpObj.Show(Me)
            End If
        End If
    End Sub
    Private Sub UpdateRecordButtonToolTip()
        ' Mode values outside these three cases leave the tooltip unchanged.
        Select Case ProjectOBJ.Settings.RecordMode
            Case Project.Project_Settings.RecordModeENUM.Overlap
                btnRecord.ToolTipText = "Record (Blend)"

            Case Project.Project_Settings.RecordModeENUM.PunchIn
                btnRecord.ToolTipText = "Record (Replace)"

            Case Project.Project_Settings.RecordModeENUM.PunchInWithMute
                btnRecord.ToolTipText = "Record (Replace with mute)"
        End Select

    End Sub
    Private Sub OverlapToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        ' The mode cannot change while recording, but the tooltip is still refreshed from the
        ' current mode.
        If Not ProjectOBJ.IsRecording Then ProjectOBJ.Settings.RecordMode = Project.Project_Settings.RecordModeENUM.Overlap
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        If Not ProjectOBJ.IsRecording Then ProjectOBJ.Settings.RecordMode = CType(Project.Project_Settings.RecordModeENUM.PunchIn, Project.Project_Settings.RecordModeENUM)
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub PunchInwithMuteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        If Not ProjectOBJ.IsRecording Then ProjectOBJ.Settings.RecordMode = CType(Project.Project_Settings.RecordModeENUM.PunchInWithMute, Project.Project_Settings.RecordModeENUM)
        UpdateRecordButtonToolTip()
    End Sub

    Private Sub mnuAlign1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        Dim mnu As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        ' Each alignment menu item holds its grid value as a numeric Tag. After it is stored, the
        ' drop-down refresh is reused to move the check mark.
        TrackEditor.AlignXValue = CDbl(mnu.Tag)
        btnAlign_DropDownOpening(Me, Nothing)
    End Sub

    Private Sub btnAlign_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        If TrackEditor IsNot Nothing Then
            mnuAlignToClips.Checked = TrackEditor.AlignToClips

            ' Checks the item whose Tag equals AlignXValue and unchecks the other tagged items.
            ' Untagged items such as mnuAlignToClips are handled separately above.
            For Each obj As Object In btnAlign.DropDownItems
                If TypeOf obj Is ToolStripMenuItem Then
                    Dim dtm As ToolStripMenuItem = CType(obj, ToolStripMenuItem)
                    If dtm.Tag IsNot Nothing Then
                        If CDbl(dtm.Tag) = TrackEditor.AlignXValue Then
                            dtm.Checked = True
                        Else
                            dtm.Checked = False
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Unlike btnUndo_Click, this calls DoUndo without the clip-tab refresh check.
        ProjectOBJ.Undo.DoUndo()
    End Sub

    Private Sub mnuRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ProjectOBJ.Undo.DoRedo()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Project.ProjectClass.Clipboard.Copy(True, TrackEditor.Mode = Global.TrackEditor.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
    End Sub

End Class
