' Connects the main form to the project for video, for the bottom tab panel and for per-channel
' events. Menu handlers such as add or remove video, VST setup and the keyboard controller window
' check ProjectOBJ first, then act through ProjectOBJ's Video, Edit, Undo and event-raising
' members. Removing a video saves undo states before changing anything, so one undo entry can
' restore both the video and any audio channel removed with it. When ProjectOBJ reports a channel
' added or removed, the form subscribes to or unsubscribes from that channel's update events.
' Selecting a channel refreshes the Channel tab through UpdateChannelTab, which then raises
' BottomPanelUpdateFinished.
Imports TrackEditor
Imports BriteRel
Imports GlobalDefinitions
Imports GlobalDefinitions.GlobalSettings
Imports Project

Partial Public Class frmMain
    Implements iMainForm, iMainFormKC

    Public Sub mnuAddVideo_Click(sender As Object, e As EventArgs)

        ' Both dialog paths below read the current video through ProjectOBJ, so without a project
        ' the handler warns and stops.
        If ProjectOBJ Is Nothing Then
            MsgBox("Please create or load" & vbCrLf & "a project to a add a video file", MsgBoxStyle.Exclamation, "Add video")
            Exit Sub
        End If
        If ProjectOBJ.Video.VideoFile <> "" Then
            If MsgBox("This will replace the current video file" & vbCrLf &
                      "Continue ?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Add video") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        Dim wFilename As String
        Dim wAudioOnly As Boolean
        Dim DialogResult As DialogResult

        ' There are two ways to pick the file. When WMF is enabled and ready, an OpenFileDialog
        ' picks the file and frmAddVideoFileWMF is then loaded with it. Otherwise frmAddVideoFile
        ' picks the file itself.
        If GlobalSettings.Engine.useWMFifAvailable AndAlso RuntimeSettings.wmfObj.ReadyToUse(True) Then
            Dim AddVideoOBJ As New CommonForms.frmAddVideoFileWMF
            Dim OpenFile As New OpenFileDialog
            OpenFile.CheckFileExists = True
            OpenFile.Multiselect = False
            OpenFile.Title = "Open video file..."
            OpenFile.Filter = "Video Files|*.avi;*.mp4;*.mov;*.mpeg;*.wmv;*.3gp;*.flv|All files|*.*"
            If OpenFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                AddVideoOBJ.LoadFile(OpenFile.FileNames(0))
                AddVideoOBJ.ShowDialog(Me)
                wAudioOnly = AddVideoOBJ.chkAudioOnly.Checked
                wFilename = AddVideoOBJ.SelectedFile
            Else
                ' If the file dialog is cancelled, the WMF form is never shown and nothing
                ' changes.
                Exit Sub
            End If

            DialogResult = AddVideoOBJ.DialogResult

        Else
            Dim AddVideoOBJ As New CommonForms.frmAddVideoFile
            AddVideoOBJ.ShowDialog(Me)
            DialogResult = AddVideoOBJ.DialogResult
            wFilename = AddVideoOBJ.SelectedVideoFile
            wAudioOnly = AddVideoOBJ.chkAudioOnly.Checked
        End If
        ' Only an OK result from whichever add-video form was shown passes the chosen file and the
        ' audio-only flag on to the project.
        If DialogResult = Windows.Forms.DialogResult.OK Then
            ProjectOBJ.Util.AddVideoFile(wFilename, wAudioOnly, Me)
        End If
    End Sub

    Private Sub mnuRemoveVideo_Click(sender As Object, e As EventArgs)
        ' The handler exits quietly when there is no project or no video file is set.
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim RemoveAudioChannel As Boolean = False
        If ProjectOBJ.Video.VideoFile <> "" Then
            If MsgBox("Remove video's audio channel too ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Remove video") = MsgBoxResult.Yes Then
                RemoveAudioChannel = True
            End If
        Else
            Exit Sub
        End If

        Dim wUndo As New UndoClass("remove video", 0, BriteRel.UndoStateTypeENUM.Video, UndoClass.InternalType.None)
        Dim wVideoChange As New UndoState.VideoChange
        Dim wChannelOrder As New UndoState.ChannelOrder
        ' Channel order is captured before any channel is removed, so undo can put a restored
        ' channel back in its old position.
        wChannelOrder.SaveState(ProjectOBJ, 0)
        Dim CahnnelRemoved As UndoState.ChannelRemoved
        If RemoveAudioChannel Then
            For Each wChn In ProjectOBJ.AudioChannels
                ' Only the first channel flagged as video audio is removed, and Exit For leaves
                ' the loop right after the collection has been modified.
                If wChn.IsVideoAudio Then
                    CahnnelRemoved = New UndoState.ChannelRemoved
                    CahnnelRemoved.SaveState(ProjectOBJ, wChn.ID)
                    ProjectOBJ.Edit.Track.RemoveChannel(wChn.ID)
                    Exit For
                End If
            Next
            ProjectOBJ.RaiseEvent_UpdateTracksView(Me)
        End If

        ' The video state is saved before RemoveVideo runs, so the undo entry holds the state from
        ' before the removal.
        wVideoChange.SaveState(ProjectOBJ, 0)

        ProjectOBJ.Video.RemoveVideo()

        ' CahnnelRemoved is set only when a video-audio channel was actually removed. Only in that
        ' case are the channel and order states added, ahead of the video state.
        If CahnnelRemoved IsNot Nothing Then
            wUndo.States.Add(CahnnelRemoved)
            wUndo.States.Add(wChannelOrder)
        End If

        wUndo.States.Add(wVideoChange)

        ProjectOBJ.Undo.AddUndo(wUndo)
    End Sub

    Private Sub mnuVideo_DropDownOpening(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' The check marks are synced from the project and the track editor each time the menu
        ' opens, not kept in step elsewhere.
        mnuVideoView_Snapshotbar.Checked = ProjectOBJ.Video.ShowVideoBar
        If TrackEditor IsNot Nothing Then mnuVideoView_Video.Checked = TrackEditor.IsVideoVisible

    End Sub

    Private Sub mnuVideoView_Snapshotbar_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectOBJ.Video.ShowVideoBar = Not ProjectOBJ.Video.ShowVideoBar
    End Sub

    Private Sub mnuVideoView_Video_Click(sender As Object, e As EventArgs)
        If TrackEditor Is Nothing Then Exit Sub
        If ProjectOBJ Is Nothing Then Exit Sub
        If TrackEditor.IsVideoVisible Then
            ' The window is not shown or hidden directly. A message is sent through the project's
            ' video event, and whoever listens to that event does the work.
            ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project.Project_VideoInfo.MessagesEnum.VideoCloseWindow, Nothing)
        Else
            ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project.Project_VideoInfo.MessagesEnum.VideoShowWindow, Nothing)
        End If
    End Sub

    Private Sub ScaleToDPI()
        ' At the baseline 96 DPI the designer sizes already apply, so nothing is rescaled.
        If DPI.GetDpiX = 96 Then Exit Sub 'No reason to scale

        Me.lblPosition.Width = DPI.ScaleX(lblPosition.Width)
        Me.lblPosition.Height = DPI.ScaleY(lblPosition.Height)
        For Each wObj In mainBar.Items
            If TypeOf wObj Is ToolStripItem Then
                With CType(wObj, ToolStripItem)
                    If .Image IsNot Nothing Then
                        Dim newImage As System.Drawing.Bitmap
                        ' A new Bitmap is built from the old image at the scaled size and replaces
                        ' it. Only top-level mainBar items are handled here.
                        newImage = New System.Drawing.Bitmap(.Image, DPI.ScaleX(.Image.Width), DPI.ScaleY(.Image.Height))
                        .Image = newImage
                    End If
                End With
            End If

        Next
        For Each MenuItem In MenuStrip1.Items
            If TypeOf MenuItem Is ToolStripMenuItem Then
                With CType(MenuItem, ToolStripMenuItem)
                    ' Only the first level of each menu's drop-down items is rescaled. Images in
                    ' deeper submenus keep their size.
                    For Each subMenuItem In .DropDownItems
                        If TypeOf subMenuItem Is ToolStripMenuItem Then
                            With CType(subMenuItem, ToolStripMenuItem)
                                If .Image IsNot Nothing Then
                                    Dim newImage As System.Drawing.Bitmap
                                    newImage = New System.Drawing.Bitmap(.Image, DPI.ScaleX(.Image.Width), DPI.ScaleY(.Image.Height))
                                    .Image = newImage
                                End If
                            End With
                        End If
                    Next
                End With
            End If

        Next
        With Me.btnRecReady
            If .ImageScaled IsNot Nothing Then
                ' The record button stores its image size in separate properties, so those are
                ' scaled instead of its image.
                .ImageWidth = DPI.ScaleX(.ImageWidth)
                .ImageHeight = DPI.ScaleY(.ImageHeight)
            End If
        End With
        Me.ImageContainer1.ResizeToDPI()
        UtilControls.UpdateListViewByDPI(MusicEventsView1)
    End Sub

    Public Sub AddAudioFile(File As AudioEngine.AudioFileInfo, musicChannel As Project.AudioChannel, wBeatPos As Double, MoveEvents As Boolean) Implements iMainForm.pvAddAudioFile, iMainFormKC.pvAddAudioFile
        ' Forwards both interfaces' pvAddAudioFile to the form's own pvAddAudioFile, so callers
        ' that hold only the interface can add audio.
        pvAddAudioFile(File, musicChannel, wBeatPos, MoveEvents)
    End Sub

    Public Function Create_frmAddAudioFile() As ifrmAddAudioFile Implements iMainForm.Create_frmAddAudioFile, iMainFormKC.Create_frmAddAudioFile
        ' Lets interface callers get an add-audio dialog without referencing CommonForms
        ' themselves.
        Return New CommonForms.frmAddAudioFile
    End Function
    Private Sub TabControl1_MouseUp(sender As Object, e As MouseEventArgs)
        ' A mouse-up within the top 20 logical pixels, scaled for DPI, counts as a click on the
        ' tab headers. That click restores the bottom panel when it is hidden.
        If e.Y < DPI.ScaleY(20) Then
            If Panel1IsHidden Then
                btnBottonPanelVisible_CLICK()
            End If

        End If

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' The tab at index 2 acts as a button. Selecting it switches back to tab 1 and starts the
        ' add-music-file action.
        If TabBottomPanel.SelectedIndex = 2 Then
            TabBottomPanel.SelectedIndex = 1
            btnChnTAB_AddMusicFile_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Project_AskForDefaultInput(ChannelID As Long) Handles ProjectOBJ.AskForDefaultInput
        ' ChannelID is not used. The default-input check always runs the same way.
        CheckDefaultInput()
    End Sub

    Private Sub mnuKeyboardController_Click(sender As Object, e As EventArgs)
        ' Only one keyboard controller window is kept. A new one is created only when none exists
        ' or the previous one has been disposed.
        If frmKeyboardControllerOBJ IsNot Nothing AndAlso
           Not frmKeyboardControllerOBJ.IsDisposed Then Exit Sub

        frmKeyboardControllerOBJ = New frmKeyboardController
        frmKeyboardControllerOBJ.Project = ProjectOBJ
        frmKeyboardControllerOBJ.MainFormOBJ = Me
        frmKeyboardControllerOBJ.Show(Me)

    End Sub

    Private Sub SetGraphicalSettings()
        ' The first column fills the list's client width, minus 28 logical pixels scaled for DPI.
        FxCheckedListBox.Columns(0).Width = FxCheckedListBox.ClientRectangle.Width - DPI.ScaleX(28)
        Dim wColor As Color = GetTabBackgroundColorClass.GetTabBackColor(TabBottomPanel.Handle)
        ' Tab pages and panels get the tab control's own background colour shifted by -10, -10, -7
        ' on R, G and B, applied the same way to each.
        wColor = GlobalDefinitions.Util.AddRGB(wColor, -10, -10, -7)
        Me.TabPageChannel.BackColor = wColor
        TabPageMusic.BackColor = wColor
        TabClipProperties.BackColor = wColor
        TabAddMusic.BackColor = wColor
        Panel_ChannelPropertes.BackColor = wColor
        trkClipGain.BackColor = wColor
        GfEffectPanel8.SetButtonVisibility(0, False)
        GfEffectPanel8.SetButtonVisibility(1, False)
        GfEffectPanel8.SetButtonVisibility(2, False)
    End Sub

    Private Sub ScanVSTEvents_ScanEffect(DllName As String) Handles ScanVSTEvents.ScanEffect
        iSplash.ChangeStatus("Scanning: " & DllName)
    End Sub

    Private Sub mnuVSTPlugins_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        ' Playback or recording is stopped before the VST setup dialog opens modally.
        If ProjectOBJ.IsPlayingOrRecording Then ProjectOBJ.StopPlayback(True)

        Dim Managers As New frmVSTSetup
        Managers.ShowDialog(Me)
    End Sub

    Dim frmSnapStatus As frmSnapshotStatus

    Private Sub ProjectOBJ_GeneratingSnapshot(SenderCode As Integer, CurSample As Integer, TotalSamples As Integer) Handles ProjectOBJ.GeneratingSnapshot
        ' The pair -1, -1 signals that snapshot generation has ended. Any other values are
        ' progress updates.
        If CurSample = -1 And TotalSamples = -1 Then
            'Operation terminated
            If frmSnapStatus IsNot Nothing Then
                frmSnapStatus.Close()
                Try
                    frmSnapStatus.Dispose()
                Catch ex As Exception

                End Try
                frmSnapStatus = Nothing
            End If
        Else
            If frmSnapStatus Is Nothing Then
                ' The status window is created on the first progress call and reused until the end
                ' signal disposes it and sets it back to Nothing.
                frmSnapStatus = New frmSnapshotStatus
                frmSnapStatus.Show(Me)
            End If
            If frmSnapStatus.ProgressBar1.Maximum <> TotalSamples Then
                frmSnapStatus.ProgressBar1.Maximum = TotalSamples
            End If
            Try
                ' Setting Value outside the progress bar's 0..Maximum range throws
                ' ArgumentOutOfRangeException, which this Try swallows.
                frmSnapStatus.ProgressBar1.Value = CurSample
            Catch ex As Exception

            End Try
            ' Lets the form repaint and handle pending messages between progress calls.
            Application.DoEvents()
        End If
    End Sub

    Private Sub frmMain_Leave(sender As Object, e As EventArgs)

    End Sub

    Private Sub DivBy0ToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim t As Integer = 1
        Dim x As Integer
        ' x is never assigned, so it is 0. Integer / is floating-point division, giving Infinity,
        ' and converting that back to Integer throws OverflowException.
        t = t / x
    End Sub

    Private Sub txtDebug_TextChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub btnLoadAutoTuner_Click(sender As Object, e As EventArgs)
        Dim AutoTuner As New frmAutoTuner
        AutoTuner.Show(Me)
    End Sub

