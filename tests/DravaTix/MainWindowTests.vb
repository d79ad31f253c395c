Imports GlobalDefinitions

''' <summary>
''' The main window's project jobs, run through its own handlers as its menus and buttons run them:
''' the start page, adding a music file, saving at close, and opening the project again.
''' </summary>
<Collection("AudioEngine")>
Public Class MainWindowTests

    Friend Shared Function ProjectOf(ByVal Main As DravaTix.frmMain) As Project.ProjectClass
        ' Private ProjectOBJ is Nothing until a project is open, which the WaitFor loops in this
        ' class poll for.
        Return DirectCast(MainWindowHarness.GetField(Main, "ProjectOBJ"), Project.ProjectClass)
    End Function

    ''' <summary>File > New, a name typed on the start page and Create.</summary>
    Friend Shared Function NewProject(ByVal H As MainWindowHarness, ByVal Main As DravaTix.frmMain, ByVal Name As String) As Project.ProjectClass
        ' Queued before the New handler runs, because the start page opens inside it and the
        ' harness timer answers it there.
        H.OnForm(Of DravaTix.frmEAMStartMenu2)(Sub(f)
                                                  MainWindowHarness.Control(Of TextBox)(f, "txtProjectName").Text = Name
                                                  MainWindowHarness.Control(Of Button)(f, "btnNewProject").PerformClick()
                                              End Sub)
        ' A new project whose default input does not exist asks for one.
        H.OnForm(Of DravaTix.frmChooseInput)(Sub(f) f.Close())
        ' Right after the call returns the project may not be set yet, so the next line waits for
        ' it.
        MainWindowHarness.Run(Main, "NewToolStripMenuItem_Click", Main, EventArgs.Empty)
        MainWindowHarness.WaitFor("step 1", Function() ProjectOf(Main) IsNot Nothing)
        MainWindowHarness.Pump(300)
        Return ProjectOf(Main)
    End Function

    ''' <summary>The bottom panel's "Add music file": the file picked in the audio library, added at the cursor.</summary>
    Private Shared Sub AddMusicFile(ByVal H As MainWindowHarness, ByVal Main As DravaTix.frmMain, ByVal Wav As String)
        H.OnForm(Of DravaTix.frmAudioLibrary)(Sub(f)
                                                 f.SelectedFile = Wav
                                                 f.DialogResult = DialogResult.OK
                                             End Sub)
        H.OnForm(Of CommonForms.frmAddAudioFile)(Sub(f) MainWindowHarness.Control(Of Button)(f, "btnAdd").PerformClick())
        ' The handler is called with no sender and no arguments, so it needs neither to add the
        ' file.
        MainWindowHarness.Run(Main, "btnChnTAB_AddMusicFile_Click", Nothing, Nothing)
    End Sub

    Private Shared Function MusicClips(ByVal P As Project.ProjectClass) As String()
        ' Gathers clip titles from every music channel, in channel order; a clip's title is its
        ' file name without the extension, as the "tone" checks show.
        Return P.AudioChannels.Where(Function(c) c.IsMusicChannel).SelectMany(Function(c) c.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)()).Select(Function(ev) ev.Title).ToArray()
    End Function

    ''' <summary>A saved project with the tone on its music channel; the window is closed again.</summary>
    Private Shared Function SavedSong(ByVal H As MainWindowHarness, ByVal Name As String) As String
        Dim Main = H.StartMainWindow()
        NewProject(H, Main, Name)
        Dim Wav As String = IO.Path.Combine(H.Folder, "tone.wav")
        MainWindowHarness.MakeWav(Wav, 2)
        AddMusicFile(H, Main, Wav)
        ' The save handler returns True once the project has been saved.
        Assert.True(CBool(MainWindowHarness.Run(Main, "btnSave_Click", Main, EventArgs.Empty)))
        Main.Close()
        ' After the save no question is answered, so the window is expected to close without
        ' asking.
        MainWindowHarness.WaitFor("step 2", Function() Main.IsDisposed)
        ' The start page puts a new project in a folder of its own name under ProjectsFolder, as
        ' the first test checks.
        Return IO.Path.Combine(H.ProjectsFolder, Name, Name & ".dravatix")
    End Function

    <Fact>
    Public Sub NewProjectFromTheStartPageGetsAMusicFileAndIsSavedAtClose()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            ' Start-up with no start page and an empty recent list leaves the window without a
            ' project.
            Assert.Null(ProjectOf(Main))

            Dim P = NewProject(H, Main, "Song")
            Dim ProjectFile As String = IO.Path.Combine(H.ProjectsFolder, "Song", "Song.dravatix")
            ' The project keeps its folder with backslashes; they are turned into slashes before
            ' comparing with the harness path.
            Assert.Equal(ProjectFile, P.MainPath.Replace("\", "/") & "/" & P.FileName)
            Assert.Same(P, Main.TrackEditor.Project)
            ' A new project starts with three audio channels.
            Assert.Equal(3, P.AudioChannels.Count)

            Dim Wav As String = IO.Path.Combine(H.Folder, "tone.wav")
            MainWindowHarness.MakeWav(Wav, 2)
            AddMusicFile(H, Main, Wav)
            Assert.Equal({"tone"}, MusicClips(P))

            ' Closing asks to save the changes, and Yes saves them.
            H.OnMessageBox("Yes")
            Main.Close()
            MainWindowHarness.WaitFor("step 3", Function() Main.IsDisposed)
            ' Every queued answer was used, including the input chooser and the Yes.
            Assert.Equal(0, H.Unanswered)
            ' The saved project file is checked for the clip's title element.
            Assert.Contains("<Title>tone</Title>", IO.File.ReadAllText(ProjectFile))
        End Using
    End Sub

    <Fact>
    Public Sub SavedProjectOpensFromFileOpenAndFromTheRecentList()
        Using H As New MainWindowHarness
            Dim ProjectFile As String = SavedSong(H, "Song")

            Dim Main = H.StartMainWindow()
            H.OnFileDialog(ProjectFile)
            MainWindowHarness.Run(Main, "mnuOpen_Click", Main, EventArgs.Empty)
            MainWindowHarness.WaitFor("step 4", Function() ProjectOf(Main) IsNot Nothing)
            Assert.Equal({"tone"}, MusicClips(ProjectOf(Main)))
            Main.Close()
            MainWindowHarness.WaitFor("step 5", Function() Main.IsDisposed)

            ' The next start opens the first recent project by itself, and its start page lists it.
            GlobalSettings.MainWindow.ShowNewPageAtStartUp = True
            GlobalSettings.SaveSettings()
            Dim Listed As String = Nothing
            Dim FirstOpened As Project.ProjectClass = Nothing
            H.OnForm(Of DravaTix.frmEAMStartMenu2)(Sub(f)
                                                      ' The start page's own main window already holds the
                                                      ' recent project it opened by itself at start-up.
                                                      FirstOpened = ProjectOf(f.frmMainObj)
                                                      Dim wList = MainWindowHarness.Control(Of ListBox)(f, "lstRecent")
                                                      Listed = CStr(wList.Items(0))
                                                      wList.SelectedIndex = 0
                                                      MainWindowHarness.Control(Of Button)(f, "btnOpenRecent").PerformClick()
                                                  End Sub)
            Main = H.StartMainWindow()
            ' Open Recent makes a new project object, so the wait ends when the window's project
            ' differs from the one it opened first.
            MainWindowHarness.WaitFor("opened from the start page", Function() FirstOpened IsNot Nothing AndAlso ProjectOf(Main) IsNot FirstOpened)
            Assert.Equal({"tone"}, MusicClips(FirstOpened))
            Assert.Equal(ProjectFile, Listed)
            Assert.Equal({"tone"}, MusicClips(ProjectOf(Main)))
        End Using
    End Sub

    <Fact>
    Public Sub SavedProjectOpensFromTheCommandLine()
        Using H As New MainWindowHarness
            Dim ProjectFile As String = SavedSong(H, "Tune")
            ' Waits until the title of the window just closed is gone from the X window tree, so
            ' the check below cannot match it.
            MainWindowHarness.WaitFor("closed window gone", Function() Not WindowNames().Contains("Easy audio mixer - Tune"), 10)
            Dim Exe As String = GetType(DravaTix.frmMain).Assembly.Location
            ' Runs the program's assembly under mono with the project file as its only argument.
            Using Program As Process = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ """ & ProjectFile & """") With {.UseShellExecute = False})
                Try
                    ' The window's title names the project once it is open.
                    MainWindowHarness.WaitFor("step 7", Function() WindowNames().Contains("Easy audio mixer - Tune"), 60)
                Finally
                    ' The separate program is ended whether the title appeared or the wait timed
                    ' out.
                    Program.Kill()
                End Try
            End Using
        End Using
    End Sub

    Private Shared Function WindowNames() As String
        ' xwininfo -root -tree prints every X window with its name; callers search that raw text.
        Dim Info As New ProcessStartInfo("xwininfo", "-root -tree") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using P As Process = Process.Start(Info)
            Dim Text As String = P.StandardOutput.ReadToEnd()
            P.WaitForExit()
            Return Text
        End Using
    End Function

    <Fact>
    Public Sub ClosingWithCancelKeepsTheWindowAndItsProject()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = NewProject(H, Main, "Song")
            ' A new music channel gives the project unsaved changes, so closing asks the question.
            MainWindowHarness.Run(Main, "mnuAddMusicChannel_Click", Nothing, Nothing)
            H.OnMessageBox("Cancel")
            Main.Close()
            MainWindowHarness.Pump(500)
            ' Cancel stops the close, so the form is still alive 500 ms later with the same
            ' project and FormIsClosing back at False.
            Assert.False(Main.IsDisposed)
            Assert.Same(P, ProjectOf(Main))
            Assert.False(Main.FormIsClosing)
        End Using
    End Sub

    <Fact>
    Public Sub StartPageRefusesAnEmptyNameAndNumbersATakenOne()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            ' A folder already named Song makes the name taken.
            IO.Directory.CreateDirectory(IO.Path.Combine(H.ProjectsFolder, "Song"))
            Dim Refused As Boolean
            H.OnForm(Of DravaTix.frmEAMStartMenu2)(Sub(f)
                                                      ' This OK answers the notice that Create with an
                                                      ' empty name brings up, so it is queued just before
                                                      ' that click.
                                                      H.OnMessageBox("OK")
                                                      MainWindowHarness.Control(Of Button)(f, "btnNewProject").PerformClick()
                                                      ' Still visible after the click means the empty name
                                                      ' was refused.
                                                      Refused = f.Visible
                                                      MainWindowHarness.Control(Of TextBox)(f, "txtProjectName").Text = "Song"
                                                      MainWindowHarness.Control(Of Button)(f, "btnNewProject").PerformClick()
                                                  End Sub)
            H.OnForm(Of DravaTix.frmChooseInput)(Sub(f) f.Close())
            MainWindowHarness.Run(Main, "NewToolStripMenuItem_Click", Main, EventArgs.Empty)
            MainWindowHarness.WaitFor("step 8", Function() ProjectOf(Main) IsNot Nothing)
            Assert.True(Refused)
            ' The taken name gets " (1)" added.
            Assert.Equal("Song (1).dravatix", ProjectOf(Main).FileName)
        End Using
    End Sub

    <Fact>
    Public Sub TrackEditorStaysOpenWhileAProjectIsOpen()
        ' The editor closes only with the main window (FormIsClosing starts False).
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            NewProject(H, Main, "Song")
            Dim Editor = Main.TrackEditor
            Editor.Close()
            MainWindowHarness.Pump(300)
            ' Closing the editor while a project is open leaves it neither disposed nor hidden.
            Assert.False(Editor.IsDisposed)
            Assert.True(Editor.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub ShowingAChannelInTheBottomPanelAddsNoUndoStep()
        ' The EQ and noise gate buttons are set to the channel's state in code; only a click loads a preset.
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = NewProject(H, Main, "Song")
            For Each Chn In P.AudioChannels
                ' Each channel is shown in the bottom panel once, by ID.
                MainWindowHarness.Run(Main, "UpdateChannelTab", Chn.ID)
            Next
            ' An empty undo caption means no step was recorded while the channels were shown.
            Assert.Equal("", P.Undo.UndoCaption)
        End Using
    End Sub

    <Fact>
    Public Sub TrialDateFileIsMadeInItsFolderAtTheFirstStart()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "DravaTixTrial-" & Guid.NewGuid().ToString("N"))
        Dim Saved As String = DravaTix.CheckRegistrationClass.InstallCheckPath
        ' The path is given with a backslash; the check below looks for the file with the
        ' platform's separator.
        DravaTix.CheckRegistrationClass.InstallCheckPath = Folder & "\pathcheck2.dat"
        Try
            ' On a first start, with no date file yet, the check returns 0 and creates the file,
            ' and its folder with it.
            Assert.Equal(0, DravaTix.CheckRegistrationClass.CheckInstallDate())
            Assert.True(IO.File.Exists(IO.Path.Combine(Folder, "pathcheck2.dat")))
        Finally
            ' The shared path is put back even when an assertion fails, before the temporary
            ' folder is deleted.
            DravaTix.CheckRegistrationClass.InstallCheckPath = Saved
            IO.Directory.Delete(Folder, True)
        End Try
    End Sub

End Class
