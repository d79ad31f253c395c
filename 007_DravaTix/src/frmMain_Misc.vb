' Runs the main window's startup, creates, loads and converts projects, and handles several menus
' and the playback position display. The constructor checks shareware status before the designer
' builds the controls. Load sets titles, menus and dialogs, and Shown then loads settings, scans
' effects, starts the audio engine and uses the command line to pick a project, an audio file or
' the recent-project and new-project paths. CreateNewProject and LoadProject share one sequence:
' deactivate and drop the current ProjectOBJ, close the track editor, build a new editor bound to
' the new project, activate it, refresh the tabs and menus, raise ChannelAdded for each channel,
' then call ProjectLoadedORCreated. Cursor moves are written as text into frmThreadTimer.Tag, and
' the timer's tick shows them and can auto-stop playback past the project end.
Imports Project
Imports GlobalDefinitions
Imports AudioEngine
Imports TrackEditor
Imports VSTManager

Imports BriteRel
Imports AudioChannel = Project.AudioChannel
Partial Public Class frmMain

    Public Event Set_VST_Value(ID As Long, Param As Long, Value As Double, Edit As Boolean)
    Public Event Old_Set_FX_Value(FX_ID As Integer, Param As Integer, Value As Integer, Edit As Boolean)
#Region "Variables"

    Public Event NotifyChannelAverageChange(ChaId As Long, AverageL As Double, AverageR As Double)
    Public Event NotifyStartLoading()
    Public Event NotifySetProgress(Value As Integer, MaxValue As Integer)
    Public Event NotifyEndStartLoading()

    Public Event NotifyMainEQChange(ChannelID As Long, Band As Integer)

#End Region

#Region "Properties"

#End Region

    Public Sub NotifyEventResize(Optional ByVal UpdateGridPosition As Boolean = True)

    End Sub