#Region "Channel Tab"
    Private Event BottomPanelUpdateFinished As iMainFormKC.BottomPanelUpdate_FinishedEventHandler Implements iMainFormKC.BottomPanelUpdate_Finished

    Private WithEvents ProjectChannelEvents As Project_ChannelEventsHandler

    Public Sub UpdateChannelTab(ChannelID As Long)
        Dim wChn As Project.AudioChannel
        ' wChn stays Nothing when there is no project, so the Else branch also covers "no
        ' project".
        If ProjectOBJ IsNot Nothing Then wChn = ProjectOBJ.AudioChannel(ChannelID)
        If wChn IsNot Nothing Then
            Panel_ChannelPropertes.Enabled = True
            UpdateChannelTab_Properties(wChn)
            UpdateChannelTab_Title(wChn)
            UpdateChannelTab_EffectTemplate(wChn)
            EAM_UpdateQuickEffects_Panel(wChn)
            EAM_EQ_Setting(wChn)
            EAM_NoiseGate_Setting(wChn)
            ' Raised only after every sub-panel has been refreshed for the channel.
            RaiseEvent BottomPanelUpdateFinished()
        Else
            ' With no channel, the volume shows -60, the name is cleared and the properties panel
            ' is disabled.
            Me.CtrlVolume.Value = -60
            lblChannelName.Text = ""
            Panel_ChannelPropertes.Enabled = False

        End If
    End Sub

    Private Sub GetNoiseGateOptions(ByRef OptionsCaption As List(Of KC_Classes.TextAndTag_Class)) Implements iMainFormKC.GetNoiseGateOptions
        ' The ByRef list is replaced rather than appended to. Entries follow GroupBox1.Controls
        ' order, with each radio button's Text as the caption and its Name as the tag.
        OptionsCaption = New List(Of KC_Classes.TextAndTag_Class)
        For Each wObj In GroupBox1.Controls
            If TypeOf wObj Is RadioButton Then
                Dim RadioBTN As RadioButton = CType(wObj, RadioButton)
                OptionsCaption.Add(New KC_Classes.TextAndTag_Class(RadioBTN.Text, RadioBTN.Name))
            End If
        Next
    End Sub

    Private Sub GetEQOptions(ByRef OptionsCaption As List(Of KC_Classes.TextAndTag_Class)) Implements iMainFormKC.GetEQOptions
        ' Built the same way as the noise-gate options, but from the radio buttons in
        ' PanelEQButtons.
        OptionsCaption = New List(Of KC_Classes.TextAndTag_Class)
        For Each wObj In PanelEQButtons.Controls
            If TypeOf wObj Is RadioButton Then
                Dim RadioBTN As RadioButton = CType(wObj, RadioButton)
                OptionsCaption.Add(New KC_Classes.TextAndTag_Class(RadioBTN.Text, RadioBTN.Name))
            End If
        Next
    End Sub


    Private Sub UpdateChannelTab_Properties(wChn As Project.AudioChannel)
        ' The Allow flags skip writing to a control while it is being changed, so the value is not
        ' pushed back during a drag.
        If AllowVolumeChange Then CtrlVolume.Value = wChn.Volume
        lblVolumeValue.Text = Format(wChn.Volume, "#0.0 dB")
        ' Pan in -1..1 maps to the track bar's 0..200. For example, a pan of -0.5 gives -50 + 100
        ' = 50, and 0 gives the centre, 100.
        If AllowPanChange Then TrkBarPan.Value = (wChn.Pan * 100) + 100

        If wChn.Mute Then
            btnMute.BackColor = Color.Yellow
        Else
            btnMute.BackColor = Color.Transparent
        End If
        If wChn.Solo Then
            btnSolo.BackColor = Color.LimeGreen
        Else
            btnSolo.BackColor = Color.Transparent
        End If
        If wChn.Record Then
            ' The record state is shown through the button's Tag, "enabled" or empty, rather than
            ' its colour.
            btnRecReady.Tag = "enabled"
        Else
            btnRecReady.Tag = ""
        End If
        If wChn.IsMusicChannel Then
            TrkBarVoiceRemoval.Enabled = True
            TrkBarVoiceRemoval.Value = wChn.VoiceRemoval * 100
            ToolTip1.SetToolTip(lblVoiceRemoval, "")
            ' Music channels can't be record-armed. Other channels can only when their type is
            ' Input, and voice removal applies to music channels only.
            btnRecReady.Enabled = False
        Else
            btnRecReady.Enabled = (wChn.Type = Project.AudioChannel.AudioChannelType.Input)
            TrkBarVoiceRemoval.Enabled = False
            ToolTip1.SetToolTip(lblVoiceRemoval, "Only available for music channels")

        End If

    End Sub

    Private Sub UpdateChannelTab_EffectTemplate(wChn As Project.AudioChannel)
        ' The FX check box and active-view option appear only when the channel has at least one
        ' effect.
        If wChn.AudioEngineChannel.FXList.Count > 0 Then
            fxCheck.Visible = True
            fxViewActive.Enabled = True
        Else
            fxCheck.Visible = False
            fxViewActive.Enabled = False
        End If
        FxTreeView.Enabled = True
        FXTreeviewUtil.SelectChannelTemplateNode(FxTreeView, ProjectOBJ, wChn)
    End Sub

    Private Sub UpdateChannelTab_Title(wChn As Project.AudioChannel)
        Me.lblChannelName.Text = wChn.ChannelName
    End Sub

    Private Sub ProjectChannelEvents_ChannelAdded(ChannelID As Long) Handles ProjectChannelEvents.ChannelAdded
        Dim wChn As Object = ProjectOBJ.Channel(ChannelID)
        ' Only audio channels get the update subscriptions. The master channel is not an
        ' AudioChannel, so it is skipped.
        If TypeOf wChn Is Project.AudioChannel Then
            AddHandler CType(wChn, Project.AudioChannel).UpdateALL, AddressOf Handler_UpdateALL
            AddHandler CType(wChn, Project.AudioChannel).UpdateAllAux, AddressOf Handler_UpdateAllAux
            AddHandler CType(wChn, Project.AudioChannel).UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            AddHandler CType(wChn, Project.AudioChannel).UpdateAux, AddressOf Handler_UpdateAux
            AddHandler CType(wChn, Project.AudioChannel).UpdateInsert, AddressOf Handler_UpdateInsert
            AddHandler CType(wChn, Project.AudioChannel).UpdateProperties, AddressOf Handler_UpdateProperties
            AddHandler CType(wChn, Project.AudioChannel).UpdateTitleBar, AddressOf Handler_UpdateTitleBar
        Else
            'Master channel
        End If
    End Sub

    Private Sub ProjectChannelEvents_ChannelRemoved(ChannelObj As Object) Handles ProjectChannelEvents.ChannelRemoved
        If TypeOf ChannelObj Is Project.AudioChannel Then
            With CType(ChannelObj, Project.AudioChannel)
                ' Each handler added in ChannelAdded is removed here, so a removed channel's
                ' events no longer reach this form.
                RemoveHandler .UpdateALL, AddressOf Handler_UpdateALL
                RemoveHandler .UpdateAllAux, AddressOf Handler_UpdateAllAux
                RemoveHandler .UpdateAllInserts, AddressOf Handler_UpdateAllInserts
                RemoveHandler .UpdateAux, AddressOf Handler_UpdateAux
                RemoveHandler .UpdateInsert, AddressOf Handler_UpdateInsert
                RemoveHandler .UpdateProperties, AddressOf Handler_UpdateProperties
                RemoveHandler .UpdateTitleBar, AddressOf Handler_UpdateTitleBar
                ' If the removed channel was selected, the selection is cleared to -1, so a later
                ' selection of any ID refreshes the tab.
                If SelectedChannelID = .ID Then SelectedChannelID = -1
            End With
        Else

        End If
        Project_UpdateTracksView(Me)
    End Sub

    Private Sub ProjectChannelEvents_ChannelSelected(ChannelID As Long) Handles ProjectChannelEvents.ChannelSelected
        ' Reselecting the current channel does nothing. The tab is refreshed and brought to front
        ' only on a real change.
        If SelectedChannelID = ChannelID Then Exit Sub
        SelectedChannelID = ChannelID
        UpdateChannelTab(ChannelID)
        Try
            TabBottomPanel.SelectedTab = TabPageChannel
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Handler_UpdateAux(Sender As Object, ID As Object)
    End Sub
    Private Sub Handler_UpdateInsert(Sender As Object, ID As Object)
    End Sub
#End Region

End Class
