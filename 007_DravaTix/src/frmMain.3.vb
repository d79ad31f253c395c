Imports GlobalDefinitions
Imports CommonForms
Imports Project
Imports AudioEngine
Imports TrackEditor
Imports VSTManager
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits Form
    Implements TrackEditor.iMainForm
    Implements iMainFormKC

    Dim ScanVSTEvents As New VSTManager.Manager.VSTManagerEventClass
    Dim wFormIsClosing As Boolean = True
#If DEBUG Then
    Dim AppIsLoading As Boolean = True
#End If
    Dim FxMenuItems As New List(Of FxMenuItemInfo)
    ''' <summary>
    ''' -1 means no channel is selected. LoadProject resets it to this value.
    ''' </summary>
    Dim SelectedChannelID As Long = -1
    Dim FxAllowSelect As Boolean = True
    Dim AllowVolumeChange As Boolean = True
    Dim AllowPanChange As Boolean = True
    Dim FxCheckedListBox_DragDropInfo As New FxCheckedListBox_DragDropInfoClass
    Dim ClipPanelGainList As New List(Of SelectedClipsGain)
    Dim Skip_UpdateClipGain As Boolean = False
    Dim ClipPanelGain_DoUndo As Boolean = False
    Dim PrevVol As Integer = 0
    Dim StartGainList As New List(Of SelectedClipsGain)

    Private Sub test_LoadMidiFile()
        Dim wMidiImport As New MidiFileImport
        wMidiImport.GetEventID = AddressOf ProjectOBJ.GetIDCounter

        If Not wMidiImport.ImportFile("D:\Temp\Midi\Pop_Rock\LAYLA.MID") = True Then
            MsgBox("Error loading midi file")
        Else
            For n As Integer = 0 To 15
                If wMidiImport.Channels(n).Count > 5 Then
                    Dim wMidi As New MidiEventsData(wMidiImport.Channels(n))
                    wMidi.MidiClock = ProjectOBJ.AudioEngineOBJ.MidiClock
                    Dim NewChannelID As Long = ProjectOBJ.Edit.Track.AddNewMidiTrack
                    Dim MC As MidiChannel = ProjectOBJ.MidiChannel(NewChannelID)
                    Debug.Print("Midi: " & NewChannelID)
                    MC.AudioEngineChannel.Inputs.Clear()
                    MC.AudioEngineChannel.Inputs.Add(wMidi)
                    MC.AudioEngineEvents = wMidi
                    MC.ChannelName = "Channel " & n
                End If
            Next

            ProjectOBJ.RaiseEvent_UpdateTracksView(Me)
        End If
    End Sub

    Private Sub testAddChannel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ProjectOBJ.Edit.Track.AddNewMain()
        TrackEditor.UpdateChannelsControls()
    End Sub

    Private Sub testAddEvents(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wEvent1 As New WaveEventClass
        wEvent1.BeatPos = 0
        wEvent1.EndSampleMS = 6000
        wEvent1.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        wEvent1.Title = "Event 1"
        Dim wEvent2 As New WaveEventClass
        wEvent2.Gain = -3
        wEvent2.BeatPos = 4
        wEvent2.EndSampleMS = 16000
        wEvent2.StartSampleMS = 3000
        wEvent2.FadeIN_LengthBeats = 3
        wEvent2.FadeOUT_LengthBeats = 3
        wEvent2.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        wEvent2.Title = "Event 1"

        ProjectOBJ.AudioChannels(0).AudioEngineEvents.LockEventList()
        ProjectOBJ.AudioChannels(1).AudioEngineEvents.LockEventList()
        ProjectOBJ.Edit.Events.AddAudioEvent(ProjectOBJ.AudioChannels(0).ID, wEvent1)
        ProjectOBJ.Edit.Events.AddAudioEvent(ProjectOBJ.AudioChannels(1).ID, wEvent2)
        ProjectOBJ.AudioChannels(0).AudioEngineEvents.UnLockEventList()
        ProjectOBJ.AudioChannels(1).AudioEngineEvents.UnLockEventList()
        TrackEditor.UpdateChannelEvents(ProjectOBJ.AudioChannels(0).ID)
        TrackEditor.UpdateChannelEvents(ProjectOBJ.AudioChannels(1).ID)
    End Sub

    Private Sub Cursor_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
        If ProjectOBJ.Settings.WorkInMusicalTime = True Then
            ' The label is not written here. The timer tick splits this tag on "/" and shows only
            ' the second part, so a caption containing "/" would be cut short. A newer position
            ' overwrites one the tick has not yet read.
            frmThreadTimer.Tag = "PositionChanged/" & ProjectOBJ.Util.GetBarBeatsCaption(NewPos)
        Else
            frmThreadTimer.Tag = "PositionChanged/" & GlobalDefinitions.Util.GetMinutesSecsCaption(NewPos, False, False)
        End If
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim wAudioFile As String
        Dim wStartEvents As Boolean = True

        frmSplash = New frmEAMSplash
        frmSplash.Show(Me)
        Application.DoEvents()
        iSplash = frmSplash
        iSplash.ChangeStatus("Loading settings")

        If GlobalSettings.LoadSettings() = False Then
            MsgBox("Error loading settings:" & GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
        End If

        Manager.VSTList = Vsts.VSTList
        EamSettings.LoadSettings()

        If GlobalSettings.Engine.AudioMode = AE.DriverMode_Enum.WDM Then
            btnVolume.Visible = True
            AE_WDM.WDM_VolumeFactor = GlobalSettings.Engine.WDM.Volume
            UpdateVolumeButton()
        End If
        ' The WDM buffer multiplier passes through Util.FixBound with bounds 1 and 8 in every
        ' driver mode, not only WDM.
        AE_WDM.WDM_BufferMul = Util.FixBound(GlobalSettings.Engine.WDM.BufferMul, 1, 8)
        RuntimeSettings.SetupGlobalObjs()
        iSplash.ChangeStatus("Scanning effects")
        Manager.ScanVSTs(ScanVSTEvents)
        iSplash.ChangeStatus("Initializing audio")

        ' When the engine fails to start, the driver falls back to WDM and the default input is
        ' cleared. Both are saved before End terminates the process, so the next start uses those
        ' settings.
        If AudioEngine.AE.Global_Init(Handle) = False Then
            MsgBox(AudioEngine.AE.Global_Init_ERRORMSG, MsgBoxStyle.OkOnly, "Error")
            MsgBox("Audio device will be set to default. Please restart", MsgBoxStyle.Critical, "Error")
            GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM
            GlobalSettings.Engine.DefaultInput = ""
            GlobalSettings.SaveEngineSettings()
            End
        Else
        End If

        iSplash.ChangeStatus("Updating controls")

        TrackEditor = New frmTrackEditor
        TrackEditor.iMainFormObj = Me
        FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView)
        frmSplash.Close()

        AppIsLoading = False

        CreateKeyboardHandler()

        ' GetCommandLineArgs also returns the program path, which matches neither test. The first
        ' existing .dravatix file loads and returns from Shown at once, so the first-run prompt,
        ' the MRU reopen, the start page, DebugShowButtons and InitClipFreqPanel are all skipped.
        ' Any error while reading the arguments is ignored.
        If Environment.CommandLine.Count > 0 Then
            Try
                Dim wParms As String() = Environment.GetCommandLineArgs
                For Each wString As String In wParms
                    If LCase(Path.GetExtension(wString)) = ".dravatix" Then
                        If File.Exists(wString) Then
                            Me.LoadProject(wString)
                            Return
                        End If
                    End If
                    If Util.ValidAudioExtension(wString) Then
                        If File.Exists(wString) Then
                            wAudioFile = wString
                            ' Only the first existing audio file is kept, and the loop stops
                            ' there. A project file listed after it is not checked.
                            Exit For
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End If

        If GlobalSettings.MainWindow.FirstRun = True Then
            Dim wMsg As String = "This is the first time you run [AppTitle]." & vbCrLf & "Would you like to view the help for videos and tips ?"
            wMsg = Replace(wMsg, "[AppTitle]", "Easy audio mixer")
            If MsgBox(wMsg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Welcome") = MsgBoxResult.Yes Then mnuHelp_Click(Nothing, Nothing)
            GlobalSettings.MainWindow.FirstRun = False
        End If

        If GlobalSettings.MRUList.Files.Count > 0 Then
            ' wAudioFile is never assigned unless an audio file was passed. In VB an unassigned
            ' String compares equal to "", so the most recent project reopens only when no audio
            ' file was given.
            If wAudioFile = "" Then
                Dim wfile As String = GlobalSettings.MRUList.Files.First
                If File.Exists(wfile) Then LoadProject(wfile)
            End If
        End If

        ' An audio file from the command line always opens the start page with that file preset,
        ' whatever the startup setting says.
        If wAudioFile <> "" OrElse GlobalSettings.MainWindow.ShowNewPageAtStartUp = True Then
            ShowNewProjectWindow(wAudioFile)
        End If
        DebugShowButtons()
        InitClipFreqPanel()
    End Sub

    Private Sub CreateKeyboardHandler()

    End Sub

    Private Sub ShowNewProjectWindow(ByVal AudioFile As String)
        ' The start menu opens only for the EAM and KBPiano app types.
        Select Case AppType
            Case AppTypeEnum.EAM
            Case AppTypeEnum.KBPiano
            Case Else
                Exit Sub

        End Select

        Dim wStartMenu2 As New frmEAMStartMenu2
        wStartMenu2.frmMainObj = Me
        If AudioFile <> "" Then wStartMenu2.SetNewProjectAudioFile(AudioFile)
        wStartMenu2.ShowDialog()
    End Sub

    Private Sub frmThreadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmThreadTimer.Tag Is Nothing Then Exit Sub
        Dim wParms() As String = Split(frmThreadTimer.Tag, "/")
        Dim wCmd As String = wParms(0)
        Select Case wCmd
            Case "PositionChanged"
                lblPosition.Text = wParms(1)
                If ProjectOBJ Is Nothing = False Then
                    If ProjectOBJ.IsPlaying Then
                        ' While record-ready is on, playback is never stopped here, so recording
                        ' can run past the current project end.
                        If ProjectOBJ.Util.RecordReadyEnabled = False Then
                            ' 1 / (60 / BPM) equals BPM / 60, the beats in one second. At 120 BPM
                            ' that is 2 beats, so playback stops once the cursor is 2 beats past
                            ' the project end. A tempo of 0 gives a margin of 0.
                            Dim wDeltaBeat As Double = (1 / (60 / ProjectOBJ.AudioEngineOBJ.MidiClock.GetLastTempoBPM))
                            If ProjectOBJ.Cursor.Position > ProjectOBJ.Util.GetProjectLength + wDeltaBeat Then
                                btnStop_Click(Nothing, Nothing)
                            End If
                        End If
                    End If
                End If
        End Select
        ' Clearing the tag keeps one command from being handled twice. Tags with any other command
        ' are dropped without effect.
        frmThreadTimer.Tag = Nothing
        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns True whenever the file is in the EAM1 format, even if loading or creating failed.
    ''' LoadProject then stops without trying the new-format loader. For any other file it returns
    ''' the default False.
    ''' </summary>
    Private Function CheckAndConvert_EAM1Project(ByVal Filename As String) As Boolean
        If Project.Eam1Import.ProjectFile_Class.Check_If_EAM1_Project(Filename) = True Then
            Dim wEamLoad As New Project.Eam1Import.ProjectFile_Class
            Dim wFileName As String

            If wEamLoad.LoadProject(Filename) = True Then
                ' The converted project goes into a new folder next to the original, named after
                ' it. For example, C:\Songs\Demo.eam becomes the folder C:\Songs\Demo, or another
                ' name chosen by GetAvailableDirName, holding Demo.dravatix.
                wFileName = System.IO.Path.GetDirectoryName(Filename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename)
                wFileName = Util.GetAvailableDirName(wFileName)
                wFileName &= "\" & System.IO.Path.GetFileNameWithoutExtension(Filename) & ".dravatix"
                If CreateNewProject(wFileName, False) = True Then
                    Project.Eam1Import.ImportProject.LoadProject(ProjectOBJ, wEamLoad)
                    ProjectOBJ.Edit.Track.AddNewMain()
                    TrackEditor.UpdateChannelsControls()
                    ' Undo is cleared after the import and before the first save, so the converted
                    ' content cannot be undone step by step.
                    ProjectOBJ.Undo.ClearAllUndo()
                    btnSave_Click(Me, Nothing)
                    MsgBox("The project has been converted to the new format." & vbCrLf & vbCrLf & "The new project path is: " & vbCrLf & wFileName, MsgBoxStyle.Information, "Load project")
                Else
                    MsgBox("Error creating project", MsgBoxStyle.OkOnly, "Error")
                End If


            Else
                MsgBox("Error loading Easy audio mixer 1 project", MsgBoxStyle.Critical)
            End If


            Return True
        End If
    End Function

    Public Sub LoadProject(ByVal FileName As String)
        Dim wNewProject As ProjectClass

        ' The current editor and project are closed and deactivated before the new file is read.
        ' If loading fails, no project stays open.
        If TrackEditor Is Nothing = False Then TrackEditor.Close()
        If ProjectOBJ Is Nothing = False Then
            ProjectOBJ.Deactivate()
            TrackEditor.Project = Nothing
            ProjectOBJ = Nothing
        End If

        If CheckAndConvert_EAM1Project(FileName) = True Then
            If TrackEditor Is Nothing = False Then TrackEditor.UpdateAllChannelsEvents()
            Exit Sub
        End If

        TrackEditor = New frmTrackEditor
        TrackEditor.iMainFormObj = Me
        SaveFileManager.TrackEditor = TrackEditor
        wNewProject = SaveFileManager.LoadProject(FileName, Me)
        ' The editor receives the result before the Nothing check, so after a failed load its
        ' Project is Nothing.
        TrackEditor.Project = wNewProject
        If wNewProject Is Nothing Then
            MsgBox("Error loading project", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        ProjectOBJ = wNewProject
        If ProjectOBJ.SetProjectPath(System.IO.Path.GetDirectoryName(FileName), True) = False Then
            MsgBox("LoadProject:Error setting project path", MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If
        ProjectOBJ.FileName = System.IO.Path.GetFileName(FileName)
        ProjectChannelEvents = ProjectOBJ.ChannelEventsHandler

        If TrackEditor.Visible = False Then
            TrackEditor.MdiParent = Me
            TrackEditor.Show()
            TrackEditor.WindowState = FormWindowState.Maximized
        End If

        PlaybackCursor = ProjectOBJ.Cursor
        If ProjectOBJ.Activate = False Then Debug.Print("Error activating project")
        Panel1IsHidden = Not ProjectOBJ.Settings.ShowBottomPanel
        TrackEditor.UpdateChannelsControls()
        With TrackEditor
            .Width += 1
        End With
        SelectedChannelID = -1

        ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)

        UpdateChannelsMenu()
        UpdateMusicTab()
        UpdateClipTab()

        UpdateChannelTab(-1)
        UpdateRecordButtonToolTip()
        ProjectChannelEvents_ChannelSoloMuteChanged()
        TrackEditor.UpdateVScrollbar()
        TrackEditor.UpdateAllChannelsEvents()

        ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.None)
        ' The file is added to the recent list only after the project has loaded and activated.
        GlobalSettings.MRUList.AddFileToMRU(FileName)

        ' ChannelAdded is raised for every loaded channel, as if each had just been added, so
        ' listeners see the full channel set.
        For Each wChn As AudioChannel In ProjectOBJ.AudioChannels
            ProjectOBJ.ChannelEventsHandler.RaiseEvent_ChannelAdded(wChn.ID)
        Next

        ProjectLoadedORCreated()
    End Sub

    Private Sub ProjectLoadedORCreated()
        ' A keyboard controller window from the previous project is always closed and dropped. It
        ' is reopened only if the setting asks for it. Errors while closing are ignored.
        If frmKeyboardControllerOBJ Is Nothing = False Then
            Try
                If frmKeyboardControllerOBJ.IsDisposed = False Then
                    frmKeyboardControllerOBJ.Close()
                End If
            Catch ex As Exception

            End Try
            frmKeyboardControllerOBJ = Nothing
        End If

        If GlobalSettings.MainWindow.ShowKeyboardController = True Then
            mnuKeyboardController_Click(Nothing, Nothing)
        End If

    End Sub

    Public Sub New()
        ' Runs before InitializeComponent, so the key dialog or trial message appears before the
        ' main window exists. Cancelling the key dialog ends the process there.
        CheckSharewareStatus()
        Try
            InitializeComponent()
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub btnTestFastBounce_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ.IsPlayingOrRecording = False Then
            If ProjectOBJ.IsIdle Then
                ProjectOBJ.AudioEngineOBJ.Stop()
                ProjectOBJ.AudioEngineOBJ.Free(True, True)
            End If
        End If

        ProjectOBJ.AudioEngineOBJ.FastBounceObj.FilePath = "d:\temp\fastbounce.wav"
        With ProjectOBJ
            ' Project length in beats is converted to a sample count for the bounce.
            .AudioEngineOBJ.FastBounceObj.TotalSamples = .AudioEngineOBJ.MidiClock.GetSample_From_BeatN(.Util.GetProjectLength)
        End With

        If ProjectOBJ.AudioEngineOBJ.Init(AE.EngineRunMode_ENUM.FastBounce, 0) = True Then
            ProjectOBJ.AudioEngineOBJ.Start()
            ProjectOBJ.AudioEngineOBJ.Stop()
            ProjectOBJ.AudioEngineOBJ.Free(False, True)
        Else
            Debug.Print(ProjectOBJ.AudioEngineOBJ.ErrorString)
        End If
    End Sub

    Private Sub mnuExportTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If ProjectOBJ.IsPlayingOrRecording Then ProjectOBJ.StopPlayback(False)

        If ProjectOBJ.Util.GetProjectLength = 0 Then
            MsgBox("Project is empty", MsgBoxStyle.OkOnly, "Easy audio mixer")
        Else
            If Not CheckRegistrationClass.IsFullVersion Then
                MsgBox("You are running the shareware version of this software." & vbCrLf & "The exported audio file will be muted every 15 seconds.", MsgBoxStyle.Information, "Easy audio mixer")
            End If
            ' The engine is stopped and freed before the export dialog opens, whether it was
            ' idling or only initialized.
            If ProjectOBJ.IsIdle Then
                ProjectOBJ.AudioEngineOBJ.Stop()
                ProjectOBJ.AudioEngineOBJ.Free(True, True)
            End If
            If ProjectOBJ.AudioEngineOBJ.Initialized Then ProjectOBJ.AudioEngineOBJ.Free(True, True)
            Dim wExport As New frmEAMExport
            wExport.wProject = ProjectOBJ
            wExport.ShowDialog(Me)
        End If
    End Sub

    Private Sub timerSelectionScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TabPageMusic_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        With btnChnTAB_AddMusicFile
            ' The button is kept 8 px above the tab's bottom edge, and the list ends 16 px above
            ' the button. With a client height of 400 and a button height of 30, Top is 362 and
            ' the list height is 346.
            .Top = TabPageMusic.ClientRectangle.Height - .Height - 8
        End With
        MusicEventsView1.Height = btnChnTAB_AddMusicFile.Top - 16
    End Sub

    Private Sub FileToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        With mnuRecent.DropDownItems
            ' The recent-files menu is rebuilt on every opening, in the order of MRUList.Files.
            .Clear()
            For Each wFile As String In GlobalSettings.MRUList.Files
                .Add(wFile, Nothing, AddressOf MRUItem_Click)
            Next
        End With
    End Sub

    Public Sub MRUItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Cancel keeps the current project open. Yes or No goes on to load the chosen file.
        If Not SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then
            LoadProject(CType(sender, ToolStripItem).Text)
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub EditToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(CType(sender, ToolStripMenuItem))
    End Sub

    Private Sub pvSetDropDownMenuStatus(ByVal wMenu As ToolStripMenuItem)
        Dim wEnabled As Boolean = True
        If ProjectOBJ Is Nothing Then wEnabled = False
        ' Every menu item is enabled only while a project exists. Separators and other non-menu
        ' items are skipped by the type check.
        For n As Integer = 0 To wMenu.DropDownItems.Count - 1
            Dim wItem As Object = wMenu.DropDownItems(n)
            If TypeOf wItem Is ToolStripMenuItem Then
                Dim wMenuItem As ToolStripMenuItem = CType(wItem, ToolStripMenuItem)
                wMenuItem.Enabled = wEnabled
            End If
        Next
    End Sub

    Private Sub ChannelToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(CType(sender, ToolStripMenuItem))
        If ProjectOBJ Is Nothing = False Then UpdateChannelsMenu()
    End Sub

    Private Sub mnuInstruments_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(CType(sender, ToolStripMenuItem))
    End Sub

    Private Sub ConfigurationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing = False Then
            ' Configuration cannot open during playback or recording. Otherwise the engine is
            ' stopped before the dialog.
            If ProjectOBJ.IsPlayingOrRecording Then Exit Sub
            ProjectOBJ.StopEngine()
        End If
        Dim wConfig As New frmEAMConfig
        wConfig.ShowDialog(Me)
    End Sub

    Private Sub CheckSharewareStatus()
        Dim wRegCheck As New CheckRegistrationClass
        ' With a valid full-version key the check ends here. After a key is accepted in the
        ' dialog, the trial-date check still runs.
        If CheckRegistrationClass.IsFullVersion Then
            If wRegCheck.CheckValidKey = False Then
                Dim wKeyDialog As New frmKeyDialog
                If wKeyDialog.ShowDialog <> DialogResult.OK Then
                    End
                End If
            Else
                Exit Sub
            End If
        End If

        If CheckRegistrationClass.CheckInstallDate > 30 Then
            ' Either answer lets startup continue. OK only opens the order page.
            If MsgBox("The evaluation period has ended. If you wish to continue using the software, " & vbCrLf & "you will need to purchase Easy audio mixer. Click OK to get more information" & vbCrLf & "about the ordering process.", MsgBoxStyle.OkCancel, "Trial period") = MsgBoxResult.Ok Then
                Process.Start(CheckRegistrationClass.RegLink)
            End If
        End If
    End Sub

    Private Sub mnuForum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Process.Start("http://www.mixerforum.example")
    End Sub

    Private Sub mnuCleanUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wMsg As String = "This will send all unused files from the audio folder " & vbCrLf & "to the Recycle bin. " & vbCrLf & "This will also clear the undo history." & vbCrLf & vbCrLf & "Continue ?"
        If MsgBox(wMsg, MsgBoxStyle.YesNo, "Clean up") = MsgBoxResult.Yes Then
            If ProjectOBJ Is Nothing = False Then
                If ProjectOBJ.IsPlayingOrRecording Then Exit Sub
                Dim wCleanUp As New frmCleanUp
                wCleanUp.Show(Me)
                ' The main form stays disabled until cleanup finishes. AllowClose must be set
                ' before Close, or the progress window would not close.
                Me.Enabled = False
                ProjectOBJ.Util.CleanUp(True, wCleanUp)
                MsgBox("Clean up complete !", MsgBoxStyle.Information, "Easy audio mixer")
                Me.Enabled = True
                wCleanUp.AllowClose = True
                wCleanUp.Close()
            End If
        End If
    End Sub

    Public Sub UpdateVolumeButton() Implements TrackEditor.iMainForm.UpdateVolumeButton, iMainFormKC.UpdateVolumeButton
        ' The factor is scaled to a percentage. For example, 0.5 gives 50% and Image3. Values
        ' above 68, and negative ones, use Image4.
        Dim wVol As Integer = CInt(AE_WDM.WDM_VolumeFactor * 100)
        btnVolume.Text = wVol & "%"
        Select Case wVol
            Case 0
                btnVolIcon.Image = ImageContainer1.Image1
            Case 1 To 33
                btnVolIcon.Image = ImageContainer1.Image2
            Case 34 To 68
                btnVolIcon.Image = ImageContainer1.Image3
            Case Else
                btnVolIcon.Image = ImageContainer1.Image4
        End Select
    End Sub

    Private Sub InputToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing = False Then
            ProjectOBJ.StopPlayback(True)
            Dim wChooseInput As New frmChooseInput
            wChooseInput.Project = ProjectOBJ
            ' Callers pass the string "newproject" as sender to show Label2 in the dialog.
            If TypeOf sender Is String Then
                If DirectCast(sender, String) = "newproject" Then wChooseInput.Label2.Visible = True
            End If
            If wChooseInput.ShowDialog(Me) = DialogResult.OK Then
                GlobalSettings.Engine.DefaultInput = wChooseInput.SelectedDeviceName
                ProjectOBJ.Audio.SetAllChannelsInputToDefaultDevice()
                For Each wChn As AudioChannel In ProjectOBJ.AudioChannels
                    wChn.RaiseEvent_UpdateProperties()
                Next
            End If
            ' Idle processing is restarted whether or not a new input was chosen.
            ProjectOBJ.StartStopIdleIfNecessary()
        Else
            MsgBox("Please create a project first", MsgBoxStyle.Information, "Set audio input")
        End If
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wPath As String = GlobalSettings.HelpViewerExe
        wPath = Util.GetAbsolutePath(wPath, False)
        Process.Start(wPath)
    End Sub

    Private Sub mnuBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Process.Start(CheckRegistrationClass.RegLink)
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If ProjectOBJ Is Nothing = False Then
            ' Key events arriving within 100 ms of the previous one are dropped, which throttles
            ' auto-repeat before it reaches the track editor.
            If Environment.TickCount - PrevKeyDown < 100 Then Exit Sub
            PrevKeyDown = Environment.TickCount
            Dim wForm As Form = Form.ActiveForm
            ' And binds tighter than Or, so this reads as "wForm Is Me OrElse (wForm Is
            ' TrackEditor AndAlso TrackEditor exists)". A key on the main form is forwarded even
            ' when TrackEditor is Nothing.
            If wForm Is Me OrElse wForm Is TrackEditor AndAlso TrackEditor Is Nothing = False Then
                Dim wControl As Control = wForm.ActiveControl
                ' Keys typed into a TextBox are left to it rather than treated as editor
                ' shortcuts.
                If TypeOf wControl Is TextBox Then Exit Sub
                TrackEditor.frmTrackEditor_KeyDown(Me, e)
            End If
        End If
    End Sub

    Private Sub mnuShortCuts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Forms.frmShortCuts.ShowDialog(Me)
    End Sub

End Class