#Region "iMainForm Interface"

    ''' <summary>
    ''' Stays True until frmMain_Shown has loaded settings, started the audio engine and closed the
    ''' splash. It turns False before the keyboard handler is created and any project is opened.
    ''' </summary>
    Dim AppIsLoading As Boolean = True

    ''' <summary>
    ''' Runs before frmMain_Shown, so the engine DLL path below is read from GlobalSettings before
    ''' GlobalSettings.LoadSettings is called there.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '10. Change the Program Name, your google filename and serial class filename
        Me.Text = "Easy audio mixer"

        BriteRel.Settings.ShowInOutSettings = False

        btnLoadAutoTuner.Visible = False

        mnuAudioInput.Visible = True

        DebugMenuItem.Visible = False

        TabBottomPanel.TabPages.Remove(tabDebugPage)

        ' A failure to install the custom toolbar renderer is swallowed, so the toolbar keeps its
        ' default look and loading goes on.
        Try
            Me.mainBar.Renderer = New ToolBarRenderer
        Catch ex As Exception
        End Try


        ' The path is made absolute here, before AE.Global_Init runs in frmMain_Shown.
        AudioEngine.AE.DLLPath = GlobalDefinitions.Util.GetAbsolutePath(GlobalSettings.DLLPath, False)

        ' Other modules reach this form through RuntimeSettings from here on, so these assignments
        ' come before the settings and dialog setup below.
        RuntimeSettings.frmMainObj = Me
        RuntimeSettings.VSTOwnerForm = Me

        SetGraphicalSettings()

        pvLoadCommonDialogs()

        pvUpdateMenusBySoftwareSettings()

        ' -1 is the "no channel" value, the same one given to SelectedChannelID on the next step,
        ' because no project exists yet.
        UpdateChannelTab(-1)

        SelectedChannelID = -1

        '11. Hide upgrade when full version
        If CheckRegistrationClass.IsFullVersion = True Then
            mnuBuy.Visible = False
        End If

        mnuVideo.Visible = True

        Panel1.Visible = True

        ' DPI scaling errors are ignored so that a scaling failure can't stop the window from
        ' loading.
        Try
            ScaleToDPI()
        Catch ex As Exception
        End Try

        DebugShowButtons()
    End Sub

    ''' <summary>
    ''' Of the add-channel entries, only music and recording channels stay visible. Audio,
    ''' auxiliary, subgroup and MIDI channels can't be added from this menu.
    ''' </summary>
    Private Sub pvUpdateMenusBySoftwareSettings()

        '5. Configuration software settings
        mnuInstruments.Visible = False
        mnuPunchInwithMute.Visible = False

        '4. Add channels menus
        mnuAddMusicChannel.Visible = True
        mnuAddRecordingChannel.Visible = True
        mnuAddAudioChannel.Visible = False
        mnuAddAuxiliar.Visible = False
        mnuAddSubGroup.Visible = False
        mnuAddMidiChannel.Visible = False

    End Sub

    Private Sub pvLoadCommonDialogs()

        '3. Default extension / file filter
        Dim Extension As String = "EasyAudioMixer"

        ' New projects are saved as .dravatix. The filter also accepts .audioproj for opening.
        Me.OpenFileDialog1.DefaultExt = ".dravatix"
        Me.OpenFileDialog1.Filter = "Easy audio mixer project|*.dravatix"

        ' Appends a second pattern to the same filter entry, giving "Easy audio mixer
        ' project|*.dravatix;*.audioproj".
        Me.OpenFileDialog1.Filter &= ";*.audioproj"

    End Sub

    ''' <summary>
    ''' Close current (if opened) porject & create a blank one
    ''' </summary>
    ''' <param name="FileName">Project path</param>
    ''' <returns>True if successful False otherwise</returns>
    ''' <remarks></remarks>
    Public Function CreateNewProject(ByVal FileName As String, AddChannels As Boolean) As Boolean

        ' Deactivate runs before the editor's Project and ProjectOBJ are cleared, so the old
        ' project is shut down while it is still reachable.
        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.Deactivate()
            Me.TrackEditor.Project = Nothing
            ProjectOBJ = Nothing
        End If

        If Me.TrackEditor IsNot Nothing Then
            Me.TrackEditor.Close()
        End If

        Dim wProjectPath As String

        ' Only the folder goes to SetProjectPath, and the name is stored apart. For example,
        ' C:\Songs\demo\demo.dravatix gives the path C:\Songs\demo and the FileName demo.dravatix.
        wProjectPath = IO.Path.GetDirectoryName(FileName)

        ProjectOBJ = New ProjectClass

        ' If this fails, the old project is already gone and the editor is closed, so the caller
        ' gets False with ProjectOBJ left as Nothing.
        If ProjectOBJ.SetProjectPath(wProjectPath, True) = False Then
            ProjectOBJ = Nothing
            Return False
        Else
            ProjectOBJ.FileName = IO.Path.GetFileName(FileName)
        End If

        'Close
        Me.TrackEditor.Close()

        'Show Track editor
        Me.TrackEditor = New frmTrackEditor()
        ' The new editor is wired to this form, to SaveFileManager and to the project before it is
        ' shown, so saves and callbacks go to the current instances.
        Me.TrackEditor.iMainFormObj = Me
        SaveFileManager.TrackEditor = Me.TrackEditor
        Me.TrackEditor.Project = ProjectOBJ

        'Misc
        ProjectChannelEvents = ProjectOBJ.ChannelEventsHandler
        ' A newly created editor is not visible yet, so it becomes a maximized MDI child of this
        ' form.
        If Me.TrackEditor.Visible = False Then
            Me.TrackEditor.MdiParent = Me
            Me.TrackEditor.Show()
            Me.TrackEditor.WindowState = FormWindowState.Maximized
        End If
        ' PlaybackCursor is handled with Handles, so this assignment moves Cursor_PositionChanged
        ' onto the new project's cursor.
        PlaybackCursor = ProjectOBJ.Cursor

        Dim MusicChannelID As Long
        'Add a music channel
        If AddChannels = True Then
            ' Adds the default audio, music and main tracks before Activate. Conversion passes
            ' False here and adds its own channels after import.
            MusicChannelID = ProjectOBJ.Edit.Track.AddNewAudioTrack()
            ProjectOBJ.Edit.Track.AddNewMusicTrack()
            ProjectOBJ.Edit.Track.AddNewMain()

        End If

        'Activate project
        ProjectOBJ.Activate()

        ' Controls are rebuilt after Activate so they reflect the tracks added above.
        Me.TrackEditor.UpdateChannelsControls()

        '19. Update global selected channel
        Dim sel As AudioChannel

        Me.TrackEditor.Width = Me.TrackEditor.Width + 1

        ' The selection is reset before the tabs are refreshed, so the music, clip and channel
        ' tabs show no selected channel.
        SelectedChannelID = -1

        UpdateMusicTab()

        'Update clip tab
        UpdateClipTab()

        'Updates channel tab
        UpdateChannelTab(-1)


        UpdateChannelsMenu()

        UpdateRecordButtonToolTip()

        ' The bottom panel state follows the setting saved with the project.
        Panel1IsHidden = Not ProjectOBJ.Settings.ShowBottomPanel

        ' ChannelAdded is raised once per channel after the UI is built, so every listener sees
        ' the whole set. A project with no channels raises none.
        For Each wChannel As AudioChannel In ProjectOBJ.AudioChannels
            ProjectOBJ.ChannelEventsHandler.RaiseEvent_ChannelAdded(wChannel.ID)
        Next

        Me.CheckDefaultInput()

        ProjectLoadedORCreated()

        Return True
    End Function

    Private Sub CheckDefaultInput()
        ' Runs only when the engine reports ASIO inputs. A lookup result of -1 means no input or
        ' stereo pair matches the saved default name.
        If AudioEngine.AE.ASIOInputs.Count > 0 Then

            'Check if default input exists (an input's name, or a stereo pair's joined name as
            'frmChooseInput stores it)
            Dim HasInput As Boolean = ProjectOBJ.Audio.GetInputDeviceID_by_Name(GlobalSettings.Engine.DefaultInput) <> -1

            'In case not, choose first input
            If HasInput = False Then
                ' Reuses the input menu handler, passing the string "newproject" as the sender and
                ' no event args.
                Me.InputToolStripMenuItem_Click("newproject", Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a volume automation with 11 points. They sit at beats 1, 5, 9 up to 41 (f*4+1 for f =
    ''' 0 to 10), each value is Rnd() rounded to two places in 0 to 1, and the even-indexed points
    ''' start selected. The automation is stored on the channel given by ChannelID but targets
    ''' ChannelsOrder(1).
    ''' </summary>
    Private Sub test_AddAutoPoints(ByVal ChannelID As Long)

        Dim sel As AudioChannel
        sel = ProjectOBJ.AudioChannel(ChannelID)

        Dim wAuto As New AutomationClass(ProjectOBJ.IDCounter, ProjectOBJ.IDCounter)
        wAuto.AutomationType = AudioEngine.AutomationClass.AutomationType_ENUM.Volume
        wAuto.DestinationID = ProjectOBJ.ChannelsOrder(1)
        Dim Norm As Single

        For f As Integer = 0 To 10

            Dim Point As New AutomationClass.AutomationPointClass
            With Point
                .BeatN = f * 4 + 1
                .ID = ProjectOBJ.IDCounter
                .Value = Math.Round(Rnd(), 2)
                .Selected = ((f Mod 2) = 0)
            End With
            wAuto.Points.Add(Point)
        Next f

        sel.Automation.Add(wAuto)


    End Sub

    Private Sub testAddChannel(sender As Object, e As System.EventArgs)
        ' Adds a main track and rebuilds the editor's channel controls so the new track appears.
        ProjectOBJ.Edit.Track.AddNewMain()
        Me.TrackEditor.UpdateChannelsControls()
    End Sub

    Private Sub testAddEvents(sender As Object, e As System.EventArgs)
        ' Builds two test events from one wave file. The second starts at beat 4, plays 3000 to
        ' 16000 ms of the file at -3 gain, and has 3-beat fades.
        Dim ev1 As New WaveEventClass()

        ev1.BeatPos = 0
        ev1.EndSampleMS = 6000
        ev1.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        ev1.Title = "Event 1"

        Dim ev2 As New WaveEventClass()
        ev2.Gain = -3
        ev2.BeatPos = 4
        ev2.EndSampleMS = 16000
        ev2.StartSampleMS = 3000
        ev2.FadeIN_LengthBeats = 3
        ev2.FadeOUT_LengthBeats = 3
        ev2.FilePath = "D:\Mis Docs\Output\idea 19-master - no harsh.wav"
        ev2.Title = "Event 1"

        ' Both channels' event lists are locked while the events are added and unlocked before the
        ' editor refreshes. At least two channels must exist.
        ProjectOBJ.AudioChannels(0).AudioEngineEvents.LockEventList()
        ProjectOBJ.AudioChannels(1).AudioEngineEvents.LockEventList()
        ProjectOBJ.Edit.Events.AddAudioEvent(ProjectOBJ.AudioChannels(0).ID, ev1)
        ProjectOBJ.Edit.Events.AddAudioEvent(ProjectOBJ.AudioChannels(1).ID, ev2)
        ProjectOBJ.AudioChannels(0).AudioEngineEvents.UnLockEventList()
        ProjectOBJ.AudioChannels(1).AudioEngineEvents.UnLockEventList()
        Me.TrackEditor.UpdateChannelEvents(ProjectOBJ.AudioChannels(0).ID)
        Me.TrackEditor.UpdateChannelEvents(ProjectOBJ.AudioChannels(1).ID)
    End Sub

    'Handle playback cursor changes (sync events wave position)
    Private Sub Cursor_PositionChanged(ByVal NewPos As Double, PlayerChange As Boolean) Handles PlaybackCursor.PositionChanged

        ' The caption is chosen by the project's time mode, either bars and beats or minutes and
        ' seconds. It is stored in the timer's Tag instead of the label, and the next tick puts it
        ' on screen.
        If ProjectOBJ.Settings.WorkInMusicalTime Then
            frmThreadTimer.Tag = "PositionChanged/" & ProjectOBJ.Util.GetBarBeatsCaption(NewPos, False)
        Else
            frmThreadTimer.Tag = "PositionChanged/" & GlobalDefinitions.Util.GetMinutesSecsCaption(NewPos, False, False)
        End If

    End Sub
#End Region

#Region "mExtendForm Interface"

    ''' <summary>
    ''' The splash lives only for the duration of frmMain_Shown. It is also exposed through iSplash
    ''' for status messages.
    ''' </summary>
    Dim frmSplash As frmEAMSplash
    ''' <summary>
    ''' The order matters. Settings come first because they select the engine mode, WDM options and
    ''' default device used by Global_Init, and effects are scanned before the effects tree is
    ''' filled.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        frmSplash = New frmEAMSplash
        frmSplash.Show(Me)
        ' Lets the splash paint before the blocking settings, scan and engine work below.
        Application.DoEvents()


        'check 11, Replace frmSplash with Logo, Title etc
        iSplash = frmSplash

        'Load global settings to get default soundcard
        iSplash.ChangeStatus("Loading settings")
        ' A settings failure is reported, but startup goes on with whatever values GlobalSettings
        ' holds.
        If GlobalSettings.LoadSettings = False Then
            MsgBox("Error loading settings:" & GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
        End If

        ' The manager's list is set before ScanVSTs fills it.
        Manager.VSTList = Vsts.VSTList

        'Load common settings
        EamSettings.LoadSettings()

        ' The volume button and WDM volume factor are used only in WDM mode.
        If GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM Then
            btnVolume.Visible = True
            AudioEngine.AE_WDM.WDM_VolumeFactor = GlobalSettings.Engine.WDM.Volume
            UpdateVolumeButton()
        End If

        ' The buffer multiplier from settings is passed through FixBound with the bounds 1 and 8
        ' before the engine uses it.
        AudioEngine.AE_WDM.WDM_BufferMul = GlobalDefinitions.Util.FixBound(GlobalSettings.Engine.WDM.BufferMul, 1, 8)

        'Set global variables pointers
        RuntimeSettings.SetupGlobalObjs()

        'ALSO in frmEAMConfig !!
        iSplash.ChangeStatus("Scanning effects")
        Manager.ScanVSTs(Me.ScanVSTEvents)

        'Sets the default audio device aswell as the master volume
        iSplash.ChangeStatus("Initializing audio")
        ' If the engine can't start, the driver mode is reset to WDM, the default input is cleared
        ' and saved, and End stops the process at once, so the next run starts with WDM.
        If AudioEngine.AE.Global_Init(Me.Handle) = False Then
            MsgBox(AudioEngine.AE.Global_Init_ERRORMSG, , "Error")
            MsgBox("Audio device will be set to default. Please restart", MsgBoxStyle.Critical, "Error")
            GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM
            GlobalSettings.Engine.DefaultInput = ""
            GlobalSettings.SaveEngineSettings()
            End
        End If

        iSplash.ChangeStatus("Updating controls")

        'Show Track editor
        Me.TrackEditor = New frmTrackEditor()
        Me.TrackEditor.iMainFormObj = Me

        'Update effects treeview
        FXTreeviewUtil.UpdateEffectsTreeView(Me.FxTreeView, "")

        ' The splash closes before AppIsLoading is cleared and before any project dialog can
        ' appear.
        frmSplash.Close()

        AppIsLoading = False

        CreateKeyboardHandler()

        Me.InitClipFreqPanel()

        'Check clicked on EAM file (or double click)
        'Check Script Arg
        Dim ExecuteScript As String

        ' Arguments are checked in order. The first existing .dravatix file is loaded, but an
        ' existing audio file ends the scan, so a project listed after it is not reached. Errors
        ' while reading arguments are ignored. ExecuteScript stays unset unless an audio argument
        ' is found.
        If Environment.CommandLine.Count > 0 Then
            Try
                For Each Arg As String In Environment.GetCommandLineArgs()

                    'Project file has the highest priority
                    If LCase(System.IO.Path.GetExtension(Arg)) = ".dravatix" AndAlso System.IO.File.Exists(Arg) Then
                        ' Exit Sub also skips the first-run help, the recent-project load, the
                        ' new-project window and DebugShowButtons below.
                        LoadProject(Arg)
                        Exit Sub
                    End If

                    'Check audio file
                    If GlobalDefinitions.Util.ValidAudioExtension(Arg) AndAlso System.IO.File.Exists(Arg) Then
                        ExecuteScript = Arg
                        Exit For
                    End If
                Next

            Catch ex As Exception

            End Try
        End If

        'First run "Load the help"
        If GlobalSettings.MainWindow.FirstRun = True Then

            ' [AppTitle] is a placeholder, filled in on the next step.
            Dim wHelpMsg = "This is the first time you run [AppTitle]." & vbCrLf & "Would you like to view the help for videos and tips ?"
            wHelpMsg = Replace(wHelpMsg, "[AppTitle]", "Easy audio mixer")

            Dim Result As Microsoft.VisualBasic.MsgBoxResult = MsgBox(wHelpMsg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Welcome")
            If Result = MsgBoxResult.Yes Then
                mnuHelp_Click(Nothing, Nothing)
            End If
            ' Cleared in memory so the prompt is not shown again in this session.
            GlobalSettings.MainWindow.FirstRun = False

        End If

        'Load last recent project
        If GlobalSettings.MRUList.Files.Count > 0 AndAlso ExecuteScript = "" Then
            ' The recent project is opened only when no audio file was passed on the command line.
            Dim Project As String = GlobalSettings.MRUList.Files.First
            If IO.File.Exists(Project) Then
                Me.LoadProject(Project)
            End If
        End If

        'Start a new project
        If ExecuteScript <> "" OrElse GlobalSettings.MainWindow.ShowNewPageAtStartUp = True Then
            ' An audio argument or the ShowNewPageAtStartUp setting opens the start window. With
            ' the setting on, it also opens after a recent project has loaded.
            ShowNewProjectWindow(ExecuteScript)
        End If

        DebugShowButtons()

    End Sub

    Private Sub CreateKeyboardHandler()


    End Sub

    ''' <summary>
    ''' Shows new project window
    ''' </summary>
    ''' <param name="AudioFile">Audio file showed by default</param>
    ''' <remarks></remarks>
    Private Sub ShowNewProjectWindow(ByVal AudioFile As String)

        ' wExe is fixed, so only the first branch runs. The start window is modal, and this method
        ' returns only once it closes.
        Dim wExe As String = "EasyAudioMixer"
        Select Case wExe
            Case "EasyAudioMixer"

                Dim wFrm As New frmEAMStartMenu2
                wFrm.frmMainObj = Me
                If AudioFile <> "" Then
                    wFrm.SetNewProjectAudioFile(AudioFile)
                End If
                wFrm.ShowDialog()

            Case "KBPiano"
                MsgBox("Give new project new window")
            Case Else
        End Select

    End Sub


    Private Sub frmThreadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmThreadTimer.Tick
        ' Tag carries one pending message of the form "Kind/value" and is cleared as a tick takes it.
        ' A position written several times between ticks is shown once, with its latest value.
        If frmThreadTimer.Tag Is Nothing Then Exit Sub

        Dim TotalSecs As Double
        Dim Params() As String
        Params = Split(frmThreadTimer.Tag, "/")
        ' Cleared before the message is acted on: the auto-stop below moves the cursor back, and
        ' that position's message must stay for the next tick.
        frmThreadTimer.Tag = Nothing

        ' Only PositionChanged messages are acted on. Any other kind is dropped, because Tag is
        ' already cleared.
        Select Case Params(0)

            Case "PositionChanged"
                lblPosition.Text = Params(1)

                'Check autostop if playing (not recording - not looping)
                If ProjectOBJ IsNot Nothing AndAlso ProjectOBJ.IsPlaying Then

                    'Change: 3. Autostop when playing is disabled if recording is enabled.
                    If Not ProjectOBJ.Util.RecordReadyEnabled() Then

                        ' This works out to the tempo divided by 60. At 120 BPM the margin is 2,
                        ' so playback stops once the cursor passes the project length plus 2.
                        TotalSecs = (1 / (60 / ProjectOBJ.AudioEngineOBJ.MidiClock.GetLastTempoBPM()))
                        If ProjectOBJ.Cursor.Position > ProjectOBJ.Util.GetProjectLength + TotalSecs Then
                            Me.btnStop_Click(Nothing, Nothing)
                        End If

                    End If

                End If

        End Select

    End Sub
