Imports GlobalDefinitions
Imports H_ = Tests.MainWindowHarness

''' <summary>
''' Options > Plug-ins (the scanned plug-ins and their choices), Help > About, the auto-tuner
''' button's window, and the FFT its analysis runs on (Debian's FFTW through the program's dllmap).
''' </summary>
<Collection("AudioEngine")>
Public Class Setup_PlugInsAboutAutoTunerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test and disposes it afterwards, so every
    ''' test gets its own harness.
    ''' </summary>
    Private ReadOnly H As New MainWindowHarness

    Public Sub Dispose() Implements IDisposable.Dispose
        H.Dispose()
        ' The plug-in test sets ResetVST through the dialog's reset box, and this puts it back to
        ' False so the flag does not carry into the next test of the shared "AudioEngine"
        ' collection.
        GlobalSettings.ExitTasks.ResetVST = False
    End Sub

    <Fact>
    Public Sub PlugInSetupListsTheScannedPlugInsAndKeepsTheChoices()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(DravaTix.frmMain).Assembly.Location), "VSTPlugins")
        ' The plug-in folder beside the program's assembly is added to the scan paths and saved
        ' before the main window starts.
        GlobalSettings.Engine.VSTPaths.Add(Folder)
        GlobalSettings.SaveEngineSettings()
        Dim Main = H.StartMainWindow()
        ' A default input is set before the project is made, as PanelSong does, so creating it
        ' asks for none.
        GlobalSettings.Engine.DefaultInput = "In 1"
        Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "Fx", "Fx.dravatix"), True)
        Dim Rows() As String = Nothing
        ' The dialog is modal, so its handling is registered before the menu handler opens it. The
        ' callback records each row as its subitem texts joined with "|", unchecks the first row,
        ' ticks reset, and then presses OK.
        H.OnForm(Of DravaTix.frmVSTSetup)(
            Sub(f)
                Dim View = H_.Control(Of ListView)(f, "ListView1")
                Rows = View.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
                View.Items(0).Checked = False
                H_.Control(Of CheckBox)(f, "chkResetData").Checked = True
                ' The message-box answer is queued before the OK click so that it is ready for the
                ' box the click brings up.
                H.OnMessageBox("OK")
                H_.Control(Of Button)(f, "OK_Button").PerformClick()
            End Sub)
        H_.Run(Main, "mnuVSTPlugins_Click", Main, EventArgs.Empty)
        ' The scan found one plug-in, and its four columns were read before the checkbox change.
        Assert.Equal({"Stand-in Gain|StandInGain.dll|Yes|2400"}, Rows)
        Assert.False(Vsts.VSTList.Single(Function(v) v.DisplayName = "Stand-in Gain").Enabled)
        Assert.Equal({Folder}, GlobalSettings.Engine.VSTPaths.ToArray())
        Assert.True(GlobalSettings.ExitTasks.ResetVST)
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionTheLicenceStateAndTheAudioEngine()
        Dim Main = H.StartMainWindow()
        Dim Shown() As String = Nothing
        H.OnForm(Of DravaTix.frmEAMAbout)(
            Sub(f)
                ' The three labels are read while the form is open, before OK closes it.
                Shown = {"LabelProductName", "LabelUserName", "TextBoxDescription"}.Select(Function(n) H_.Control(Of Control)(f, n).Text).ToArray()
                H_.Control(Of Button)(f, "OKButton").PerformClick()
            End Sub)
        H_.Run(Main, "mnuAbout_Click", Main, EventArgs.Empty)
        Assert.EndsWith("(64 bit)", Shown(0))
        Assert.Equal("Shareware version", Shown(1))
        ' The description carries the BASS version as the hex form of BASS_GetVersion.
        Assert.Contains("BASS " & Hex(AudioEngine.Bass.BassModule.BASS_GetVersion()), Shown(2))
    End Sub

    <Fact>
    Public Sub AutoTunerButtonOpensTheAutoTuner()
        Dim Main = H.StartMainWindow()
        H_.Run(Main, "btnLoadAutoTuner_Click", Main, EventArgs.Empty)
        ' Only the presence of a visible form of type frmAutoTuner among the open forms is
        ' checked.
        Assert.Contains("frmAutoTuner", Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).Select(Function(f) f.GetType().Name))
    End Sub

    <Fact>
    Public Sub FftFindsATonesFrequencyBin()
        Using Fft As New DravaTix.FFTwClass
            Fft.Init(DravaTix.FFTwClass.ModeEnum.RealToComplex, 1024, DravaTix.FFTwClass.flag_FFTW_ESTIMATE)
            For i As Integer = 0 To 1023
                ' There are exactly 8 whole sine cycles across the 1024 samples, so all the energy
                ' falls in frequency bin 8.
                Fft.inArray(i) = Math.Sin(2 * Math.PI * 8 * i / 1024)
            Next
            Fft.DoFFT()
            Dim Magnitudes() As Double = Fft.GetMagnitudeDouble_OutArray()
            Assert.Equal(8, Array.IndexOf(Magnitudes, Magnitudes.Max()))
            ' An unscaled DFT of a unit sine gives N/2 = 512 at its bin, so 0.5 means the
            ' magnitudes are expected divided by N = 1024; it is checked to 6 decimals.
            Assert.Equal(0.5, Magnitudes(8), 6)
        End Using
    End Sub

End Class
