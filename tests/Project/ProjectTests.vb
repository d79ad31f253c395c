Imports System.IO
Imports AudioEngine
Imports GlobalDefinitions
Imports Project
Imports VSTManager
Imports AudioChannel = Project.AudioChannel

''' <summary>
''' The project's jobs through ProjectClass, as the main program drives it: a new project with its
''' default channels, channels, clips, clipboard, automation and their undo, save and load, import,
''' transport, recording, export and clean-up. The engine runs on the stand-in devices; the settings
''' and the plug-in list are shared, so this collection runs alone.
''' </summary>
<Collection("Project")>
Public Class ProjectTests
    Implements IDisposable

    ''' <summary>
    ''' Sample rate of every generated wave, and the factor that turns seconds into frame positions
    ''' in exported files: 0.5 s is frame 22050.
    ''' </summary>
    Private Const Rate As Integer = 44100
    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own folder
    ''' under the temp path; Dispose deletes it.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dravatix-project-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every project a test creates or loads, closed in Dispose; Reloaded takes out the ones it
    ''' closes itself so none is closed twice.
    ''' </summary>
    Private ReadOnly Opened As New List(Of ProjectClass)
    ''' <summary>
    ''' Settings folder returned by UseTempSettingsFolder, deleted with Folder in Dispose.
    ''' </summary>
    Private ReadOnly Settings As String

    ''' <summary>
    ''' Runs before each test: the settings folder is switched first, so the fresh engine settings,
    ''' the engine start and the plug-in scan all work against it.
    ''' </summary>
    Public Sub New()
        Settings = GlobalDefinitionsTests.UseTempSettingsFolder()
        ' New engine settings drop plug-in folders that AddStandInGain added in an earlier test.
        GlobalSettings.Engine = New GlobalSettings.EngineSettings
        StartEngine()
        ' Both plug-in lists are pointed at one new empty list before the scan.
        Vsts.VSTList = New List(Of Vsts.VstInfo)
        Manager.VSTList = Vsts.VSTList
        Manager.ScanVSTs(New Manager.VSTManagerEventClass)
        ' Gives saves and loads an editor to read from and write to, since no editor form exists
        ' here.
        SaveFileManager.TrackEditor = New EditorSettings
    End Sub

    ''' <summary>The engine started on the WDM devices as the program starts it.</summary>
    Friend Shared Sub StartEngine()
        ' The driver mode is set before Global_Init, and the counter is reset before the devices
        ' are numbered.
        AE.DriverMode = AE.DriverMode_Enum.WDM
        ResetDeviceIDs()
        ' The second argument is the message Assert.True shows if the start fails.
        Assert.True(AE.Global_Init(IntPtr.Zero), AE.Global_Init_ERRORMSG)
    End Sub

    ''' <summary>
    ''' Sets the private static counter on DeviceID through reflection; if that field is renamed or
    ''' removed, GetField returns Nothing and SetValue then throws, so every test fails in the
    ''' constructor.
    ''' </summary>
    Friend Shared Sub ResetDeviceIDs()
        ' The program starts the engine once, so its devices are numbered from 1, as the output
        ' routing (indexed by device ID) expects; other tests have started it before.
        GetType(DeviceID).GetField("IDCounter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, 1)
    End Sub

    ''' <summary>
    ''' Order matters: projects are closed while the engine still runs, then the engine is freed,
    ''' then the folders are deleted. DirectoryNotFoundException derives from IOException, so a test
    ''' that never wrote into Folder does not fail here; a file still held open is left behind
    ''' rather than failing the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Opened
            p.Close()
        Next
        AE.Global_Free()
        For Each wFolder In {Folder, Settings}
            Try : Directory.Delete(wFolder, True) : Catch ex As IOException : End Try
        Next
    End Sub

    ''' <summary>The track editor's settings that a save reads and a load writes.</summary>
    Private Class EditorSettings
        Implements ProjectInterfaces.iTrackEditorForm
        Public Property AlignXValue As Double = 12.5 Implements ProjectInterfaces.iTrackEditorForm.AlignXValue
        ''' <summary>
        ''' Records the value a load writes through the write-only UseMultipleInput, so it could be
        ''' read back.
        ''' </summary>
        Public MultipleInput As Boolean
        Public WriteOnly Property UseMultipleInput As Boolean Implements ProjectInterfaces.iTrackEditorForm.UseMultipleInput
            Set(value As Boolean)
                MultipleInput = value
            End Set
        End Property
        Public Property Project As ProjectClass Implements ProjectInterfaces.iTrackEditorForm.Project
        ''' <summary>
        ''' The project calls these to refresh the editor; here they do nothing.
        ''' </summary>
        Public Sub UpdateChannelsControls() Implements ProjectInterfaces.iTrackEditorForm.UpdateChannelsControls
        End Sub
        Public Sub UpdateVScrollbar() Implements ProjectInterfaces.iTrackEditorForm.UpdateVScrollbar
        End Sub
        Public Sub FocusChannel(ChannelID As Long) Implements ProjectInterfaces.iTrackEditorForm.FocusChannel
        End Sub
        Public Sub UpdateChannelEvents(ChannelID As Long) Implements ProjectInterfaces.iTrackEditorForm.UpdateChannelEvents
        End Sub
        Public Sub RedrawChannelEvents(ChannelID As Long) Implements ProjectInterfaces.iTrackEditorForm.RedrawChannelEvents
        End Sub
        ''' <summary>
        ''' Always reports no video shown.
        ''' </summary>
        Public Function IsVideoVisible() As Boolean Implements ProjectInterfaces.iTrackEditorForm.IsVideoVisible
            Return False
        End Function
    End Class

    ''' <summary>A new project as the main form makes it: an audio, a music and a main channel.</summary>
    Private Function NewProject(ByVal Name As String) As ProjectClass
        ' As in the program, one project is active at a time.
        Dim p As New ProjectClass
        ' Registered before any assert, so a project whose setup fails is still closed in Dispose.
        Opened.Add(p)
        ' The project folder is named after the test, so tests never share save or audio files.
        Assert.True(p.SetProjectPath(Path.Combine(Folder, Name), True))
        ' Save, load and the file checks join MainPath and FileName to find the project file.
        p.FileName = Name & ".dravatix"
        ' This order fixes ChannelsOrder as audio, music, main; tests reach them as
        ' AudioChannels(0), (1) and (2).
        p.Edit.Track.AddNewAudioTrack()
        p.Edit.Track.AddNewMusicTrack()
        p.Edit.Track.AddNewMain()
        ' Activate comes after all three channels exist, so the routing it builds already sees the
        ' main fader.
        Assert.True(p.Activate())
        Return p
    End Function

    ''' <summary>A 16-bit stereo WAV of Seconds at Rate; both sides hold Level.</summary>
    Private Function MakeWave(ByVal Seconds As Double, ByVal Level As Short) As String
        ' Folder may not exist yet; creating it again is harmless.
        Directory.CreateDirectory(Folder)
        Dim wPath As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".wav")
        ' Frame count is Seconds times Rate, e.g. 2 s gives 88200 frames; the generator returns
        ' Level for every channel and frame, so any exported sample reads the gain applied to a
        ' constant signal.
        Return EngineTests.MakeWave(wPath, CInt(Seconds * Rate), 2, Function(c, i) Level)
    End Function

    ''' <summary>An undo step holding the channel's clips, as the editors take it before a clip edit.</summary>
    Private Shared Sub EventsUndo(ByVal p As ProjectClass, ByVal ChannelID As Long, ByVal Title As String)
        ' The state is taken from the clips as they are now, so it must be called before the edit;
        ' called after, undo would restore the edited clips.
        Dim u As New UndoClass(Title, ChannelID, BriteRel.UndoStateTypeENUM.Events, UndoClass.InternalType.None)
        Dim s As New UndoState.EventsCopy
        s.SaveState(p, ChannelID)
        u.States.Add(s)
        ' The Title becomes UndoCaption while this step is on top.
        p.Undo.AddUndo(u)
    End Sub

    ''' <summary>Adds a clip of the whole file at BeatPos, with the list locked as the editors lock it.</summary>
    Private Shared Function AddClip(ByVal p As ProjectClass, ByVal ChannelID As Long, ByVal BeatPos As Double, ByVal FilePath As String) As WaveEventClass
        ' The clip list stays locked only for the add; the result is returned through the function
        ' name.
        With p.AudioChannel(ChannelID).AudioEngineEvents
            .LockEventList()
            AddClip = p.Edit.Events.AddAudioEvent(ChannelID, BeatPos, New AudioFileInfo(FilePath), False)
            .UnLockEventList()
        End With
    End Function

    Private Shared Function Clips(ByVal p As ProjectClass, ByVal ChannelID As Long) As List(Of WaveEventClass)
        ' Tests call this again after each edit or undo instead of keeping a list.
        Return p.AudioChannel(ChannelID).AudioEngineEvents.EventsList
    End Function

    ''' <summary>Splits the clip at BeatN with the list locked, as the editors split; returns the right-hand piece.</summary>
    Private Shared Function SplitClip(ByVal p As ProjectClass, ByVal ChannelID As Long, ByVal Ev As WaveEventClass, ByVal BeatN As Double) As WaveEventClass
        ' Receives the ID of the new right-hand piece from SplitEvent.
        Dim SecondID As Long
        With p.AudioChannel(ChannelID).AudioEngineEvents
            .LockEventList()
            Assert.True(p.Edit.Events.SplitEvent(Ev.ID, BeatN, ChannelID, SecondID))
            .UnLockEventList()
        End With
        ' Single fails the test if no clip, or more than one, has that ID.
        Return Clips(p, ChannelID).Single(Function(c) c.ID = SecondID)
    End Function

    <Fact>
    Public Sub NewProjectHasItsDefaultChannelsRouted()
        Dim p As ProjectClass = NewProject("new")
        Dim Types = p.ChannelsOrder.Select(Function(id) p.AudioChannel(id).Type).ToArray()
        ' The audio and music channels are both Input channels; only IsMusicChannel tells them
        ' apart.
        Assert.Equal({AudioChannel.AudioChannelType.Input, AudioChannel.AudioChannelType.Input, AudioChannel.AudioChannelType.Main}, Types)
        Assert.Equal({"Channel 1", "Music 1", "Main 1"}, p.ChannelsOrder.Select(Function(id) p.AudioChannel(id).ChannelName).ToArray())
        Assert.True(p.AudioChannels(1).IsMusicChannel)
        Assert.Equal("-", p.AudioChannels(0).InputName)
        ' Both input channels feed the main fader, which alone goes to the first stereo output.
        Dim Main As AudioChannel = p.AudioChannels(2)
        ' Adding StereoFlag to the first output's ID marks a stereo pair starting at that output.
        Assert.Equal(AE.ASIOOutputs(0).ID + Project_Audio.StereoFlag, Main.OutputDeviceID)
        Assert.Contains(p.AudioChannels(0).AudioEngineChannel, Main.AudioEngineChannel.Inputs)
        Assert.Contains(p.AudioChannels(1).AudioEngineChannel, Main.AudioEngineChannel.Inputs)
        ' Only the main fader gets a hardware output connector; the two input channels reach the
        ' output through it.
        Assert.Equal(1, p.AudioEngineOBJ.OutputChannels.Count)
        Assert.Same(Main.AudioEngineChannel, p.AudioEngineOBJ.OutputChannels(0).InputObj)
        Assert.Equal(2, p.AudioEngineOBJ.InputChannels.Count)
        ' Building the default channels does not count as an unsaved change.
        Assert.False(p.FileChanged)
    End Sub

    <Fact>
    Public Sub ChannelOnTheSecondOutputOfAPairGoesToThePairsMainFader()
        Dim p As ProjectClass = NewProject("secondoutput")
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Dim Main As AudioChannel = p.AudioChannels(2)
        ' The main fader holds both outputs of the pair, so a mono route to the second one is heard through it.
        Chn.OutputDeviceID = AE.ASIOOutputs(1).ID
        Assert.Contains(Chn.AudioEngineChannel, Main.AudioEngineChannel.Inputs)
    End Sub

    <Fact>
    Public Sub MainFaderLeavesAChannelInItsSubgroup()
        ' As a converted project is built: its channels first, then the main fader.
        Dim p As New ProjectClass
        Opened.Add(p)
        Assert.True(p.SetProjectPath(Path.Combine(Folder, "subgroup"), True))
        p.FileName = "subgroup.dravatix"
        ' The subgroup is added before the audio channel and the main fader, as the comment above
        ' describes.
        Dim SubID As Long = p.Edit.Track.AddNewSubGroup()
        Dim Chn As AudioChannel = p.AudioChannel(p.Edit.Track.AddNewAudioTrack())
        ' Or-ing SubgroupFlag into the ID marks the target as a subgroup rather than an output
        ' device.
        Chn.OutputDeviceID = SubID Or Project_Audio.SubgroupFlag
        ' The subgroup's ID is also the number of the pair's second output.
        Assert.Equal(AE.ASIOOutputs(1).ID, SubID)
        Dim Main As AudioChannel = p.AudioChannel(p.Edit.Track.AddNewMain())
        Assert.True(p.Activate())
        ' The main fader takes the subgroup, which is on its pair, but not the channel routed to the subgroup.
        Assert.Contains(p.AudioChannel(SubID).AudioEngineChannel, Main.AudioEngineChannel.Inputs)
        Assert.Contains(Chn.AudioEngineChannel, p.AudioChannel(SubID).AudioEngineChannel.Inputs)
        Assert.DoesNotContain(Chn.AudioEngineChannel, Main.AudioEngineChannel.Inputs)
    End Sub

    <Fact>
    Public Sub ChannelsAreAddedAndRemovedWithUndoAndRedo()
        Dim p As ProjectClass = NewProject("channels")
        ' Adding, as the add-channel menu does: the channel, then its undo step.
        Dim AuxID As Long = p.Edit.Track.AddNewAuxiliar()
        Dim Added As New UndoClass("add auxiliar", AuxID, BriteRel.UndoStateTypeENUM.Track, UndoClass.InternalType.None)
        Dim AddedState As New UndoState.ChannelAdded
        AddedState.SaveState(p, AuxID)
        Added.States.Add(AddedState)
        p.Undo.AddUndo(Added)
        Assert.Equal(AudioChannel.AudioChannelType.Aux, p.AudioChannel(AuxID).Type)
        Assert.Contains(p.AudioChannel(AuxID).AudioEngineChannel, p.AudioEngineOBJ.AuxiliarChannels)
        p.Undo.DoUndo()
        Assert.Null(p.AudioChannel(AuxID))
        Assert.DoesNotContain(AuxID, p.ChannelsOrder)
        p.Undo.DoRedo()
        Assert.NotNull(p.AudioChannel(AuxID))

        ' Removing a channel with a clip, as the track editor does; undo brings back the same channel.
        Dim ChnID As Long = p.AudioChannels(0).ID
        Dim Chn As AudioChannel = p.AudioChannel(ChnID)
        ' Clip at beat 2, checked after undo to show the channel's clips come back with it.
        AddClip(p, ChnID, 2, MakeWave(1, 1000))
        ' A volume and a height that differ from the defaults, so the assertions after undo prove
        ' they were restored.
        Chn.Volume = -12
        Chn.SetHeight(77)
        Dim Removed As New UndoClass("remove channel", ChnID, BriteRel.UndoStateTypeENUM.Track, UndoClass.InternalType.None)
        Dim RemovedState As New UndoState.ChannelRemoved
        ' Here the state is saved before RemoveChannel, while the channel still exists to be
        ' copied.
        RemovedState.SaveState(p, ChnID)
        Removed.States.Add(RemovedState)
        p.Undo.AddUndo(Removed)
        Assert.True(p.Edit.Track.RemoveChannel(ChnID))
        Assert.Null(p.AudioChannel(ChnID))
        ' After the removal the order is music, main, so AudioChannels(1) is now the main fader,
        ' which must no longer take the removed channel.
        Assert.DoesNotContain(Chn.AudioEngineChannel, p.AudioEngineOBJ.InputChannels)
        Assert.DoesNotContain(Chn.AudioEngineChannel, p.AudioChannels(1).AudioEngineChannel.Inputs)
        p.Undo.DoUndo()
        Dim Back As AudioChannel = p.AudioChannel(ChnID)
        ' The third argument of Assert.Equal is the number of decimal places compared.
        Assert.Equal(-12, Back.Volume, 6)
        Assert.Equal(77, Back.HeightPixels)
        Assert.Equal(2, Clips(p, ChnID).Single().BeatPos, 6)
        ' Undoing a removal counts as an unsaved change.
        Assert.True(p.FileChanged)

        ' A MIDI channel comes back with its ID, name, instrument settings and notes.
        Dim MidiID As Long = p.Edit.Track.AddNewMidiTrack()
        Dim Midi As Global.Project.MidiChannel = p.MidiChannel(MidiID)
        Midi.ChannelName = "Keys"
        Midi.Transpose = 5
        ' The note goes straight into the engine list, not through Edit, so it has no undo step of
        ' its own.
        Midi.AudioEngineEvents.MidiEvents.Add(New MidiEvent With {.ID = p.IDCounter, .BeatN = 1})
        Dim MidiRemoved As New UndoState.ChannelRemoved
        MidiRemoved.SaveState(p, MidiID)
        Dim MidiUndo As New UndoClass("remove midi", MidiID, BriteRel.UndoStateTypeENUM.Track, UndoClass.InternalType.None)
        MidiUndo.States.Add(MidiRemoved)
        p.Undo.AddUndo(MidiUndo)
        Assert.True(p.Edit.Track.RemoveChannel(MidiID))
        Assert.Null(p.MidiChannel(MidiID))
        p.Undo.DoUndo()
        Dim MidiBack As Global.Project.MidiChannel = p.MidiChannel(MidiID)
        Assert.Equal("Keys", MidiBack.ChannelName)
        Assert.Equal(5, MidiBack.Transpose)
        Assert.Equal(1, MidiBack.AudioEngineEvents.MidiEvents.Single().BeatN, 6)
        ' The MIDI channel was added last, so after undo it is last in ChannelsOrder again.
        Assert.Equal(MidiID, p.ChannelsOrder.Last())
    End Sub

    <Fact>
    Public Sub ClipIsAddedSplitMovedFadedAndGainedWithUndoAndRedo()
        Dim p As ProjectClass = NewProject("clips")
        Dim ChnID As Long = p.AudioChannels(0).ID
        ' At the project's 60 BPM a beat is a second: the 2 s file covers beats 1 to 3.
        EventsUndo(p, ChnID, "add clip")
        Dim Ev As WaveEventClass = AddClip(p, ChnID, 1, MakeWave(2, 1000))
        ' The clip ends at beat 3: start beat 1 plus 2 s at 60 BPM.
        Assert.Equal(3, Ev.GetEndBeatN(p.AudioEngineOBJ.MidiClock), 3)

        EventsUndo(p, ChnID, "split")
        ' Split at beat 2: the left piece keeps beats 1 to 2, and the right piece starts 1 s, or
        ' 1000 ms, into the file.
        Dim Second As WaveEventClass = SplitClip(p, ChnID, Ev, 2)
        Dim SecondID As Long = Second.ID
        Assert.Equal(2, Ev.GetEndBeatN(p.AudioEngineOBJ.MidiClock), 3)
        Assert.Equal(1000, Second.StartSampleMS, 1)

        EventsUndo(p, ChnID, "move")
        ' The move is relative: the right piece at beat 2 moved by 1.5 lands at 3.5, as asserted
        ' below.
        p.Edit.Events.MoveEvent(SecondID, 1.5, ChnID)
        ' One undo step covers both the fade and the gain change.
        EventsUndo(p, ChnID, "fade and gain")
        p.Edit.Events.SetFadeIn(Ev.ID, 0.25, ChnID)
        ' The test asks for -20 and expects -12 back.
        p.Edit.Events.SetEventGain(Ev.ID, -20, ChnID)
        Assert.Equal(3.5, Second.BeatPos, 6)
        Assert.Equal(0.25, Ev.FadeIN_LengthBeats, 6)
        Assert.Equal(-12, Ev.Gain, 6)

        ' Each undo puts back the clips as they were before that step, and leaves the project to
        ' be saved again; redo does it again.
        p.FileChanged = False
        ' Undo of the fade and gain step: the gain goes back to 0.
        p.Undo.DoUndo()
        Assert.True(p.FileChanged)
        Assert.Equal(0, Clips(p, ChnID).Single(Function(c) c.ID = Ev.ID).Gain, 6)
        ' Undo of the move: the right piece is back at beat 2.
        p.Undo.DoUndo()
        Assert.Equal(2, Clips(p, ChnID).Single(Function(c) c.ID = SecondID).BeatPos, 6)
        ' Undo of the split leaves one clip; the next undo removes the added clip.
        p.Undo.DoUndo()
        Assert.Equal(1, Clips(p, ChnID).Count)
        p.Undo.DoUndo()
        Assert.Empty(Clips(p, ChnID))
        ' Two redos replay the add and the split, so the split step is on top again.
        p.Undo.DoRedo()
        p.Undo.DoRedo()
        Assert.Equal(2, Clips(p, ChnID).Count)
        Assert.Equal("split", p.Undo.UndoCaption)
    End Sub

    ''' <summary>Puts the stand-in plug-in, scanned from its folder, on the clip as the main window adds a clip effect: loaded, initialised, its gain set.</summary>
    Private Shared Function AddStandInGain(ByVal p As ProjectClass, ByVal Ev As WaveEventClass, ByVal Gain As Single) As VSTFx
        ' The plug-in file sits in a VSTPlugins folder beside the assembly that holds VSTFx.
        Dim Plugin As String = Path.Combine(Path.GetDirectoryName(GetType(VSTFx).Assembly.Location), "VSTPlugins", "StandInGain.dll")
        ' Its folder is added and scanned once a test, as the program scans its plug-in folders.
        If Not GlobalSettings.Engine.VSTPaths.Contains(Path.GetDirectoryName(Plugin)) Then
            GlobalSettings.Engine.VSTPaths.Add(Path.GetDirectoryName(Plugin))
            Manager.ScanVSTs(New Manager.VSTManagerEventClass)
        End If
        ' The effect object is made for this path with the engine rate and the project's clock,
        ' then loaded with the project's hash code.
        AddStandInGain = Manager.GetVSTObj(Plugin, AE.SampleRate, p.AudioEngineOBJ.MidiClock)
        Assert.True(VSTUtil.LoadVstEX(AddStandInGain, Plugin, p.GetHashCode))
        ' Work mode and Init with the engine's buffer size and rate are set before the parameter
        ' is changed.
        AddStandInGain.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
        AddStandInGain.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
        ' Parameter 0 sets the level; with 0.25 the tests expect an 8000 input to export as 4000.
        AddStandInGain.Program_SetParameter(0, Gain)
        Ev.FXSettings.AddVST(AddStandInGain)
        ' Flags the clip's effect order as changed after the add.
        Ev.FXSettings.ChangeFXPathOrderFLAG = True
    End Function

    ''' <summary>Exports the project to a WAV and reads the left sample at each of the seconds.</summary>
    Private Function ExportedLevels(ByVal p As ProjectClass, ByVal ParamArray Seconds() As Double) As Short()
        ' A new file name for each export, so several exports in one test never overwrite each
        ' other.
        Dim Target As String = Path.Combine(Folder, Guid.NewGuid().ToString("N") & ".wav")
        ' The last argument False asks for no trial silences; BounceDialog runs the bounce.
        Assert.True(Export.ExportToAudio(p, Target, Export.AudioFormatEnum.Wave, Nothing, False, New BounceDialog, False))
        Dim b() As Byte = File.ReadAllBytes(Target)
        ' 44 bytes of header, then 4 bytes per stereo frame with the left sample first: 0.5 s
        ' reads at 44 + 22050 × 4 = 88244.
        Return Seconds.Select(Function(s) BitConverter.ToInt16(b, 44 + CInt(s * Rate) * 4)).ToArray()
    End Function

    <Fact>
    Public Sub SplitGivesBothPiecesTheClipsPlugInsWithTheirProgramAndBypass()
        Dim p As ProjectClass = NewProject("splitfx")
        Dim ChnID As Long = p.AudioChannels(0).ID
        ' A 2 s clip at level 8000, split at 1 s below.
        Dim Ev As WaveEventClass = AddClip(p, ChnID, 0, MakeWave(2, 8000))
        Dim Fx As VSTFx = AddStandInGain(p, Ev, 0.25)
        ' A second effect, switched off in the clip's list: were it on, it would silence the clip.
        AddStandInGain(p, Ev, 0).Bypass = True

        ' The right piece's first effect is a new object carrying the same parameter value.
        Dim Copy As VSTFx = SplitClip(p, ChnID, Ev, 1).FXSettings.FXList(0)
        Assert.NotSame(Fx, Copy)
        Assert.Equal(0.25F, Copy.Program_GetParamValue(0))
        ' Both pieces sound through their own halving plug-in, and neither through the switched-off one.
        Assert.Equal({4000S, 4000S}, ExportedLevels(p, 0.5, 1.5))
    End Sub

    <Fact>
    Public Sub UndoOfADeletedClipBringsItBackWithItsPlugIn()
        Dim p As ProjectClass = NewProject("deletefx")
        Dim ChnID As Long = p.AudioChannels(0).ID
        Dim Ev As WaveEventClass = AddClip(p, ChnID, 0, MakeWave(1, 8000))
        AddStandInGain(p, Ev, 0.25)
        ' As the track editor deletes the selected clips.
        EventsUndo(p, ChnID, "delete event(s)")
        With p.AudioChannel(ChnID).AudioEngineEvents
            .LockEventList()
            p.Edit.Events.RemoveEvent(Ev.ID, ChnID)
            .UnLockEventList()
        End With
        ' The deleted clip's plug-in is freed; the undo step keeps its snapshot.
        p.Undo.ScanAndFillVstData()
        ' The clip list is empty before the undo, so the clip seen afterwards comes from the undo
        ' step.
        Assert.Empty(Clips(p, ChnID))

        p.Undo.DoUndo()
        Assert.Equal(Ev.ID, Clips(p, ChnID).Single().ID)
        ' The export shows the plug-in came back with the clip, not only the clip.
        Assert.Equal({4000S}, ExportedLevels(p, 0.5))
        p.Undo.DoRedo()
        Assert.Empty(Clips(p, ChnID))
    End Sub

    <Fact>
    Public Sub UndoOfASplitJoinsAClipWhosePlugInCameBackByRedo()
        Dim p As ProjectClass = NewProject("redofx")
        Dim ChnID As Long = p.AudioChannels(0).ID
        Dim Ev As WaveEventClass = AddClip(p, ChnID, 0, MakeWave(2, 8000))
        ' As the Clip tab adds an effect: the undo step first, then the plug-in.
        Dim Added As New UndoClass("add clip fx", ChnID, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
        Dim State As New UndoState.ClipFxAdded With {.EventID = Ev.ID}
        State.SaveState(p, ChnID)
        Added.States.Add(State)
        p.Undo.AddUndo(Added)
        AddStandInGain(p, Ev, 0.25)
        ' Undo removes the effect and redo brings it back, before the split is made.
        p.Undo.DoUndo()
        p.Undo.DoRedo()

        EventsUndo(p, ChnID, "split")
        SplitClip(p, ChnID, Ev, 1)
        ' Undoing the split must join the clip while keeping the plug-in redo restored; the export
        ' checks both halves.
        p.Undo.DoUndo()
        Assert.Equal(Ev.ID, Clips(p, ChnID).Single().ID)
        Assert.Equal({4000S, 4000S}, ExportedLevels(p, 0.5, 1.5))
    End Sub

    <Fact>
    Public Sub SelectedClipsAreCopiedAndPastedAsOneUndoStep()
        Dim p As ProjectClass = NewProject("copy")
        Dim ChnID As Long = p.AudioChannels(0).ID
        Dim Ev As WaveEventClass = AddClip(p, ChnID, 0, MakeWave(1, 1000))
        ' Copy takes the selected clips, so the clip is selected first.
        Ev.Selected = True
        ProjectClass.Clipboard.Copy(False, False)
        Assert.True(ProjectClass.Clipboard.HasData)
        ' Sets the paste target to this channel before PasteAt.
        Assert.True(ProjectClass.Clipboard.PrepareToPaste(ChnID))
        Assert.True(ProjectClass.Clipboard.PasteAt(4, Nothing, False))
        Dim Pasted As WaveEventClass = Clips(p, ChnID).Single(Function(c) c.ID <> Ev.ID)
        Assert.Equal(4, Pasted.BeatPos, 6)
        Assert.Equal(Ev.FilePath, Pasted.FilePath)
        ' The paste makes its own undo step, so one undo removes only the pasted clip.
        Assert.Equal("paste", p.Undo.UndoCaption)
        p.Undo.DoUndo()
        Assert.Equal(Ev.ID, Clips(p, ChnID).Single().ID)
    End Sub

    <Fact>
    Public Sub AutomationAndItsPointsAreAddedWithUndoAndRedo()
        Dim p As ProjectClass = NewProject("automation")
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Chn.Volume = -6
        ' The list state is saved before the curve exists; undoing it leaves the channel with no
        ' automation.
        Dim ListUndo As New UndoClass("add automation", Chn.ID, BriteRel.UndoStateTypeENUM.Automation, UndoClass.InternalType.None)
        Dim ListState As New UndoState.AutomationListCopy
        ListState.SaveState(p, Chn.ID)
        ListUndo.States.Add(ListState)
        p.Undo.AddUndo(ListUndo)
        Dim Auto As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Chn.ID, AutomationClass.AutomationType_ENUM.Volume, 0, 0, 0)
        ' The channel's list is the engine channel's, and the curve starts at the channel's volume.
        Assert.Same(Chn.Automation, Chn.AudioEngineChannel.AutomationObjs)
        Assert.Same(Auto, Chn.Automation.Single())
        ' Adding the curve leaves the channel's volume where it was.
        Assert.Equal(-6, Chn.Volume, 3)

        Dim PointsUndo As New UndoClass("add point", Chn.ID, BriteRel.UndoStateTypeENUM.Automation, UndoClass.InternalType.None)
        ' The points state names the curve by ID, so it can be found again after undo and redo.
        Dim PointsState As New UndoState.AutomationEvents With {.AutomationID = Auto.ID}
        PointsState.SaveState(p, Chn.ID)
        PointsUndo.States.Add(PointsState)
        p.Undo.AddUndo(PointsUndo)
        Auto.LockEventList()
        p.Edit.Automation.AddPoint(Auto, 2, 0.25)
        Auto.UnLockEventList()
        ' Three points: the two a new curve has, as the undo below shows, plus the one added at
        ' beat 2.
        Assert.Equal(3, Auto.Points.Count)

        p.Undo.DoUndo()
        ' The curve is looked up again by channel and curve ID after each undo rather than through
        ' Auto.
        Assert.Equal(2, p.Util.GetAutomationObj(Chn.ID, Auto.ID).Points.Count)
        p.Undo.DoUndo()
        Assert.Empty(Chn.Automation)
        p.Undo.DoRedo()
        p.Undo.DoRedo()
        Assert.Equal(3, p.Util.GetAutomationObj(Chn.ID, Auto.ID).Points.Count)
    End Sub

    <Fact>
    Public Sub CopyMovingAMidiNoteKeepsTheOriginalNote()
        Dim p As ProjectClass = NewProject("midicopy")
        Dim MidiID As Long = p.Edit.Track.AddNewMidiTrack()
        Dim Note As MidiEvent = MidiEvent.CreateEvent_NoteOn(0, 60, 100, 1)
        p.Edit.Events.AddMidiEvent(MidiID, Note)
        ' As the track editor copies a dragged note: the list locked, the copy two beats on.
        With p.MidiChannel(MidiID).AudioEngineEvents
            .LockEventList()
            ' Copies the note 2 beats on; the assertion shows the original at 1 and the copy at 1
            ' + 2 = 3.
            p.Edit.Events.MoveEventCopy(Note.ID, 2, MidiID)
            .UnLockEventList()
            Assert.Equal({1.0, 3.0}, .MidiEvents.Select(Function(ev) ev.BeatN).ToArray())
        End With
    End Sub

    <Fact>
    Public Sub PastedAutomationPointsReplaceEveryOldPointInTheirRange()
        Dim p As ProjectClass = NewProject("autopaste")
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Dim Auto As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Chn.ID, AutomationClass.AutomationType_ENUM.Volume, 0, 0, 0)
        Auto.LockEventList()
        ' With the new curve's two points first, the list holds six points; Skip(2) below passes
        ' over those two.
        For Each BeatN In {1, 3, 5, 6}
            p.Edit.Automation.AddPoint(Auto, BeatN, 0.5)
        Next
        Auto.UnLockEventList()
        ' IDs of the points at beats 5 and 6, which the paste is expected to replace.
        Dim Old = Auto.Points.Where(Function(pt) pt.BeatN >= 5).Select(Function(pt) pt.ID).ToArray()
        ' The points at beats 1 and 3 are copied and pasted at beat 4, so they cover beats 4 to 6.
        p.Edit.Automation.SelectPoints(Auto, 1, 3, True)
        ProjectClass.Clipboard.Copy(False, False)
        Assert.True(ProjectClass.Clipboard.PrepareToPaste(Chn.ID))
        ' Pasted at 4, beats 1 and 3 land on 4 and 6; the old points at 5 and 6 lie in that range
        ' and go, leaving 1, 3, 4, 6.
        Assert.True(ProjectClass.Clipboard.PasteAt(4, Nothing, False))
        Assert.Equal({1.0, 3.0, 4.0, 6.0}, Auto.Points.Skip(2).Select(Function(pt) pt.BeatN).ToArray())
        Assert.DoesNotContain(Auto.Points, Function(pt) Old.Contains(pt.ID))
    End Sub

    <Fact>
    Public Sub SendLevelCaptionReadsInDecibelsAndMidiVelocityInPercent()
        Dim p As ProjectClass = NewProject("captions")
        Dim AuxID As Long = p.Edit.Track.AddNewAuxiliar()
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Chn.Sends.Add(New SendClass(p) With {.AuxID = AuxID, .Level = -6})
        ' The send's connector on the aux channel, made as the aux menu makes it.
        p.Audio.GetAuxiliarConnector(Chn, AuxID, True)
        ' The send level curve starts at the send's level.
        Dim Send As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Chn.ID, AutomationClass.AutomationType_ENUM.SendLevel, AuxID, 0, 0)
        Assert.Equal("-6.0 dB", p.Edit.Automation.GetAutomationValueCaption(Send, Send.Points(0).Value))
        ' A velocity curve spans 0 to 300 %.
        Dim Velocity As AutomationClass = p.Edit.Automation.AddAutomationToChannel(p.Edit.Track.AddNewMidiTrack(), AutomationClass.AutomationType_ENUM.Midi_VelocityFactor, 0, 0, 0)
        ' With 0 to 300 %, a value of 0.5 reads as 150 %.
        Assert.Equal("150.0%", p.Edit.Automation.GetAutomationValueCaption(Velocity, 0.5))
    End Sub

    <Fact>
    Public Sub ChannelWithNoOutputIsSavedAndLoadsBackUnrouted()
        Dim p As ProjectClass = NewProject("nooutput")
        ' The only stereo output already has a main fader, so a second one gets no output.
        Dim MainID As Long = p.Edit.Track.AddNewMain()
        ' -1 is the output of a channel with nowhere to go.
        Assert.Equal(-1L, p.AudioChannel(MainID).OutputDeviceID)
        Assert.True(SaveFileManager.SaveProject(p, False))
        Dim q As ProjectClass = Reloaded(p)
        ' After load the second main fader is fourth in the order and still has no output, while
        ' the first keeps the stereo pair.
        Assert.Equal(-1L, q.AudioChannel(q.ChannelsOrder(3)).OutputDeviceID)
        Assert.Equal(AE.ASIOOutputs(0).ID + Project_Audio.StereoFlag, q.AudioChannel(q.ChannelsOrder(2)).OutputDeviceID)
    End Sub

    ''' <summary>
    ''' A saved project: a named channel with a clip, the built-in reverb with a parameter set, and
    ''' a volume curve with a point.
    ''' </summary>
    ''' <summary>A saved project, closed and loaded back from its file.</summary>
    Private Function Reloaded(ByVal p As ProjectClass) As ProjectClass
        ' The file path is joined with a backslash, as the save tests join it.
        Dim FilePath As String = p.MainPath & "\" & p.FileName
        ' Closed and taken out of Opened before loading, so Dispose does not close it a second
        ' time.
        p.Close()
        Opened.Remove(p)
        Dim q As ProjectClass = SaveFileManager.LoadProject(FilePath, Nothing)
        Assert.NotNull(q)
        Opened.Add(q)
        Return q
    End Function

    Private Function SavedProject(ByVal Name As String) As ProjectClass
        Dim p As ProjectClass = NewProject(Name)
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Chn.ChannelName = "Voice"
        Chn.Volume = -3
        AddClip(p, Chn.ID, 1, MakeWave(2, 1000))
        ' Built-in reverb, made and loaded by name rather than from a file.
        Dim Fx As VSTFx = Manager.GetVSTObj("GF\Reverb", AE.SampleRate, p.AudioEngineOBJ.MidiClock)
        Assert.True(Fx.LoadVST("GF\Reverb", p.GetHashCode()))
        Chn.AddVstToChannel(Fx, "GF\Reverb", False)
        ' Set after the effect is on the channel; the load test expects 0.75 back.
        Fx.Program_SetParameter(0, 0.75)
        Dim Auto As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Chn.ID, AutomationClass.AutomationType_ENUM.Volume, 0, 0, 0)
        Auto.LockEventList()
        p.Edit.Automation.AddPoint(Auto, 2, 0.25)
        Auto.UnLockEventList()
        ' False makes a normal save; the backup test passes True.
        Assert.True(SaveFileManager.SaveProject(p, False))
        Return p
    End Function

    <Fact>
    Public Sub SavedProjectLoadsBackWithItsChannelsClipsEffectsAndAutomation()
        Dim p As ProjectClass = SavedProject("saved")
        Assert.False(p.FileChanged)
        Dim q As ProjectClass = Reloaded(p)
        ' Names and order survive the load, including the renamed first channel.
        Assert.Equal({"Voice", "Music 1", "Main 1"}, q.ChannelsOrder.Select(Function(id) q.AudioChannel(id).ChannelName).ToArray())
        Assert.Equal(AudioChannel.AudioChannelType.Main, q.AudioChannel(q.ChannelsOrder(2)).Type)
        Assert.Contains(q.AudioChannel(q.ChannelsOrder(2)).AudioEngineChannel, q.AudioEngineOBJ.MainChannels)
        Dim Chn As AudioChannel = q.AudioChannel(q.ChannelsOrder(0))
        Assert.Equal(-3, Chn.Volume, 3)
        Assert.Equal(1, Chn.AudioEngineEvents.EventsList.Single().BeatPos, 6)
        Dim Fx As VSTFx = Chn.AudioEngineChannel.FXList.Single()
        Assert.IsType(Of AudioEngine.DrateRix.FxReverb)(Fx)
        Assert.Equal(0.75F, Fx.Program_GetParamValue(0), 3)
        Dim Auto As AutomationClass = Chn.Automation.Single()
        ' After load the channel's curve list and the engine channel's list still hold the same
        ' object.
        Assert.Same(Auto, Chn.AudioEngineChannel.AutomationObjs.Single())
        Assert.Equal(AutomationClass.AutomationType_ENUM.Volume, Auto.AutomationType)
        Assert.Contains(Auto.Points, Function(pt) pt.BeatN = 2 AndAlso Math.Abs(pt.Value - 0.25) < 0.000001)
        Assert.False(q.FileChanged)
        ' A loaded project starts with no undo steps.
        Assert.Equal(0, q.Undo.UndoCount)
    End Sub

    <Fact>
    Public Sub BackupKeepsTheProjectMarkedChanged()
        Dim p As ProjectClass = NewProject("backup")
        p.FileChanged = True
        ' True writes FileName plus ".backup" and, as asserted, leaves the project marked changed.
        Assert.True(SaveFileManager.SaveProject(p, True))
        Assert.True(File.Exists(p.MainPath & "\" & p.FileName & ".backup"))
        Assert.True(p.FileChanged)
        p.FileChanged = False
        ' With nothing changed, the dialog returns No.
        Assert.Equal(MsgBoxResult.No, SaveFileManager.ShowSaveChangesDialog(p, True))
    End Sub

    <Fact>
    Public Sub ChannelOfAnotherProjectIsInspectedAndImported()
        Dim Source As ProjectClass = SavedProject("source")
        Dim FilePath As String = Source.MainPath & "\" & Source.FileName
        ' Only one project is active at a time, so the source steps aside before the new one is
        ' made.
        Source.Deactivate()
        Dim Active As ProjectClass = NewProject("active")

        ' Inspecting reads channels and clips only; the save file then loads the chosen channel's
        ' effects and automation, which the import copies into a new channel as frmImportProject does.
        Dim SaveObj As SaveFiles.EAMFormat1 = Nothing
        ' SaveObj receives the save file object used below to load the chosen channel's effects
        ' and automation.
        Dim Inspected As ProjectClass = SaveFileManager.LoadProjectInspect(FilePath, Nothing, SaveObj)
        ' The inspected project is closed in Dispose too.
        Opened.Add(Inspected)
        Dim SrcChn As AudioChannel = Inspected.AudioChannel(Inspected.ChannelsOrder(0))
        Assert.Empty(SrcChn.AudioEngineChannel.FXList)
        SaveObj.import_LoadChannelFX(SrcChn, Inspected)
        SaveObj.import_LoadChannelAutomation(SrcChn, Inspected)
        Dim NewID As Long = Active.Edit.Track.AddNewAudioTrack()
        Dim DestChn As AudioChannel = Active.AudioChannel(NewID)
        Active.Util.CopyChannelProperties(SrcChn, DestChn)
        DestChn.AudioEngineEvents.LockEventList()
        ' Each clip is cloned, so the two projects never share clip objects.
        For Each Ev As WaveEventClass In SrcChn.AudioEngineEvents.EventsList
            DestChn.AudioEngineEvents.AddEvent(Ev.Clone())
        Next
        DestChn.AudioEngineEvents.UnLockEventList()
        For Each Auto As AutomationClass In SrcChn.Automation
            ' Curves are cloned as well, then added to the new channel's engine channel.
            DestChn.AudioEngineChannel.Automation_Add(Auto.Clone())
        Next
        Dim FxPath As String = Path.Combine(Folder, "import")
        ' Effects travel through a file in Folder: saved from the inspected channel, loaded into
        ' the new one.
        Assert.True(Inspected.Util.SaveChannelFX(SrcChn, FxPath))
        Assert.True(Active.Util.LoadChannelFX(NewID, FxPath))

        Assert.Equal("Voice", DestChn.ChannelName)
        Assert.Equal(-3, DestChn.Volume, 3)
        Assert.Equal(1, DestChn.AudioEngineEvents.EventsList.Single().BeatPos, 6)
        Assert.Equal(0.75F, DestChn.AudioEngineChannel.FXList.Single().Program_GetParamValue(0), 3)
        ' The two points of a new curve plus the one added at beat 2.
        Assert.Equal(3, DestChn.Automation.Single().Points.Count)
        ' The imported channel is routed into the active project's main fader.
        Assert.Contains(DestChn.AudioEngineChannel, Active.AudioChannels.Single(Function(c) c.Type = AudioChannel.AudioChannelType.Main).AudioEngineChannel.Inputs)
    End Sub

    <Fact>
    Public Sub PlaybackRunsTheEngineUntilStopped()
        Dim p As ProjectClass = NewProject("play")
        AddClip(p, p.AudioChannels(0).ID, 0, MakeWave(3, 1000))
        Assert.True(p.StartPlayback())
        Assert.True(p.IsPlaying)
        ' After about 1 s the play position should be between 0.5 s and 2 s, i.e. 22050 to 88200
        ' samples, leaving room for engine start and scheduling.
        Threading.Thread.Sleep(1000)
        Dim Pos As Long = p.AudioEngineOBJ.PlaybackSamplePos
        Assert.InRange(Pos, CLng(0.5 * Rate), CLng(2 * Rate))
        p.StopPlayback(True)
        Assert.False(p.IsPlayingOrRecording)
        ' The cursor stays where playback stopped, in beats of the project's 60 BPM.
        Assert.InRange(p.Cursor.Position, 0.4, 2.5)
    End Sub

    <Fact>
    Public Sub ArmedChannelRecordsTheInputIntoANewClip()
        Dim Source As String = MakeWave(3, 7000)
        ' Set before the engine is freed and started again below; the take is then expected to
        ' hold this wave's level 7000.
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Source)
        Try
            AE.Global_Free()
            StartEngine()
            Dim p As ProjectClass = NewProject("record")
            ' The default input joins the first two input names, so arming takes the stereo pair
            ' from input 0, as the next assertion checks.
            GlobalSettings.Engine.DefaultInput = Project_Audio.JoinInputNames(AE.ASIOInputs(0).DisplayName, AE.ASIOInputs(1).DisplayName)
            Dim Chn As AudioChannel = p.AudioChannels(0)
            Chn.Record = True
            Assert.Equal(AE.ASIOInputs(0).ID + Project_Audio.StereoFlag, Chn.InputDeviceID)
            Assert.True(p.IsIdle)
            Assert.True(p.StartRecording())
            Assert.True(p.IsRecording)
            ' Records about 1.5 s; the length check below allows 0.5 s to 3 s.
            Threading.Thread.Sleep(1500)
            p.StopPlayback(False)

            ' The take becomes a clip from the cursor's start, with its file in the project's audio folder.
            Dim Take As WaveEventClass = Clips(p, Chn.ID).Single()
            Assert.Equal(0, Take.BeatPos, 6)
            Assert.True(File.Exists(Take.FilePath))
            ' Backslashes are turned into slashes before GetFullPath, so the folder and the take
            ' compare the same on systems that use forward slashes.
            Assert.Equal(Path.GetFullPath(p.Paths.AudioPath.Replace("\", "/")), Path.GetDirectoryName(Path.GetFullPath(Take.FilePath.Replace("\", "/"))))
            Dim Info As New AudioFileInfo(Take.FilePath)
            Assert.InRange(Info.FileLengthSecs, 0.5, 3)
            Dim Samples() As Byte = File.ReadAllBytes(Take.FilePath)
            ' Reads every 16-bit sample after the 44-byte header and expects the input level 7000
            ' among them.
            Assert.Contains(7000S, Enumerable.Range(0, (Samples.Length - 44) \ 2).Select(Function(i) BitConverter.ToInt16(Samples, 44 + i * 2)))
            ' The recording adds its own undo step, and undoing it removes the take's clip.
            Assert.Equal("recording 1", p.Undo.UndoCaption)
            p.Undo.DoUndo()
            Assert.Empty(Clips(p, Chn.ID))
        Finally
            ' Cleared in Finally so later engine starts in other tests do not see it, even if an
            ' assertion fails.
            Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Nothing)
        End Try
    End Sub

    ''' <summary>The export dialog: it runs the bounce when shown.</summary>
    Private Class BounceDialog
        Implements Export.iExportForm
        ''' <summary>
        ''' Export fills these properties before calling ShowDialog.
        ''' </summary>
        Public Property wmaEncoder As WmaEncoder Implements Export.iExportForm.wmaEncoder
        Public Property AudioEngineOBJ As AE Implements Export.iExportForm.AudioEngineOBJ
        Public Property FastBounceObj As AE_FastBounce Implements Export.iExportForm.FastBounceObj
        Public Property workMode As Export.formMode Implements Export.iExportForm.workMode
        Public Cancel As Boolean
        Public Function ShowDialog(Owner As Form) As DialogResult Implements Export.iExportForm.ShowDialog
            If Cancel Then Return DialogResult.Cancel
            ' Showing the dialog starts the engine, which runs the bounce; a failed start reads as
            ' Cancel.
            Return If(AudioEngineOBJ.Start(), DialogResult.OK, DialogResult.Cancel)
        End Function
        Public Function Create() As Export.iExportForm Implements Export.iExportForm.Create
            ' The copy keeps Cancel, so a dialog made through Create cancels too.
            Return New BounceDialog With {.Cancel = Cancel}
        End Function
    End Class

    <Fact>
    Public Sub ExportBouncesToWaveWithTheTrialSilencesOnlyWhenAsked()
        Dim p As ProjectClass = NewProject("export")
        ' A 16 s clip at a constant 8000, so any zero sample in the export is inserted silence.
        AddClip(p, p.AudioChannels(0).ID, 0, MakeWave(16, 8000))
        Dim Silent As New List(Of Integer)
        For Each Trial As Boolean In {False, True}
            ' The file name carries the Trial value, so the two exports are separate files.
            Dim Target As String = Path.Combine(Folder, "export-" & Trial & ".wav")
            Assert.True(Export.ExportToAudio(p, Target, Export.AudioFormatEnum.Wave, Nothing, False, New BounceDialog, Trial))
            Dim b() As Byte = File.ReadAllBytes(Target)
            ' Frames are the bytes after the 44-byte header divided by 4.
            Dim Frames As Integer = (b.Length - 44) \ 4
            ' About 16 s: 705600 frames, allowing 1024 fewer or 4096 more.
            Assert.InRange(Frames, 16 * Rate - 1024, 16 * Rate + 4096)
            ' Counts zero left samples in the first 15.9 s of each export.
            Silent.Add(Enumerable.Range(0, CInt(15.9 * Rate)).Count(Function(f) BitConverter.ToInt16(b, 44 + f * 4) = 0))
        Next
        Assert.Equal(0, Silent(0))
        ' The trial export holds about half a second of silence: 22050 frames, give or take 1024.
        Assert.InRange(Silent(1), Rate \ 2 - 1024, Rate \ 2 + 1024)
        ' A cancelled export releases the engine as a finished one does.
        Assert.False(Export.ExportToAudio(p, Path.Combine(Folder, "cancelled.mp3"), Export.AudioFormatEnum.Mp3, Nothing, False, New BounceDialog With {.Cancel = True}, False))
        ' After the cancelled MP3 export the engine is no longer initialised and no bounce file is
        ' left.
        Assert.False(p.AudioEngineOBJ.Initialized)
        Assert.False(File.Exists(p.AudioEngineOBJ.FastBounceObj.FilePath))
    End Sub

    <Fact>
    Public Sub CleanUpDeletesOnlyTheAudioFilesNoClipUses()
        Dim p As ProjectClass = NewProject("cleanup")
        Dim Used As String = p.Paths.AudioPath & "\used.wav"
        Dim Unused As String = p.Paths.AudioPath & "\unused.wav"
        ' Both files are copied into the project's audio folder; only Used gets a clip.
        File.Copy(MakeWave(1, 1000), Used)
        File.Copy(MakeWave(1, 1000), Unused)
        AddClip(p, p.AudioChannels(0).ID, 0, Used)
        ' Leaves an undo step, so the zero count below shows CleanUp cleared the history.
        EventsUndo(p, p.AudioChannels(0).ID, "edit")
        p.Util.CleanUp(False)
        Assert.True(File.Exists(Used))
        Assert.False(File.Exists(Unused))
        Assert.Equal(0, p.Undo.UndoCount)
    End Sub

    <Fact>
    Public Sub ChannelMessagesReachTheProjectUntilTheChannelIsRemoved()
        Dim p As ProjectClass = NewProject("messages")
        Dim SoloMute As Integer = 0, Properties As Integer = 0
        ' Counters for each event; each must fire once per change.
        AddHandler p.ChannelEventsHandler.ChannelSoloMuteChanged, Sub() SoloMute += 1
        AddHandler p.UpdateChannelProperties, Sub(Sender) Properties += 1
        Dim Chn As AudioChannel = p.AudioChannels(0)
        Chn.Mute = True
        Assert.Equal(1, SoloMute)
        Assert.Equal(1, Properties)
        ' The mute also reaches the engine channel.
        Assert.True(Chn.AudioEngineChannel.Muted)
        Assert.True(p.Edit.Track.RemoveChannel(Chn.ID))
        ' After removal the channel's mute change no longer reaches the project's event.
        Chn.Mute = False
        Assert.Equal(1, SoloMute)
    End Sub
    <Fact>
    Public Sub LoadAsksForAMissingClipFileAndRemovesTheClip()
        Dim p As ProjectClass = NewProject("missing")
        Dim Wave As String = MakeWave(1, 1000)
        AddClip(p, p.AudioChannels(0).ID, 0, Wave)
        Assert.True(SaveFileManager.SaveProject(p, False))
        Dim FilePath As String = p.MainPath & "\" & p.FileName
        p.Close()
        Opened.Remove(p)
        File.Delete(Wave)

        ' The dialog names the missing file; "Remove audio" closes it with Cancel.
        Dim Asked As String = Nothing
        ' The load shows its dialog modally; that dialog's message loop runs this Windows Forms
        ' timer's ticks, and setting DialogResult on a modal form closes it.
        Dim Answer As New Timer With {.Interval = 200}
        AddHandler Answer.Tick, Sub()
                                    ' ToList copies the open forms first, so closing one does not
                                    ' change the collection being walked.
                                    For Each Dlg In Application.OpenForms.OfType(Of dlgFileNotFound)().ToList()
                                        Asked = Dlg.MissingFile
                                        Dlg.DialogResult = DialogResult.Cancel
                                    Next
                                End Sub
        Answer.Start()
        Dim q As ProjectClass = SaveFileManager.LoadProject(FilePath, Nothing)
        ' Stopped once the load returns, so it answers no later dialog.
        Answer.Stop()
        Opened.Add(q)
        Assert.Equal(Wave, Asked)
        ' Answering Cancel removes the clip whose file is missing.
        Assert.Empty(q.AudioChannel(q.ChannelsOrder(0)).AudioEngineEvents.EventsList)
    End Sub
    <Fact>
    Public Sub RemovedChannelsTakeTheirSendsAlong()
        Dim p As ProjectClass = NewProject("sends")
        Dim AuxID As Long = p.Edit.Track.AddNewAuxiliar()
        Dim Aux As AudioChannel = p.AudioChannel(AuxID)
        Dim A As AudioChannel = p.AudioChannels(0), B As AudioChannel = p.AudioChannels(1)
        ' Sends as the aux menu adds them: the send, then its connector on the aux channel.
        Dim C As AudioChannel = p.AudioChannel(p.Edit.Track.AddNewAudioTrack())
        For Each Chn In {A, B, C}
            Chn.Sends.Add(New SendClass(p) With {.AuxID = AuxID})
            p.Audio.GetAuxiliarConnector(Chn, AuxID, True)
        Next
        ' C's send is made pre-fader on its strip, then its level is set.
        C.ChangeAuxSettings(AuxID, New BriteRel.iAudioChannelDefinitions.AuxDataClass With {.isPreFader = True})
        C.ChangeAuxSettings(AuxID, New BriteRel.iAudioChannelDefinitions.AuxDataClass With {.isPreFader = True, .Level = -3})
        ' Removing A takes its connector off the aux channel, while B's stays.
        Assert.True(p.Edit.Track.RemoveChannel(A.ID))
        Assert.DoesNotContain(Aux.AudioEngineChannel.Inputs, Function(i) TypeOf i Is InternalConnector AndAlso CType(i, InternalConnector).InputObj Is A.AudioEngineChannel)
        Assert.Contains(Aux.AudioEngineChannel.Inputs, Function(i) TypeOf i Is InternalConnector AndAlso CType(i, InternalConnector).InputObj Is B.AudioEngineChannel)
        Assert.True(p.Edit.Track.RemoveChannel(C.ID))
        ' C's pre-fader send feeds the aux from its Out_PreFader, so that is the connector
        ' checked.
        Assert.DoesNotContain(Aux.AudioEngineChannel.Inputs, Function(i) TypeOf i Is InternalConnector AndAlso CType(i, InternalConnector).InputObj Is C.AudioEngineChannel.Out_PreFader)
        ' Removing the aux channel clears B's send to it.
        Assert.True(p.Edit.Track.RemoveChannel(AuxID))
        Assert.Empty(B.Sends)
    End Sub
End Class

''' <summary>
''' DisableParallelization keeps this collection from running alongside any other, since the tests
''' share engine settings and the plug-in list.
''' </summary>
<CollectionDefinition("Project", DisableParallelization:=True)>
Public Class ProjectCollection
End Class
