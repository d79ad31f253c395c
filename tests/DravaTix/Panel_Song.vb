''' <summary>
''' The main window with a new project whose music channel holds two clips of WAV tones, one
''' after the other, as the bottom panel's tests start from; and the panel's handlers called as
''' its controls call them.
''' </summary>
Friend Class PanelSong
    Public ReadOnly Main As DravaTix.frmMain
    Public ReadOnly P As Project.ProjectClass
    Public ReadOnly Music As Project.AudioChannel
    Public ReadOnly Recording As Project.AudioChannel
    Public ReadOnly Clips As New List(Of AudioEngine.WaveEventClass)

    Public Sub New(ByVal H As MainWindowHarness)
        Main = H.StartMainWindow()
        ' The engine's first input is the default input, so that no one is asked for.
        GlobalDefinitions.GlobalSettings.Engine.DefaultInput = AudioEngine.AE.ASIOInputs(0).DisplayName
        Assert.True(Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "Song", "Song.dravatix"), True))
        MainWindowHarness.Pump(300)
        P = Main.TrackEditor.Project
        Music = P.AudioChannels.First(Function(c) c.IsMusicChannel)
        Recording = P.AudioChannels.First(Function(c) c.Type = Project.AudioChannel.AudioChannelType.Input)
        Dim Pos As Double = 0
        For Each Name As String In {"tone1", "tone2"}
            Dim Wav As String = IO.Path.Combine(H.Folder, Name & ".wav")
            MainWindowHarness.MakeWav(Wav, 2)
            Main.pvAddAudioFile(New AudioEngine.AudioFileInfo(Wav), Music, Pos, False)
            Clips.Add(Music.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Last())
            Pos = Clips.Last().GetEndBeatN(P.AudioEngineOBJ.MidiClock)
        Next
        MainWindowHarness.Pump(200)
    End Sub

    ''' <summary>A click on the channel's title selects it and shows it in the channel tab.</summary>
    Public Sub SelectChannel(ByVal Chn As Project.AudioChannel)
        P.Util.ClearChannelSelection()
        Chn.Selected = True
        P.ChannelEventsHandler.handlerChannelSelected(Chn.ID)
        MainWindowHarness.Pump(100)
    End Sub

    ''' <summary>A click on clips in the editor selects them; the clip tab follows.</summary>
    Public Sub SelectClips(ParamArray Selected() As AudioEngine.WaveEventClass)
        For Each ev In Clips
            Main.TrackEditor.MusicTab_SelectEvent(ev.ID, Selected.Contains(ev))
        Next
        Run("TrackEditor_Editor_SelectionChanged")
    End Sub

    Public Function Run(ByVal Handler As String, ParamArray Args() As Object) As Object
        Return MainWindowHarness.Run(Main, Handler, Args)
    End Function

    Public Function Field(Of T)(ByVal Name As String) As T
        Return DirectCast(MainWindowHarness.GetField(Main, Name), T)
    End Function

    ''' <summary>The channel's inserts, by path ("gf:Compressor").</summary>
    Public Shared Function Inserts(ByVal Chn As Project.AudioChannel) As String()
        Return Chn.AudioEngineChannel.FXList.Select(Function(fx) fx.Info.dllPath).ToArray()
    End Function

    Public Shared Function ClipEffects(ByVal ev As AudioEngine.WaveEventClass) As String()
        Return Enumerable.Range(0, ev.FXSettings.FXCount).Select(Function(i) ev.FXSettings.FXList(i).DisplayName).ToArray()
    End Function

    ''' <summary>The preset file a quick button loads, where the build installs them.</summary>
    Public Shared Function QuickPreset(ByVal Folder As String, ByVal File As String) As String
        Return GlobalDefinitions.Util.GetAbsolutePath(GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH & "\g.f. " & Folder & "\" & File, False)
    End Function
End Class

''' <summary>The VB input box, a plain form known by its title, answered as a user answers it.</summary>
Friend Module PanelInputBox
    <System.Runtime.CompilerServices.Extension()>
    Friend Sub OnInputBox(ByVal H As MainWindowHarness, ByVal Title As String, ByVal Text As String)
        H.OnForm(Function(f) f.Text = Title, Sub(f)
                                                 f.Controls.OfType(Of TextBox)().First().Text = Text
                                                 f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                                             End Sub)
    End Sub
End Module
