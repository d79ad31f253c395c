Imports System.IO
Imports AudioEngine

''' <summary>The ASIO driver, recording from the stand-in record device, and MIDI files read into the engine.</summary>
<Collection("AudioEngine")>
Public Class InputMidiTests
    Private Const Rate As Integer = 44100

    <Fact>
    Public Sub RecordingWritesTheArmedInputToAWave()
        ' Left counts up by 7 each frame, so any run of it shows where in the file it came from.
        Dim Source As String = EngineTests.MakeWave(Rate, 2, Function(c, i) CShort(If(c = 0, (i * 7) Mod 30000 - 15000, 5000)))
        Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Source)
        AE.DriverMode = AE.DriverMode_Enum.WDM
        Assert.True(AE.Global_Init(IntPtr.Zero), AE.Global_Init_ERRORMSG)
        Try
            Dim Engine As New AE
            Dim Input As New DeviceInput(AE.SampleRate)
            Input.DeviceIDs(0) = AE.ASIOInputs(0)
            Input.DeviceIDs(1) = AE.ASIOInputs(1)
            Input.TotalDevices = 2
            Input.MessageToHost = Function(Message) If(Message = AE.MessageToHostENUM.CanEnableInput, 1, 0)
            Input.Enabled = True
            Dim Channel As New AudioChannel(AE.SampleRate)
            Channel.PlugChannel(Input)
            Engine.InputChannels.Add(Channel)
            Assert.True(Engine.Init(AE.EngineRunMode_ENUM.Rec, 0), Engine.ErrorString)
            Engine.RecorderOBJ = New Recorder
            Assert.True(Engine.RecorderOBJ.Init(Engine))
            Dim Writer As New FileWriter With {.TotalChannels = 2, .FilePath = EngineTests.TempPath(".wav")}
            Writer.Init(0, AE.ASIO_BufferSize, 0, False)
            Writer.InputObj = Input
            Writer.InputDeviceLatencyMS = Input.DeviceIDs(0).WDM_RecordLatencyMS
            Engine.RecorderOBJ.AddWriter(Writer)
            Engine.RecorderOBJ.StartRecording()
            Engine.RecorderOBJ.Start()
            Assert.True(Engine.Start())
            Threading.Thread.Sleep(1500)
            Engine.Stop()
            Engine.Free(True, True)
            ' The input stays on for the next take.
            Assert.True(Input.Enabled)

            Dim Channels As Integer
            Dim Rec() As Short = EngineTests.ReadWave(Writer.FilePath, Channels)
            Assert.Equal(2, Channels)
            Assert.True(Rec.Length \ 2 > Rate \ 2)
            ' The device's samples arrive in order, none twice: leaving out the silence of blocks the
            ' device had not filled yet, the take is the file from its start.
            Dim Next_ As Integer = 0
            For Frame As Integer = 0 To Rec.Length \ 2 - 1
                If Rec(Frame * 2 + 1) = 0 Then Continue For
                Assert.True(Next_ < Rate AndAlso Math.Abs(Rec(Frame * 2) - ((Next_ * 7) Mod 30000 - 15000)) <= 1, "frame " & Frame)
                Assert.InRange(Rec(Frame * 2 + 1), 4999S, 5001S)
                Next_ += 1
            Next
            Assert.True(Next_ > Rate \ 2, Next_ & " frames of the file recorded")
            File.Delete(Writer.FilePath)
        Finally
            AE.Global_Free()
            Environment.SetEnvironmentVariable("DRAVATIX_INPUT_WAV", Nothing)
            File.Delete(Source)
        End Try
    End Sub

    <Fact>
    Public Sub DefaultSettingsOpenTheAsioDriverAndPlay()
        ' A fresh setting names the default driver, as on a first start.
        AE.DriverMode = AE.DriverMode_Enum.ASIO
        AE.ASIOSettings = New ASIO.ASIOSettings
        Assert.Contains(AE.ASIOSettings.DriverName, AE.ASIODriversList)
        Assert.True(AE.Global_Init(IntPtr.Zero), AE.Global_Init_ERRORMSG)
        Try
            Assert.Equal(2, AE.ASIOOutputs.Count)
            Dim Source As String = EngineTests.MakeWave(Rate, 2, Function(c, i) 1000S)
            Dim Input As AudioChannel = Nothing
            Dim Engine As AE = EngineTests.MakeEngine({New WaveEventClass With {.ID = AE.IDCounter, .FilePath = Source, .EndSampleMS = 1000}}, Input)
            Assert.True(Engine.Init(AE.EngineRunMode_ENUM.Play, 0), Engine.ErrorString)
            Assert.True(Engine.Start())
            Threading.Thread.Sleep(500)
            Dim Pos As Long = Engine.PlaybackSamplePos
            Engine.Stop()
            Engine.Free(False, True)
            ' The driver calls the engine at the pace of the sound card.
            Assert.InRange(Pos, CLng(0.3 * Rate), CLng(0.7 * Rate))
            Assert.True(Input.AverageLevel_Left > 0)
            IO.File.Delete(Source)
        Finally
            AE.Global_Free()
        End Try
    End Sub

    ''' <summary>
    ''' A two-track file, imported: tempo 120 then 60 from beat 4; C4 from beat 0 to 1, E4 from 4
    ''' to 5, and volume 80 and a pitch bend to 12288 (low part 0, high part &amp;H60) at beat 1 on
    ''' channel 1.
    ''' </summary>
    Private Shared Function ImportMidiFile() As MidiFileImport
        Dim Header() As Byte = {&H4D, &H54, &H68, &H64, 0, 0, 0, 6, 0, 1, 0, 2, 1, &HE0}
        Dim Tempo() As Byte = {0, &HFF, &H51, 3, 7, &HA1, &H20, &H8F, 0, &HFF, &H51, 3, &HF, &H42, &H40, 0, &HFF, &H2F, 0}
        Dim Notes() As Byte = {0, &H90, &H3C, &H64, &H83, &H60, &H80, &H3C, &H40, 0, &HB0, 7, 80, 0, &HE0, 0, &H60, &H8B, &H20, &H90, &H40, &H64, &H83, &H60, &H80, &H40, 0, 0, &HFF, &H2F, 0}
        Dim wPath As String = EngineTests.TempPath(".mid")
        Using w As New FileStream(wPath, FileMode.Create)
            w.Write(Header, 0, Header.Length)
            For Each Track In {Tempo, Notes}
                w.Write({&H4D, &H54, &H72, &H6B, 0, 0, 0, CByte(Track.Length)}, 0, 8)
                w.Write(Track, 0, Track.Length)
            Next
        End Using
        Dim Import As New MidiFileImport
        Assert.True(Import.ImportFile(wPath), Import.ErrorString)
        File.Delete(wPath)
        Return Import
    End Function

    ''' <summary>A clock that follows the tempo map of these events.</summary>
    Private Shared Function TempoMapClock(ByVal TempoEvents As List(Of MidiEvent)) As MidiClock
        Dim Clock As New MidiClock(New Object) With {.TempoEvents = TempoEvents, .SampleRate = Rate}
        Clock.SingleBPM_Mode = False
        Clock.TempoChanged()
        Return Clock
    End Function

    <Fact>
    Public Sub MidiFileGivesNotesAtTheTempoMapsSamples()
        Dim Import As MidiFileImport = ImportMidiFile()
        Assert.Equal({120.0, 60.0}, Import.Tempo.Select(Function(t) t.FloatData).ToArray())

        Dim Volume As AutomationClass = Import.Automations(0, 7)
        Assert.Equal(AutomationClass.AutomationType_ENUM.Midi_Controller, Volume.AutomationType)
        ' The lane starts at the controller's centre and reaches the file's value at beat 1.
        Assert.Equal(64 / 127, Volume.GetValueAtPosition(0), 6)
        Assert.Equal(80 / 127, Volume.GetValueAtPosition(2), 6)
        ' The bend's second data byte is its high part: 12288 of 16384.
        Assert.Equal(0.75, Import.Automations(0, &H80).GetValueAtPosition(2), 6)

        Dim Clock As MidiClock = TempoMapClock(Import.Tempo)
        Dim Events As New MidiEventsData(Import.Channels(0)) With {.MidiClock = Clock}
        Assert.Equal(2, Events.MidiEvents.Count)
        Events.Init(0, 512, Rate)
        Events.Start()
        Dim Heard As New List(Of String)
        For Pos As Long = 0 To 140000 Step 512
            Assert.Equal(MidiDataFlow_ParentClass.RequestDataResult.Valid, Events.RequestData(Pos, 512))
            For Each E In Events.RawEvents
                Heard.Add((Pos + E.RelativeSamplePos) & ":" & Hex(E.RawData(0)) & "," & E.RawData(1) & "," & E.RawData(2))
            Next
        Next
        ' 120 BPM: beat 1 is 22050 and beat 4 is 88200; then 60 BPM: beat 5 is 132300.
        Assert.Equal({"0:90,60,100", "22050:80,60,0", "88200:90,64,100", "132300:80,64,0"}, Heard.ToArray())
    End Sub

    <Fact>
    Public Sub TempoMapTakesOnlyTempoEventsAndForgetsAHintPastItsEnd()
        Dim Import As MidiFileImport = ImportMidiFile()
        ' Time signatures between and after the two tempos make no region.
        Dim Events As New List(Of MidiEvent)(Import.Tempo)
        Events.Insert(1, New MidiEvent With {.EventType = MidiEvent.MidiEvent_Type.TimeSignature, .BeatN = 2})
        Events.Add(New MidiEvent With {.EventType = MidiEvent.MidiEvent_Type.TimeSignature, .BeatN = 6})
        Dim Clock As MidiClock = TempoMapClock(Events)
        Assert.Equal(60.0, Clock.GetLastTempoBPM())
        Dim Hint As Integer = 0
        Assert.Equal(132300L, Clock.GetSample_From_BeatN(5.0, Hint))
        Assert.Equal(1, Hint)
        ' With the second tempo gone, the kept hint lies past the table.
        Clock.TempoEvents = New List(Of MidiEvent) From {Import.Tempo(0)}
        Clock.TempoChanged()
        Assert.Equal(120.0, Clock.GetTempo_At_SampleN(132300, Hint))
    End Sub

    <Fact>
    Public Sub ChannelVelocityFactorCapsLoudNotesAt127InsteadOfWrapping()
        Dim Import As MidiFileImport = ImportMidiFile()
        Dim Clock As MidiClock = TempoMapClock(Import.Tempo)
        Dim Channel As New MidiChannel With {.VelocityFactor = 1.5}
        Channel.Inputs.Add(New MidiEventsData(Import.Channels(0)) With {.MidiClock = Clock})
        Assert.True(Channel.Init(0, 512, Rate), Channel.ErrorString)
        Channel.Start()
        Assert.Equal(MidiDataFlow_ParentClass.RequestDataResult.Valid, Channel.RequestData(0, 512))
        ' The file's C4 has velocity 100; 1.5 times that is past what MIDI carries, so it is held at 127.
        Dim NoteOn As RawMidiEvent = Channel.RawEvents.Single(Function(E) (E.RawData(0) And &HF0) = &H90)
        Assert.Equal(127, NoteOn.RawData(2))
    End Sub
End Class
