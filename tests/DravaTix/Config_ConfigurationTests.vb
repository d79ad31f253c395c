Imports GlobalDefinitions
Imports H_ = Tests.MainWindowHarness

''' <summary>
''' Options > Configuration (driver, output, default input, music-library folders), kept from one
''' run of the main window to the next with the music library it scans; and Options > Audio input,
''' the input choice with its level meter, on the DirectShow driver's record device.
''' </summary>
<Collection("AudioEngine")>
Public Class Config_ConfigurationTests
    Implements IDisposable

    Private ReadOnly H As New MainWindowHarness
    Private Music As String

    Public Sub Dispose() Implements IDisposable.Dispose
        H.Dispose()
        If Music IsNot Nothing Then IO.Directory.Delete(Music, True)
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Nothing)
    End Sub

    ''' <summary>The window closed and started again, with the library as a new program run has it.</summary>
    Private Function Restart(ByVal Main As DravaTix.frmMain) As DravaTix.frmMain
        Main.Close()
        H_.WaitFor("closed", Function() Main.IsDisposed)
        DravaTix.GlobalObjs.MusicLibrary = New DravaTix.MusicLibraryClass
        Return H.StartMainWindow()
    End Function

    <Fact>
    Public Sub ConfigurationAndTheMusicLibraryAreKeptAcrossRuns()
        ' Outside the harness's hidden folder: the folder dialog lists no hidden folders.
        Music = IO.Path.Combine(IO.Path.GetTempPath(), "DravaTixMusic-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(Music, "Live"))
        H_.MakeWav(IO.Path.Combine(Music, "Some Artist-A Song.wav"), 1)
        H_.MakeWav(IO.Path.Combine(Music, "Live", "Encore.wav"), 1)
        DravaTix.GlobalObjs.MusicLibrary = New DravaTix.MusicLibraryClass
        ' Written as the system writes paths, as the program's own settings folder is, so that the
        ' library file's name pattern is split from its folder.
        GlobalSettings.SettingsPath = IO.Path.Combine(H.Folder, "Settings")
        Dim Main = H.StartMainWindow()
        Dim Input As String = Nothing
        H.OnForm(Of DravaTix.frmEAMConfig)(
            Sub(f)
                H.OnMessageBox("OK")
                H_.Control(Of CheckBox)(f, "chkAsio").Checked = False
                H_.Control(Of ListBox)(f, "ListBox2").SelectedItem = "Default"
                Dim Inputs = H_.Control(Of ListBox)(f, "ListBox1")
                Inputs.SelectedIndex = Inputs.Items.Count - 1
                Input = Inputs.SelectedItem.ToString()
                DirectCast(H_.GetField(f, "FolderBrowserDialog1"), FolderBrowserDialog).SelectedPath = Music
                H.OnForm(Function(d) d.GetType().Name = "DialogForm", Sub(d) d.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick())
                H_.Control(Of TabControl)(f, "TabControl1").SelectedIndex = 1
                H_.Control(Of Button)(f, "btnAddMusicPath").PerformClick()
                H_.Control(Of Button)(f, "btnOK").PerformClick()
            End Sub)
        H_.Run(Main, "ConfigurationToolStripMenuItem_Click", Main, EventArgs.Empty)
        Assert.Equal(0, H.Unanswered)

        Main = Restart(Main)
        Assert.Equal(AudioEngine.AE.DriverMode_Enum.WDM, GlobalSettings.Engine.AudioMode)
        Assert.Equal("Default", GlobalSettings.Engine.WDM.DeviceName)
        Assert.Equal(Input, GlobalSettings.Engine.DefaultInput)
        Assert.Equal("|" & Music, DravaTix.GlobalObjs.MusicLibrary.GetScanDirsString())
        DravaTix.GlobalObjs.MusicLibrary.ScanNewFiles(False)

        Main = Restart(Main)
        Dim Files = DravaTix.GlobalObjs.MusicLibrary.AudioFilesList.Cast(Of DravaTix.MusicLibraryFileHolder)().OrderBy(Function(f) f.FilePath).ToList()
        Assert.Equal({"Encore", "A Song"}, Files.Select(Function(f) f.Title).ToArray())
        Assert.Equal("Some Artist", Files(1).Artist)
    End Sub

    <Fact>
    Public Sub InputChoiceShowsTheInputsChannelsAndTheSelectedOnesLevel()
        GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM
        GlobalSettings.Engine.DefaultInput = "Line In LEFT"
        GlobalSettings.SaveEngineSettings()
        Dim Wav As String = IO.Path.Combine(H.Folder, "voice.wav")
        H_.MakeWav(Wav, 30)
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Wav)
        Dim Main = H.StartMainWindow()
        Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "Rec", "Rec.dravatix"), True)
        Dim Shown As New List(Of String())
        Dim Level As Double
        H.OnForm(Of DravaTix.frmChooseInput)(
            Sub(f)
                Dim View = H_.Control(Of ListView)(f, "ListView1")
                Dim Rows = Function() View.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "|" & i.SubItems(1).Text).ToArray()
                Shown.Add(Rows())
                H_.Control(Of CheckBox)(f, "chkShowAllChannels").Checked = True
                Shown.Add(Rows())
                View.Items.Cast(Of ListViewItem)().Last().Selected = True
                Dim Meter = H_.Control(Of Panel)(f, "Panel1")
                H_.WaitFor("level", Function() Meter.Tag IsNot Nothing AndAlso CDbl(Meter.Tag) > 0)
                H_.Pump(300)
                Level = CDbl(Meter.Tag)
                H_.Control(Of Button)(f, "BtnSet").PerformClick()
            End Sub)
        H_.Run(Main, "InputToolStripMenuItem_Click", Main, EventArgs.Empty)
        ' A line input is offered in stereo; all its channels when asked.
        Assert.Equal({"Line In|Stereo"}, Shown(0))
        Assert.Equal({"Line In|Mono (Left)", "Line In|Mono (Right)", "Line In|Stereo"}, Shown(1))
        ' The tone's average level (peaks of 8000 of 32767) is about -16 dB: 24 dB up the 40 dB meter.
        Assert.InRange(Level, 21, 27)
        Assert.Equal("Line In STEREO", GlobalSettings.Engine.DefaultInput)
    End Sub

End Class