#End Region

    ''' <summary>
    ''' Returns True for any file in the old format, whether or not conversion succeeds, and
    ''' LoadProject then stops. For other files the function ends without a Return, so it yields
    ''' False.
    ''' </summary>
    Private Function CheckAndConvert_EAM1Project(ByVal Filename As String) As Boolean

        If Project.Eam1Import.ProjectFile_Class.Check_If_EAM1_Project(Filename) = True Then
            Dim wProject As New Project.Eam1Import.ProjectFile_Class
            ' A load failure is reported, but the True return still stops LoadProject from
            ' treating the file as a new-format project.
            If wProject.LoadProject(Filename) Then


                'Get project path
                Dim wPath As String

                ' The converted project goes into a new folder named after the old file. For
                ' example, C:\Songs\demo with any extension gives C:\Songs\demo\demo.dravatix.
                wPath = System.IO.Path.GetDirectoryName(Filename) & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename)

                ' The .dravatix file name is built from whatever folder GetAvailableDirName
                ' returns, not from the first candidate.
                wPath = GlobalDefinitions.Util.GetAvailableDirName(wPath)

                Dim wProjectFileName As String
                wProjectFileName = wPath & "\" & System.IO.Path.GetFileNameWithoutExtension(Filename) & ".dravatix"

                ' CreateNewProject is called with False, so no default tracks are added. The
                ' imported channels and one main track are the only channels.
                If CreateNewProject(wProjectFileName, False) Then

                    'Procced with update
                    Project.Eam1Import.ImportProject.LoadProject(ProjectOBJ, wProject)

                    'Add master channel
                    ProjectOBJ.Edit.Track.AddNewMain()
                    'Update channel length etc
                    Me.TrackEditor.UpdateChannelsControls()

                    'Clear undo list
                    ProjectOBJ.Undo.ClearAllUndo()
                    ' The project is saved at once to the new path, and the undo history is
                    ' emptied first so the import can't be undone.
                    btnSave_Click(Me, Nothing)

                    Dim wMsg As String = "The project has been converted to the new format." & vbCrLf & vbCrLf & "The new project path is: " & vbCrLf & wProjectFileName
                    MsgBox(wMsg, MsgBoxStyle.Information, "Load project")

                Else
                    MsgBox("Error creating project", , "Error")
                End If

            Else
                MsgBox("Error loading Easy audio mixer 1 project", MsgBoxStyle.Critical)
            End If

            Return True
        End If

    End Function

    ''' <summary>
    ''' Close current (if opened) porject & load a new one
    ''' </summary>
    ''' <param name="FileName">Project path</param>
    ''' <remarks>Additionally, you must show channel editor</remarks>
    Public Sub LoadProject(ByVal FileName As String)

        ' The same teardown as in CreateNewProject: the old project is deactivated and the editor
        ' closed before anything new is built.
        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.Deactivate()
            Me.TrackEditor.Project = Nothing
            ProjectOBJ = Nothing
        End If

        If Me.TrackEditor IsNot Nothing Then
            Me.TrackEditor.Close()
        End If

        ' After a conversion, CreateNewProject has already built the editor and project. Only the
        ' channel events are refreshed, and only if that editor still exists.
        If CheckAndConvert_EAM1Project(FileName) Then

            If Me.TrackEditor IsNot Nothing AndAlso Not Me.TrackEditor.IsDisposed Then
                Me.TrackEditor.UpdateAllChannelsEvents(False)
                Exit Sub
            End If
            Exit Sub

        End If

        'Show Track editor
        Me.TrackEditor = New frmTrackEditor()
        ' The editor must be registered with SaveFileManager before SaveFileManager.LoadProject
        ' runs.
        Me.TrackEditor.iMainFormObj = Me
        SaveFileManager.TrackEditor = Me.TrackEditor

        'Load project
        Dim x As ProjectClass
        ' Nothing means the load failed. The editor's Project is set before the check, so after a
        ' failure it holds Nothing and is never shown.
        x = SaveFileManager.LoadProject(FileName, Me)
        Me.TrackEditor.Project = x


        If x IsNot Nothing Then

            ProjectOBJ = x

            ' The path comes from the file actually opened. If it can't be set, ProjectOBJ keeps
            ' the loaded project but stays inactive.
            If ProjectOBJ.SetProjectPath(IO.Path.GetDirectoryName(FileName), True) = False Then
                MsgBox("LoadProject:Error setting project path", , "Error")
                Exit Sub
            Else
                ProjectOBJ.FileName = IO.Path.GetFileName(FileName)
            End If

            'Show track editor
            ProjectChannelEvents = ProjectOBJ.ChannelEventsHandler
            If Me.TrackEditor.Visible = False Then
                Me.TrackEditor.MdiParent = Me
                Me.TrackEditor.Show()
                Me.TrackEditor.WindowState = FormWindowState.Maximized
            End If

            'Activate project
            PlaybackCursor = ProjectOBJ.Cursor

            ProjectOBJ.Activate()

            Panel1IsHidden = Not ProjectOBJ.Settings.ShowBottomPanel

            Me.TrackEditor.UpdateChannelsControls()

            Me.TrackEditor.Width = Me.TrackEditor.Width + 1


            SelectedChannelID = -1
            'Update project length
            ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)

            'Update channel menu
            UpdateChannelsMenu()

            'Updates music & clip tab
            UpdateMusicTab()
            UpdateClipTab()

            'Updates channel tab
            UpdateChannelTab(-1)

            'Update record tooltip
            UpdateRecordButtonToolTip()

            ' Calls the solo/mute handler directly so the UI matches the loaded channel states.
            ProjectChannelEvents_ChannelSoloMuteChanged()
            Me.TrackEditor.UpdateVScrollbar()

            Me.TrackEditor.UpdateAllChannelsEvents(False)

            'Update video
            ProjectOBJ.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoChanged, Nothing)

            'Add file to MRU list
            GlobalSettings.MRUList.AddFileToMRU(FileName)

            For Each wChannel As AudioChannel In ProjectOBJ.AudioChannels
                ProjectOBJ.ChannelEventsHandler.RaiseEvent_ChannelAdded(wChannel.ID)
            Next

            ProjectLoadedORCreated()

        Else
            MsgBox("Error loading project", MsgBoxStyle.Critical, "Error")

        End If

    End Sub

    ''' <summary>
    ''' Any open keyboard controller window is closed, ignoring errors, and its reference dropped.
    ''' It is reopened through the menu handler when the setting asks for it, so it binds to the
    ''' current project.
    ''' </summary>
    Private Sub ProjectLoadedORCreated()
        'Show keyboard win
        If frmKeyboardControllerOBJ IsNot Nothing Then
            Try
                If frmKeyboardControllerOBJ.IsDisposed = False Then
                    frmKeyboardControllerOBJ.Close()
                End If
            Catch ex As Exception

            End Try
            frmKeyboardControllerOBJ = Nothing
        End If
        If GlobalSettings.MainWindow.ShowKeyboardController Then
            mnuKeyboardController_Click(Nothing, Nothing)
        End If

    End Sub

    Sub New()

        ' Runs before InitializeComponent, when none of the designer controls exist yet.
        Me.CheckSharewareStatus()

        ' This call is required by the designer.
        Try
            InitializeComponent()
        Catch ex As Exception
            ' A designer failure is only shown in a message box. The constructor goes on, so the
            ' form may be incomplete.
            MsgBox(ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnTestFastBounce_Click(sender As Object, e As EventArgs)

        ' The engine is stopped and freed only when nothing is playing or recording.
        If ProjectOBJ.IsPlayingOrRecording = False AndAlso ProjectOBJ.IsIdle Then
            ProjectOBJ.AudioEngineOBJ.Stop()
            ProjectOBJ.AudioEngineOBJ.Free(True, True)
        End If

        ProjectOBJ.AudioEngineOBJ.FastBounceObj.FilePath = "d:\temp\fastbounce.wav"
        With ProjectOBJ
            ' The total sample count comes from the project length read as a beat number,
            ' converted by the MIDI clock.
            .AudioEngineOBJ.FastBounceObj.TotalSamples = .AudioEngineOBJ.MidiClock.GetSample_From_BeatN(.Util.GetProjectLength, 0)
        End With


        ' The engine is set up in fast-bounce mode with the target file and sample count above,
        ' and Start is followed directly by Stop and Free.
        If ProjectOBJ.AudioEngineOBJ.Init(AudioEngine.AE.EngineRunMode_ENUM.FastBounce, 0) Then
            ProjectOBJ.AudioEngineOBJ.Start()
            ProjectOBJ.AudioEngineOBJ.Stop()

            ProjectOBJ.AudioEngineOBJ.Free(False, True)
        End If

    End Sub

#Region "Export file"
    Private Sub mnuExportTo_Click(sender As Object, e As System.EventArgs)

        If ProjectOBJ Is Nothing Then Exit Sub

        ' Playback is stopped before the length check and before the engine is freed below.
        If ProjectOBJ.IsPlayingOrRecording Then
            ProjectOBJ.StopPlayback(False)
        End If

        ' A zero-length project has nothing to export, so the dialog is not opened.
        If ProjectOBJ.Util.GetProjectLength = 0 Then
            MsgBox("Project is empty", , "Easy audio mixer")
            Exit Sub
        End If

        If CheckRegistrationClass.IsFullVersion = False Then
            MsgBox("You are running the shareware version of this software." & vbCrLf & "The exported audio file will be muted every 15 seconds.", MsgBoxStyle.Information, "Easy audio mixer")
        End If


        '4.1. Stop project if not running
        If ProjectOBJ.IsIdle Then
            ProjectOBJ.AudioEngineOBJ.Stop()
            ProjectOBJ.AudioEngineOBJ.Free(True, True)
        End If

        '4.2. Disable main vol
        If ProjectOBJ.AudioEngineOBJ.Initialized Then
            ProjectOBJ.AudioEngineOBJ.Free(True, True)
        End If
        Dim wExportFrm As New frmEAMExport
        wExportFrm.wProject = ProjectOBJ
        wExportFrm.ShowDialog(Me)

    End Sub
#End Region

#Region "EventWin32"

    Private Sub timerSelectionScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

#End Region 'EventWin32

#Region "Effects"

#End Region

#Region "Resize Controls"

    Private Sub TabPageMusic_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Pins the add button 8 pixels above the tab's bottom and ends the events view 16 pixels
        ' above the button. For example, a client height of 400 and a button height of 23 give a
        ' button top of 369 and a view height of 353.
        btnChnTAB_AddMusicFile.Top = TabPageMusic.ClientRectangle.Height - btnChnTAB_AddMusicFile.Height - 8
        MusicEventsView1.Height = btnChnTAB_AddMusicFile.Top - 16

    End Sub

#End Region

#Region "File menu"


    Private Sub FileToolStripMenuItem_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Items As System.Windows.Forms.ToolStripItemCollection
        ' The recent-files submenu is cleared and rebuilt each time the File menu opens. Each
        ' item's text is the full path, which MRUItem_Click reads back.
        Items = Me.mnuRecent.DropDownItems
        Items.Clear()

        For Each Item As String In GlobalSettings.MRUList.Files
            Items.Add(Item, Nothing, AddressOf MRUItem_Click)
        Next
        Items = Nothing
    End Sub

    Public Sub MRUItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Cancel in the save-changes dialog keeps the current project open. Yes and No both go on
        ' to load the chosen file.
        Dim Res As MsgBoxResult = Project.SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True)
        If Res <> MsgBoxResult.Cancel Then
            LoadProject(CType(sender, System.Windows.Forms.ToolStripItem).Text)
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub


#End Region

#Region "Edit menu"

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub EditToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(sender)
        If ProjectOBJ IsNot Nothing Then

        End If
    End Sub

    ''' <summary>
    ''' Enables or disables only ToolStripMenuItem children, according to whether a project is open.
    ''' Separators and other item types are left as they are.
    ''' </summary>
    Private Sub pvSetDropDownMenuStatus(ByVal wMenu As System.Windows.Forms.ToolStripMenuItem)
        Dim HasObj As Boolean = True
        If ProjectOBJ Is Nothing Then
            HasObj = False
        End If

        Dim wObj As Object
        For f As Integer = 0 To wMenu.DropDownItems.Count - 1
            wObj = wMenu.DropDownItems(f)
            If TypeOf wObj Is System.Windows.Forms.ToolStripMenuItem Then
                CType(wObj, System.Windows.Forms.ToolStripMenuItem).Enabled = HasObj
            End If
        Next f

    End Sub


#End Region

#Region "Channel menu"

    Private Sub ChannelToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(sender)
        ' The channel entries are rebuilt from the current project each time the menu opens.
        If ProjectOBJ IsNot Nothing Then
            UpdateChannelsMenu()
        End If
    End Sub


#End Region

#Region "Instruments menu"

    Private Sub mnuInstruments_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pvSetDropDownMenuStatus(sender)
        If ProjectOBJ IsNot Nothing Then

        End If
    End Sub
#End Region


    Private Sub ConfigurationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Configuration can't be opened during playback or recording. Otherwise the engine is
        ' stopped before the modal configuration window opens.
        If ProjectOBJ IsNot Nothing AndAlso ProjectOBJ.IsPlayingOrRecording Then
            Exit Sub
        End If

        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.StopEngine()
        End If

        Dim EAMConfigForm As New frmEAMConfig
        EAMConfigForm.ShowDialog(Me)
    End Sub

End Class
