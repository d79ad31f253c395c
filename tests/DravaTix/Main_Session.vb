Imports GlobalDefinitions

''' <summary>
''' The main window started as the program starts, on the WDM engine whose record device plays a
''' WAV file, with a new project made by frmMain.CreateNewProject (what the start page calls).
''' </summary>
Friend Class MainSession
    Implements IDisposable

    Public ReadOnly H As New MainWindowHarness
    Public ReadOnly Main As DravaTix.frmMain
    Public AskedForInput As Boolean

    Public Sub New()
        GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.WDM
        GlobalSettings.Engine.DefaultInput = "Line In STEREO"
        GlobalSettings.SaveSettings()
        Dim InputWav As String = IO.Path.Combine(H.Folder, "input.wav")
        MainWindowHarness.MakeWav(InputWav, 30)
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", InputWav)
        Main = H.StartMainWindow()
        ' The default input exists, so the new project should ask for none; one that opens is closed.
        Dim Guard As New Timer With {.Interval = 100}
        AddHandler Guard.Tick, Sub()
                                   For Each f In Application.OpenForms.OfType(Of DravaTix.frmChooseInput)().ToList()
                                       AskedForInput = True
                                       f.Close()
                                   Next
                               End Sub
        Guard.Start()
        Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "Song", "Song.dravatix"), True)
        Guard.Dispose()
        MainWindowHarness.Pump(300)
    End Sub

    Public ReadOnly Property P As Project.ProjectClass
        Get
            Return MainWindowTests.ProjectOf(Main)
        End Get
    End Property

    ''' <summary>Calls the main window's handler Name as its button or menu item does (sender, EventArgs).</summary>
    Public Function Click(ByVal Name As String, Optional ByVal Sender As Object = Nothing) As Object
        Return MainWindowHarness.Run(Main, Name, Sender, EventArgs.Empty)
    End Function

    ''' <summary>A control or menu item of the main window by its name (they are Friend).</summary>
    Public Function Part(ByVal Name As String) As Object
        Return MainWindowHarness.GetField(Main, Name)
    End Function

    ''' <summary>Record pressed, about Seconds of input, Record pressed again (which stops).</summary>
    Public Sub Take(ByVal Seconds As Double)
        Click("ibtnRecord_ButtonClick")
        Assert.True(P.IsRecording)
        MainWindowHarness.Pump(CInt(Seconds * 1000))
        Click("ibtnRecord_ButtonClick")
        Assert.False(P.IsPlayingOrRecording)
    End Sub

    Public Function Channel(ByVal Name As String) As Project.AudioChannel
        Return P.AudioChannels.First(Function(c) c.ChannelName = Name)
    End Function

    ''' <summary>Removes a channel as the main window's video removal does (the editor drops its row).</summary>
    Public Sub RemoveChannel(ByVal Chn As Project.AudioChannel)
        P.Edit.Track.RemoveChannel(Chn.ID)
        P.RaiseEvent_UpdateTracksView(Me)
        MainWindowHarness.Pump(200)
    End Sub

    Public Shared Function Clips(ByVal Chn As Project.AudioChannel) As List(Of AudioEngine.WaveEventClass)
        Return Chn.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().OrderBy(Function(e) e.BeatPos).ToList()
    End Function

    ''' <summary>A WAV tone of the given length added at BeatPos, as the add-file dialog adds it.</summary>
    Public Function AddClip(ByVal Chn As Project.AudioChannel, ByVal BeatPos As Double, ByVal Seconds As Double) As AudioEngine.WaveEventClass
        Dim Wav As String = IO.Path.Combine(H.Folder, "tone" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".wav")
        MainWindowHarness.MakeWav(Wav, Seconds)
        Main.AddAudioFile(New AudioEngine.AudioFileInfo(Wav), Chn, BeatPos, False)
        MainWindowHarness.Pump(200)
        Return Clips(Chn).First(Function(e) e.BeatPos = BeatPos)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        H.Dispose()
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Nothing)
    End Sub

End Class
