Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports AudioEngine
Imports BriteRel
Imports CommonForms
Imports BriteRel.UtilControls
Imports TrackEditor
Imports Project
Imports GlobalDefinitions
Imports GlobalDefinitions.GlobalSettings
Imports GlobalDefinitions.RuntimeSettings

Partial Public Class frmMain
    Implements TrackEditor.iMainForm, iMainFormKC


    ''' <summary>
    ''' A full version with a valid key returns at once. A full version without one must pass the
    ''' key dialog or the process ends. Every other path falls through to the trial check.
    ''' </summary>
    Private Sub CheckSharewareStatus()
        Dim CRC As New CheckRegistrationClass
        If CheckRegistrationClass.IsFullVersion Then
            If CRC.CheckValidKey() Then Return
            Dim frmK As New frmKeyDialog
            If frmK.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                End
                Return
            End If
        End If
        ' Past 30 the message is only informational. Cancel or OK both return normally.
        If CheckRegistrationClass.CheckInstallDate > 30 Then
            If MsgBox("The evaluation period has ended. If you wish to continue using the software, " & vbCrLf _
            & "you will need to purchase Easy audio mixer. Click OK to get more information" & vbCrLf _
            & "about the ordering process.", MsgBoxStyle.OkCancel, "Trial period") = MsgBoxResult.Ok Then
                System.Diagnostics.Process.Start(CheckRegistrationClass.RegLink)
            End If
        End If
    End Sub

    Private Sub mnuForum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("http://www.vendor.example")
    End Sub
    Private Sub mnuCleanUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Ret As Microsoft.VisualBasic.MsgBoxResult
        Dim Strg As String = "This will send all unused files from the audio folder " & vbCrLf _
            & "to the Recycle bin. " & vbCrLf _
            & "This will also clear the undo history." & vbCrLf & vbCrLf _
            & "Continue ?"
        Ret = MsgBox(Strg, MsgBoxStyle.YesNo, "Clean up")

        If Ret = MsgBoxResult.Yes Then
            ' Checked after the user confirms, so nothing happens while playing or recording.
            If ProjectOBJ Is Nothing Then Return
            If ProjectOBJ.IsPlayingOrRecording Then Return
            Dim frmC As New frmCleanUp
            frmC.Show(Me)
            ' The main form is disabled so nothing can be edited while files are being removed.
            Me.Enabled = False
            ProjectOBJ.Util.CleanUp(True, frmC)
            MsgBox("Clean up complete !", MsgBoxStyle.Information, "Easy audio mixer")
            Me.Enabled = True
            frmC.AllowClose = True
            frmC.Close()
        End If
    End Sub
    Public Sub UpdateVolumeButton() Implements TrackEditor.iMainForm.UpdateVolumeButton, iMainFormKC.UpdateVolumeButton
        Dim Wvol As Integer
        ' The factor is scaled to a whole percentage. For example, 0.5 shows "50%" with the third
        ' icon.
        Wvol = AudioEngine.AE_WDM.WDM_VolumeFactor() * 100
        btnVolume.Text = CStr(Wvol) & "%"

        ' Icon bands: 0, 1–33, 34–68, and anything else, including values above 100 or below 0.
        Select Case Wvol
            Case Is = 0
                btnVolIcon.Image = ImageContainer1.Image1
            Case 1 To 33
                btnVolIcon.Image = ImageContainer1.Image2
            Case 34 To 68
                btnVolIcon.Image = ImageContainer1.Image3
            Case Else
                btnVolIcon.Image = ImageContainer1.Image4
        End Select

    End Sub


    Private Sub InputToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        If ProjectOBJ Is Nothing Then
            MsgBox("Please create a project first", MsgBoxStyle.Information, "Set audio input")
            Return
        End If
        ' Playback stops before the device dialog. Idle is re-evaluated at the end whether or not
        ' the user confirmed.
        ProjectOBJ.StopPlayback(True)
        Dim frmI As New frmChooseInput
        frmI.Project = ProjectOBJ
        ' A string sender of "newproject" shows the extra label for the new-project flow.
        If TypeOf sender Is String Then
            If DirectCast(sender, String) = "newproject" Then frmI.Label2.Visible = True
        End If
        If frmI.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            GlobalDefinitions.GlobalSettings.Engine.DefaultInput = frmI.SelectedDeviceName
            ProjectOBJ.Audio.SetAllChannelsInputToDefaultDevice()
            ' Each channel is told to refresh so its view shows the new input.
            For Each chn In ProjectOBJ.AudioChannels
                chn.RaiseEvent_UpdateProperties()

            Next
        End If
        ProjectOBJ.StartStopIdleIfNecessary()
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ExeName As String = GlobalSettings.HelpViewerExe
        ExeName = Util.GetAbsolutePath(ExeName, False)
        System.Diagnostics.Process.Start(ExeName)

    End Sub


    Private Sub mnuBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start(CheckRegistrationClass.RegLink)
    End Sub

  
    Private Sub frmMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        If ProjectOBJ Is Nothing Then Return
        ' Key downs within 100 ms of the last accepted one are dropped. Only accepted keys reset
        ' the timer, so keys at 0, 30, 60 and 110 ms handle just 0 and 110.
        If Environment.TickCount - PrevKeyDown < 100 Then Return
        PrevKeyDown = Environment.TickCount

        Dim wForm As Form = Form.ActiveForm

        ' AndAlso binds tighter than OrElse, so keys are forwarded when this form is active, or
        ' when the track editor form is active and exists.
        If wForm Is Me OrElse wForm Is Me.TrackEditor AndAlso Me.TrackEditor IsNot Nothing Then
            Dim wctrl As Control = wForm.ActiveControl
            ' A focused text box keeps its keys, so typing is not read as editor shortcuts.
            If TypeOf wctrl Is TextBox Then Return
            Me.TrackEditor.frmTrackEditor_KeyDown(Me, e)

        End If
    End Sub

    Private Sub mnuShortCuts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmShortCuts.ShowDialog(Me)
    End Sub


    Public Sub mnuAddVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then
            MsgBox("Please create or load" & vbCrLf & "a project to a add a video file", MsgBoxStyle.Exclamation, "Add video")
            Exit Sub
        End If

        ' Confirmation is asked only when a video is already attached.
        If ProjectOBJ.Video.VideoFile <> "" Then
            If MsgBox("This will replace the current video file" & vbCrLf & _
                   "Continue ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Add video") = MsgBoxResult.No Then Exit Sub
        End If
        Dim Ret As Windows.Forms.DialogResult
        Dim wVideoFile As String
        Dim wAudioOnly As Boolean


        ' The media-foundation dialog is used when enabled and ready. Otherwise the older dialog
        ' is used.
        If GlobalSettings.Engine.useWMFifAvailable AndAlso wmfObj.ReadyToUse(True) Then
            Dim frm As New frmAddVideoFileWMF
            Dim ofd As New OpenFileDialog
            ofd.CheckFileExists = True
            ofd.Multiselect = False
            ofd.Title = "Open video file..."
            ofd.Filter = "Video Files|*.avi;*.mp4;*.mov;*.mpeg;*.wmv;*.3gp;*.flv|All files|*.*"
            If ofd.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
            frm.LoadFile(ofd.FileNames(0))
            frm.ShowDialog(Me)
            wAudioOnly = frm.chkAudioOnly.Checked
            wVideoFile = frm.SelectedFile
            Ret = frm.DialogResult

        Else
            Dim frm As New frmAddVideoFile
            frm.ShowDialog(Me)
            Ret = frm.DialogResult
            wVideoFile = frm.SelectedVideoFile
            wAudioOnly = frm.chkAudioOnly.Checked
        End If

        ' Both paths add the video only on OK.
        If Ret = Windows.Forms.DialogResult.OK Then
            ProjectOBJ.Util.AddVideoFile(wVideoFile, wAudioOnly, Me)

        End If
    End Sub

    Private Sub mnuRemoveVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ProjectOBJ Is Nothing Then Return
        Dim RemVide As Boolean = False
        If ProjectOBJ.Video.VideoFile = "" Then Return
        If MsgBox("Remove video's audio channel too ?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Remove video") = MsgBoxResult.Yes Then
            RemVide = True
        End If
        
        Dim Undo As New UndoClass("remove video", 0, UndoState.UndoStateTypeENUM.GeneralUndoEvent, UndoClass.InternalType.None)
        Dim Vchange As New UndoState.VideoChange
        Dim CO As New UndoState.ChannelOrder
        ' Channel order is captured before any removal so undo can put the video's audio channel
        ' back in its place.
        CO.SaveState(ProjectOBJ, 0)
        Dim ChanOrder As UndoState.ChannelRemoved = Nothing
        If RemVide Then
            For Each chn In ProjectOBJ.AudioChannels
                If chn.IsVideoAudio Then
                    ChanOrder = New UndoState.ChannelRemoved
                    ' The removed channel's snapshot must be taken before RemoveChannel. Only the
                    ' first channel marked as video audio is removed.
                    ChanOrder.SaveState(ProjectOBJ, chn.ID)
                    ProjectOBJ.Edit.Track.RemoveChannel(chn.ID)
                    Exit For
                End If
            Next

            ProjectOBJ.RaiseEvent_UpdateTracksView(Me)

        End If
        ' The video state is saved before RemoveVideo clears it.
        Vchange.SaveState(ProjectOBJ, 0)

        ProjectOBJ.Video.RemoveVideo()

        ' Channel states are added only when a channel was actually removed. They go ahead of the
        ' video state.
        If ChanOrder IsNot Nothing Then
            Undo.States.Add(ChanOrder)
            Undo.States.Add(CO)
        End If
        Undo.States.Add(Vchange)
        ProjectOBJ.Undo.AddUndo(Undo)

    End Sub
    Private Sub mnuVideo_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If ProjectOBJ Is Nothing Then Return
        mnuVideoView_Snapshotbar.Checked = ProjectOBJ.Video.ShowVideoBar
        If Me.TrackEditor Is Nothing Then Return
        mnuVideoView_Video.Checked = Me.TrackEditor.IsVideoVisible()
    End Sub

    Private Sub mnuVideoView_Snapshotbar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ProjectOBJ.Video.ShowVideoBar = Not ProjectOBJ.Video.ShowVideoBar

    End Sub

    Private Sub mnuVideoView_Video_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.TrackEditor Is Nothing Then Return
        If ProjectOBJ Is Nothing Then Return
        If Me.TrackEditor.IsVideoVisible() Then
            ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VIDEO_HIDE, Nothing)
        Else
            ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VIDEO_SHOW, Nothing)
        End If
    End Sub

    Private Sub ScaleToDPI()
        ' 96 DPI is 100% scaling, so nothing is resized.
        If DPI.GetDpiX = 96 Then Return
        lblPosition.Width = DPI.ScaleX(lblPosition.Width)
        lblPosition.Height = DPI.ScaleY(lblPosition.Height)
        For Each benn In mainBar.Items
            If TypeOf benn Is ToolStripItem Then
                Dim wtem As ToolStripItem = DirectCast(benn, ToolStripItem)
                If wtem.Image IsNot Nothing Then
                    ' The bitmap constructor resamples the image to the scaled size.
                    Dim newScaledImage As New Bitmap(wtem.Image, DPI.ScaleX(wtem.Image.Width), DPI.ScaleY(wtem.Image.Height))
                    wtem.Image = newScaledImage
                End If
            End If
        Next
        ' Only first-level drop-down items are scaled. Deeper submenus keep their size.
        For Each benn In MenuStrip1.Items
            If TypeOf benn Is ToolStripMenuItem Then
                Dim wtem As ToolStripMenuItem = DirectCast(benn, ToolStripMenuItem)
                For Each ben In wtem.DropDownItems
                    If TypeOf ben Is ToolStripMenuItem Then
                        Dim wtem2 As ToolStripMenuItem = DirectCast(ben, ToolStripMenuItem)
                        If wtem2.Image IsNot Nothing Then
                            Dim newScaledImage As New Bitmap(wtem2.Image, DPI.ScaleX(wtem2.Image.Width), DPI.ScaleY(wtem2.Image.Height))
                            wtem2.Image = newScaledImage
                        End If
                    End If
                Next
            End If

        Next
        With btnRecReady
            If .ImageScaled IsNot Nothing Then
                .ImageWidth = DPI.ScaleX(.ImageWidth)
                .ImageHeight = DPI.ScaleX(.ImageHeight)
            End If
        End With

        ImageContainer1.ResizeToDPI()

        UpdateListViewByDPI(Me.MusicEventsView1)

    End Sub

    Public Sub AddAudioFile(ByVal File As AudioEngine.AudioFileInfo, ByVal musicChannel As Project.AudioChannel, ByVal wBeatPos As Double, ByVal MoveEvents As Boolean) Implements iMainFormKC.pvAddAudioFile, TrackEditor.iMainForm.pvAddAudioFile
        pvAddAudioFile(File, musicChannel, wBeatPos, MoveEvents)
    End Sub
    
    Public Function Create_frmAddAudioFile() As ifrmAddAudioFile Implements TrackEditor.iMainForm.Create_frmAddAudioFile, iMainFormKC.Create_frmAddAudioFile
        Dim wForm As New frmAddAudioFile
        Return wForm
    End Function

    Private Sub TabControl1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A click in the top 20 scaled pixels, the tab strip, reopens a hidden bottom panel.
        If e.Y < DPI.ScaleY(20) AndAlso Panel1IsHidden Then btnBottonPanelVisible_CLICK()

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The third tab acts as a button. It jumps back to the second tab and opens the add-music
        ' dialog.
        If TabBottomPanel.SelectedIndex = 2 Then
            TabBottomPanel.SelectedIndex = 1
            btnChnTAB_AddMusicFile_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub Project_AskForDefaultInput(ByVal ChannelID As Long)
        CheckDefaultInput()
    End Sub


    Private Sub mnuKeyboardController_Click(sender As System.Object, e As System.EventArgs)
        ' Keeps a single keyboard controller window. A new one is made only after the old one is
        ' closed or disposed.
        If frmKeyboardControllerOBJ Is Nothing OrElse frmKeyboardControllerOBJ.IsDisposed Then
            frmKeyboardControllerOBJ = New frmKeyboardController
            frmKeyboardControllerOBJ.Project = ProjectOBJ
            frmKeyboardControllerOBJ.MainFormOBJ = Me
            frmKeyboardControllerOBJ.Show(Me)
        End If

    End Sub


    Private Sub SetGraphicalSettings()
        ' Leaves 28 scaled pixels beside the first column.
        FxCheckedListBox.Columns.Item(0).Width = FxCheckedListBox.ClientRectangle.Width - DPI.ScaleX(28)
        Dim wnewColor As Color = GetTabBackgroundColorClass.GetTabBackColor(TabBottomPanel.Handle)
        ' Tab pages are drawn slightly darker than the system tab colour: -10 red, -10 green, -7
        ' blue.
        wnewColor = Util.AddRGB(wnewColor, -10, -10, -7)
        TabPageChannel.BackColor = wnewColor
        TabPageMusic.BackColor = wnewColor

        TabClipProperties.BackColor = wnewColor
        TabAddMusic.BackColor = wnewColor
        Panel_ChannelPropertes.BackColor = wnewColor
        trkClipGain.BackColor = wnewColor

        GfEffectPanel8.SetButtonVisibility(GfEffectButtonEnum.Close, False)
        GfEffectPanel8.SetButtonVisibility(GfEffectButtonEnum.Options, False)
        GfEffectPanel8.SetButtonVisibility(GfEffectButtonEnum.Save, False)

    End Sub

    Private Sub ScanVSTEvents_ScanEffect(ByVal DllName As String)
        iSplash.ChangeStatus("Scanning: " & DllName)

    End Sub

    Private Sub mnuVSTPlugins_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Return
        ' Playback stops before the plug-in setup opens.
        If ProjectOBJ.IsPlayingOrRecording Then
            ProjectOBJ.StopPlayback(True)
        End If
        Dim frm As New frmVSTSetup
        frm.ShowDialog(Me)
    End Sub

    Dim frmSnapStatus As frmSnapshotStatus
    Private Sub ProjectOBJ_GeneratingSnapshot(ByVal SenderCode As Integer, ByVal CurSample As Integer, ByVal TotalSamples As Integer)

        ' A (-1, -1) pair is the end signal. It closes the progress window, and a later call opens
        ' a fresh one.
        If CurSample = -1 And TotalSamples = -1 Then
            If frmSnapStatus IsNot Nothing Then

                frmSnapStatus.Close()
                Try

                    frmSnapStatus.Dispose()
                Catch ex As Exception

                End Try
                frmSnapStatus = Nothing
            End If
            Return
        End If
        If frmSnapStatus Is Nothing Then
            frmSnapStatus = New frmSnapshotStatus
            frmSnapStatus.Show(Me)
        End If
        ' The maximum is reassigned only when it changes.
        If frmSnapStatus.ProgressBar1.Maximum <> TotalSamples Then
            frmSnapStatus.ProgressBar1.Maximum = TotalSamples

        End If
        ' A value outside the bar's range throws. It is ignored so progress reporting never stops
        ' generation.
        Try
            frmSnapStatus.ProgressBar1.Value = CurSample
        Catch ex As Exception

        End Try
        ' Lets the progress window repaint while the caller keeps the UI thread busy.
        Application.DoEvents()
    End Sub

    Private Sub frmMain_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    Private Sub btnLoadAutoTuner_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
      
    End Sub

    Public Sub UpdateChannelTab(ByVal ChannelID As Long)

        Dim wChn As Project.AudioChannel

        ' With no project, wChn stays Nothing and the tab is reset and disabled.
        If ProjectOBJ IsNot Nothing Then wChn = ProjectOBJ.AudioChannel(ChannelID)
        If wChn IsNot Nothing Then
            Me.Panel_ChannelPropertes.Enabled = True
            UpdateChannelTab_Properties(wChn)
            UpdateChannelTab_Title(wChn)
            UpdateChannelTab_EffectTemplate(wChn)
            EAM_UpdateQuickEffects_Panel(wChn)
            EAM_EQ_Setting(wChn)
            EAM_NoiseGate_Setting(wChn)
            ' Raised only after every section of the tab has been refreshed.
            RaiseEvent BottomPanelUpdateFinished()
        Else
            Me.CtrlVolume.Value = -60
            Me.lblChannelName.Text = ""
            Me.Panel_ChannelPropertes.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' The ByRef list is replaced, not appended to. It holds caption and control name for each
    ''' radio button, in Controls order.
    ''' </summary>
    Private Sub GetNoiseGateOptions(ByRef OptionsCaption As System.Collections.Generic.List(Of KC_Classes.TextAndTag_Class)) Implements iMainFormKC.GetNoiseGateOptions
        OptionsCaption = New System.Collections.Generic.List(Of KC_Classes.TextAndTag_Class)
        For Each nn In Me.GroupBox1.Controls
            If TypeOf nn Is RadioButton Then
                Dim wbtn As RadioButton = DirectCast(nn, RadioButton)
                OptionsCaption.Add(New KC_Classes.TextAndTag_Class(wbtn.Text, wbtn.Name))
            End If
        Next
    End Sub


    ''' <summary>
    ''' The same rules as the noise gate options apply here, for the EQ buttons.
    ''' </summary>
    Private Sub GetEQOptions(ByRef OptionsCaption As System.Collections.Generic.List(Of KC_Classes.TextAndTag_Class)) Implements iMainFormKC.GetEQOptions
        OptionsCaption = New System.Collections.Generic.List(Of KC_Classes.TextAndTag_Class)
        For Each nn In Me.PanelEQButtons.Controls
            If TypeOf nn Is RadioButton Then
                Dim wbtn As RadioButton = DirectCast(nn, RadioButton)
                OptionsCaption.Add(New KC_Classes.TextAndTag_Class(wbtn.Text, wbtn.Name))
            End If
        Next
    End Sub

    Private Sub UpdateChannelTab_Properties(ByVal wChn As Project.AudioChannel)


        ' The volume slider moves only when the flag allows it. The dB label is always refreshed.
        If AllowVolumeChange Then CtrlVolume.Value = wChn.Volume
        lblVolumeValue.Text = Format(wChn.Volume, "#0.0 dB")
        ' Pan runs from -1 to 1 and maps onto the track bar's 0 to 200. For example, -0.25 gives
        ' 75.
        If AllowPanChange Then TrkBarPan.Value = wChn.Pan * 100 + 100
        If wChn.Mute Then
            Me.btnMute.BackColor = Color.Yellow
        Else
            Me.btnMute.BackColor = Color.Transparent
        End If

        If wChn.Solo Then
            Me.btnSolo.BackColor = Color.LimeGreen
        Else
            Me.btnSolo.BackColor = Color.Transparent
        End If

        If wChn.Record Then
            ' The tag carries the armed state for the record button.
            btnRecReady.Tag = "enabled"
        Else
            btnRecReady.Tag = ""
        End If

        If wChn.IsMusicChannel Then
            TrkBarVoiceRemoval.Enabled = True
            ' Voice removal is a fraction shown as a percentage. For example, 0.4 gives 40.
            TrkBarVoiceRemoval.Value = wChn.VoiceRemoval * 100
            ToolTip1.SetToolTip(lblVoiceRemoval, "")
            btnRecReady.Enabled = False
        Else
            ' Only plain audio channels can be armed. Music channels never can.
            btnRecReady.Enabled = (wChn.Type = AudioChannel.AudioChannelType.AudioChannel)
            TrkBarVoiceRemoval.Enabled = False
            ToolTip1.SetToolTip(lblVoiceRemoval, "Only available for music channels")

        End If


    End Sub

    Private Sub UpdateChannelTab_EffectTemplate(ByVal wChn As Project.AudioChannel)
        ' The effect check and the active view are offered only when the channel has effects.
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
    Private Sub UpdateChannelTab_Title(ByVal wChn As Project.AudioChannel)
        lblChannelName.Text = wChn.ChannelName
    End Sub


    ''' <summary>
    ''' Only audio channels get update handlers. Other channel kinds are ignored.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelAdded(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelAdded
        Dim wObj = ProjectOBJ.Channel(ChannelID)
        If TypeOf wObj Is Project.AudioChannel Then
            Dim wChn As Project.AudioChannel = DirectCast(wObj, Project.AudioChannel)

            AddHandler wChn.UpdateALL, AddressOf Handler_UpdateALL
            AddHandler wChn.UpdateAllAux, AddressOf Handler_UpdateAllAux
            AddHandler wChn.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            AddHandler wChn.UpdateAux, AddressOf Handler_UpdateAux
            AddHandler wChn.UpdateInsert, AddressOf Handler_UpdateInsert
            AddHandler wChn.UpdateProperties, AddressOf Handler_UpdateProperties
            AddHandler wChn.UpdateTitleBar, AddressOf Handler_UpdateTitleBar
        End If

    End Sub

    ''' <summary>
    ''' These must mirror the handlers added in ChannelAdded, or the form keeps receiving events
    ''' from removed channels.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelRemoved(ByVal ChannelObj As Object) Handles ProjectChannelEvents.ChannelRemoved
        If TypeOf ChannelObj Is Project.AudioChannel Then
            Dim wChn As Project.AudioChannel = DirectCast(ChannelObj, Project.AudioChannel)
            RemoveHandler wChn.UpdateALL, AddressOf Handler_UpdateALL
            RemoveHandler wChn.UpdateAllAux, AddressOf Handler_UpdateAllAux
            RemoveHandler wChn.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            RemoveHandler wChn.UpdateAux, AddressOf Handler_UpdateAux
            RemoveHandler wChn.UpdateInsert, AddressOf Handler_UpdateInsert
            RemoveHandler wChn.UpdateProperties, AddressOf Handler_UpdateProperties
            RemoveHandler wChn.UpdateTitleBar, AddressOf Handler_UpdateTitleBar
            ' Setting -1 makes the next selection of any channel refresh the tab.
            If SelectedChannelID = wChn.ID Then SelectedChannelID = -1
        End If
        Project_UpdateTracksView(Me)
    End Sub

    Private Sub ProjectChannelEvents_ChannelSelected(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelSelected
        ' Reselecting the current channel does not refresh the tab.
        If SelectedChannelID <> ChannelID Then
            SelectedChannelID = ChannelID

            UpdateChannelTab(ChannelID)

            ' A failure to switch tabs is ignored. The channel tab is already updated.
            Try
                TabBottomPanel.SelectedTab = TabPageChannel
            Catch ex As Exception

            End Try

        End If

    End Sub


    Private Sub Handler_UpdateAux(ByVal Sender As Object, ByVal ID As Object)
    End Sub
    Private Sub Handler_UpdateInsert(ByVal Sender As Object, ByVal ID As Object)
    End Sub


End Class
