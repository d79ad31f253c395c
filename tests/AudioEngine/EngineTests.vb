Imports System.IO
Imports AudioEngine

''' <summary>
''' The engine's jobs, with the graph built as the project builds it: clips in an AudioEventsData
''' plugged into an input channel, the input channel into a main channel, the main channel into an
''' OutputChannel on the first two outputs. They run on the stand-in devices (BASS family, ASIO).
''' </summary>
<Collection("AudioEngine")>
Public Class EngineTests
    Implements IDisposable

    Private Const Rate As Integer = 44100

    Public Sub New()
        AE.DriverMode = AE.DriverMode_Enum.WDM
        Assert.True(AE.Global_Init(IntPtr.Zero), AE.Global_Init_ERRORMSG)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AE.Global_Free()
    End Sub

    Friend Shared Function TempPath(ByVal Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Extension)
    End Function

    ''' <summary>A 16-bit WAV of Rate Hz; Sample(channel, frame) gives each value.</summary>
    Friend Shared Function MakeWave(ByVal Frames As Integer, ByVal Channels As Integer, ByVal Sample As Func(Of Integer, Integer, Short)) As String
        Return MakeWave(TempPath(".wav"), Frames, Channels, Sample)
    End Function

    ''' <summary>The same WAV written at wPath.</summary>
    Friend Shared Function MakeWave(ByVal wPath As String, ByVal Frames As Integer, ByVal Channels As Integer, ByVal Sample As Func(Of Integer, Integer, Short)) As String
        Using w As New BinaryWriter(File.Create(wPath))
            w.Write("RIFF".ToCharArray()) : w.Write(36 + Frames * 2 * Channels) : w.Write("WAVEfmt ".ToCharArray())
            w.Write(16) : w.Write(1S) : w.Write(CShort(Channels)) : w.Write(Rate) : w.Write(Rate * 2 * Channels)
            w.Write(CShort(2 * Channels)) : w.Write(16S) : w.Write("data".ToCharArray()) : w.Write(Frames * 2 * Channels)
            For i As Integer = 0 To Frames - 1
                For c As Integer = 0 To Channels - 1
                    w.Write(Sample(c, i))
                Next
            Next
        End Using
        Return wPath
    End Function

    ''' <summary>The 16-bit samples of a WAV written by the engine (interleaved).</summary>
    Friend Shared Function ReadWave(ByVal wPath As String, ByRef Channels As Integer) As Short()
        Dim b() As Byte = File.ReadAllBytes(wPath)
        Channels = BitConverter.ToInt16(b, 22)
        Dim o As Integer = 12
        Do While Text.Encoding.ASCII.GetString(b, o, 4) <> "data"
            o += 8 + BitConverter.ToInt32(b, o + 4)
        Loop
        Dim n As Integer = Math.Min(BitConverter.ToInt32(b, o + 4), b.Length - o - 8) \ 2
        Dim s(n - 1) As Short
        Buffer.BlockCopy(b, o + 8, s, 0, n * 2)
        Return s
    End Function

    ''' <summary>What ffprobe reads of Entries in FilePath; in the default Format, the values alone, one a line.</summary>
    Friend Shared Function Probe(ByVal FilePath As String, ByVal Entries As String, Optional ByVal Format As String = "default=nw=1:nk=1") As String
        Dim wInfo As New Diagnostics.ProcessStartInfo("ffprobe", "-v error -show_entries " & Entries & " -of " & Format & " """ & FilePath & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using Proc As Diagnostics.Process = Diagnostics.Process.Start(wInfo)
            Probe = Proc.StandardOutput.ReadToEnd().Trim()
            Proc.WaitForExit()
        End Using
    End Function

    ''' <summary>The duration in seconds that ffprobe reads in FilePath (the file's, unless Entries names another).</summary>
    Friend Shared Function Seconds(ByVal FilePath As String, Optional ByVal Entries As String = "format=duration") As Double
        Return Double.Parse(Probe(FilePath, Entries), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>An engine with one input channel playing Clips into a main channel on outputs 1-2.</summary>
    Friend Shared Function MakeEngine(ByVal Clips As IEnumerable(Of WaveEventClass), ByRef Input As AudioChannel) As AE
        Dim Engine As New AE
        Dim Events As New AudioEventsData(AE.SampleRate, Engine.MidiClock)
        Events.LockEventList()
        For Each Ev In Clips
            Events.AddEvent(Ev)
        Next
        Events.UnLockEventList()
        Input = New AudioChannel(AE.SampleRate)
        Input.PlugChannel(Events)
        Engine.InputChannels.Add(Input)
        Dim Main As New AudioChannel(AE.SampleRate)
        Main.PlugChannel(Input)
        Engine.MainChannels.Add(Main)
        Dim Out As New OutputChannel(AE.SampleRate)
        Out.DeviceIDs(0) = AE.ASIOOutputs(0)
        Out.DeviceIDs(1) = AE.ASIOOutputs(1)
        Out.TotalChannels = 2
        Out.InputObj = Main
        Engine.Util_AddOutputChannel(Out)
        Return Engine
    End Function

    ''' <summary>Bounces as the export does: Init in FastBounce mode, Start runs it, Stop and Free close the file.</summary>
    Friend Shared Function Bounce(ByVal Engine As AE, ByVal TotalSamples As Long, ByVal SilenceSamples As Boolean, Optional ByVal KeepAs As String = Nothing) As Short()
        Dim wPath As String = If(KeepAs, TempPath(".wav"))
        Engine.FastBounceObj.FilePath = wPath
        Engine.FastBounceObj.TotalSamples = TotalSamples
        Engine.FastBounceObj.SilenceSamples = SilenceSamples
        Assert.True(Engine.Init(AE.EngineRunMode_ENUM.FastBounce, 0), Engine.ErrorString)
        Assert.True(Engine.Start())
        Engine.Stop()
        Engine.Free(False, True)
        Dim Channels As Integer
        Dim Samples() As Short = ReadWave(wPath, Channels)
        Assert.Equal(2, Channels)
        If KeepAs Is Nothing Then File.Delete(wPath)
        Return Samples
    End Function

    Private Shared Function Clip(ByVal FilePath As String, ByVal BeatPos As Double, ByVal StartMS As Double, ByVal EndMS As Double) As WaveEventClass
        Return New WaveEventClass With {.ID = AE.IDCounter, .FilePath = FilePath, .BeatPos = BeatPos, .StartSampleMS = StartMS, .EndSampleMS = EndMS}
    End Function

    <Fact>
    Public Sub BounceMixesClipsWithGainAndFades()
        ' Left is a ramp, right a constant, so every sample tells where in the file it came from.
        Dim Source As String = MakeWave(2 * Rate, 2, Function(c, i) If(c = 0, CShort(i Mod 20000 - 10000), 12000S))
        ' The clock runs at 60 BPM: a beat is a second. Clip A plays the first second at -6 dB with a
        ' 0.1 beat fade-in; clip B plays 200..700 ms of the file from beat 1.5 with a 0.1 beat fade-out.
        Dim A As WaveEventClass = Clip(Source, 0, 0, 1000)
        A.Gain = -6 : A.FadeIN_LengthBeats = 0.1
        Dim B As WaveEventClass = Clip(Source, 1.5, 200, 700)
        B.FadeOUT_LengthBeats = 0.1
        Dim Input As AudioChannel = Nothing
        Dim Out() As Short = Bounce(MakeEngine({A, B}, Input), CLng(2.2 * Rate), False)

        Dim Fade As Integer = Rate \ 10
        For Frame As Integer = 0 To CInt(2.2 * Rate) - 1
            Dim L As Double = 0, R As Double = 0
            If Frame < Rate Then
                Dim f As Double = 0.5 * Math.Min(1, Frame / Fade)
                L = (Frame Mod 20000 - 10000) / 32768 * f : R = 12000 / 32768 * f
            ElseIf Frame >= 1.5 * Rate AndAlso Frame < 2 * Rate Then
                Dim k As Integer = Frame - CInt(1.5 * Rate) + CInt(0.2 * Rate)
                Dim f As Double = Math.Min(1, (CInt(0.7 * Rate) - k) / Fade)
                L = (k Mod 20000 - 10000) / 32768 * f : R = 12000 / 32768 * f
            End If
            Assert.InRange(Out(Frame * 2), Math.Round(L * 32767) - 2, Math.Round(L * 32767) + 2)
            Assert.InRange(Out(Frame * 2 + 1), Math.Round(R * 32767) - 2, Math.Round(R * 32767) + 2)
        Next
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub ChannelWithoutMainFaderPlaysThroughFastConnectors()
        ' As the project routes a channel that goes straight to the outputs: one fast connector per
        ' output, each taking one side of the channel, each feeding a one-channel output.
        Dim Source As String = MakeWave(Rate, 2, Function(c, i) If(c = 0, 3000S, -7000S))
        Dim Engine As New AE
        Dim Events As New AudioEventsData(AE.SampleRate, Engine.MidiClock)
        Events.LockEventList()
        Events.AddEvent(Clip(Source, 0, 0, 1000))
        Events.UnLockEventList()
        Dim Channel As New AudioChannel(AE.SampleRate)
        Channel.PlugChannel(Events)
        Engine.InputChannels.Add(Channel)
        For Side As Integer = 0 To 1
            Dim Connector As New FastConnector(AE.SampleRate) With {.OutputDeviceID = AE.ASIOOutputs(Side).ID}
            Connector.PlugChannel(Channel, Side)
            Dim Out As New OutputChannel(AE.SampleRate) With {.TotalChannels = 1, .InputObj = Connector}
            Out.DeviceIDs(0) = AE.ASIOOutputs(Side)
            Engine.Util_AddOutputChannel(Out)
        Next
        Dim S() As Short = Bounce(Engine, Rate \ 2, False)
        Assert.Equal(CShort(Math.Round(3000 / 32768 * 32767)), S(2 * 2000))
        Assert.Equal(CShort(Math.Round(-7000 / 32768 * 32767)), S(2 * 2000 + 1))
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub ClipEqAndClipEffectShapeTheClip()
        ' A 500 Hz tone on the left only; the clip's 500 Hz band at +12 dB, then a stereo imager at
        ' width 0 as the clip's effect: both sides carry half of the raised tone.
        Dim Source As String = MakeWave(Rate, 2, Function(c, i) If(c = 0, CShort(3276.8 * Math.Sin(2 * Math.PI * 500 * i / Rate)), 0S))
        AudioClipFX_Settings.ClipFXPool = New ClipFXPool_Class
        Dim Ev As WaveEventClass = Clip(Source, 0, 0, 1000)
        Ev.FXSettings.Band3Gain = 12
        Dim Imager As Object = DrateRix.AudioFxListClass.GetNewFxObj("Stereo Imager", Rate, New MidiClock(New Object))
        Imager.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
        Imager.Init(0, AE.ASIO_BufferSize, Rate, False)
        Imager.Program_SetDeNormalizedParameter(0, 0)
        Ev.FXSettings.AddVST(Imager)
        Ev.FXSettings.ChangeFXPathOrderFLAG = True
        Dim Input As AudioChannel = Nothing
        Dim Out() As Short = Bounce(MakeEngine({Ev}, Input), Rate, False)
        Dim PeakL, PeakR As Integer
        For Frame As Integer = Rate \ 2 To Rate - 1
            PeakL = Math.Max(PeakL, Math.Abs(CInt(Out(Frame * 2))))
            PeakR = Math.Max(PeakR, Math.Abs(CInt(Out(Frame * 2 + 1))))
        Next
        Dim Expected As Double = 0.1 * 10 ^ (12 / 20) / 2 * 32767
        Assert.InRange(PeakL, Expected * 0.97, Expected * 1.03)
        Assert.InRange(PeakR, Expected * 0.97, Expected * 1.03)
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub AmpSimShapesTheBounceAsChannelInsertAndAsClipEffect()
        ' Added as the program adds them with the engine stopped: the insert unwired in the channel's
        ' list, the clip effect initialised before the clip's chain is wired.
        Dim Source As String = MakeWave(Rate, 2, Function(c, i) CShort(3000 * Math.Sin(2 * Math.PI * 500 * i / Rate)))
        Dim Input As AudioChannel = Nothing
        Dim Dry() As Short = Bounce(MakeEngine({Clip(Source, 0, 0, 1000)}, Input), Rate, False)
        Dim Engine As AE = MakeEngine({Clip(Source, 0, 0, 1000)}, Input)
        Dim Insert As VSTFx = EffectTests.MakeFx("AmpSim FX")
        Insert.InputObj = Nothing
        Input.FXList.Add(Insert)
        Dim AsInsert() As Short = Bounce(Engine, Rate, False)
        AudioClipFX_Settings.ClipFXPool = New ClipFXPool_Class
        Dim Ev As WaveEventClass = Clip(Source, 0, 0, 1000)
        Dim ClipFx As VSTFx = EffectTests.MakeFx("AmpSim FX")
        ClipFx.InputObj = Nothing
        ClipFx.Init(0, AE.ASIO_BufferSize, Rate, False)
        Ev.FXSettings.AddVST(ClipFx)
        Ev.FXSettings.ChangeFXPathOrderFLAG = True
        Dim AsClipFx() As Short = Bounce(MakeEngine({Ev}, Input), Rate, False)
        Dim Level = Function(S() As Short) S.Max(Function(v) Math.Abs(CInt(v)))
        For Each Wet In {AsInsert, AsClipFx}
            Assert.Equal(Dry.Length, Wet.Length)
            Assert.NotInRange(Level(Wet), Level(Dry) * 0.9, Level(Dry) * 1.1)
        Next
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub PreFaderSendReachesTheAuxWithItsTrimAndPan()
        ' The input channel is muted; its block before the fader goes through a send at -6 dB trim,
        ' panned hard left, to an aux channel, which the main channel mixes.
        Dim Source As String = MakeWave(Rate, 2, Function(c, i) 8000S)
        Dim Input As AudioChannel = Nothing
        Dim Engine As AE = MakeEngine({Clip(Source, 0, 0, 1000)}, Input)
        Input.Muted = True
        Dim Aux As New AudioChannel(AE.SampleRate)
        Dim Send As New InternalConnector(AE.SampleRate, Input.Out_PreFader) With {.Trim = -6, .Pan = -1}
        Aux.PlugChannel(Send)
        Engine.AuxiliarChannels.Add(Aux)
        Engine.MainChannels(0).PlugChannel(Aux)
        Dim Out() As Short = Bounce(Engine, Rate \ 2, False)
        ' Hard left is the pan law's +3 dB on the left and nothing on the right.
        Dim Left As Double = Math.Round(8000 / 32768 * 0.5 * 2 ^ (3 / 6) * 32767)
        Assert.InRange(Out(2 * 3000), Left - 1, Left + 1)
        Assert.Equal(0S, Out(2 * 3000 + 1))
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub TrialBounceSilencesHalfASecondEveryFifteenSeconds()
        Dim Source As String = MakeWave(17 * Rate, 1, Function(c, i) 16000S)
        Dim Input As AudioChannel = Nothing
        Dim Engine As AE = MakeEngine({Clip(Source, 0, 0, 17000)}, Input)
        Dim Out() As Short = Bounce(Engine, 17 * Rate, True)
        Dim Silent As Integer = 0, FirstSilent As Integer = -1
        For Frame As Integer = 0 To 17 * Rate - 1
            If Out(Frame * 2) = 0 AndAlso Out(Frame * 2 + 1) = 0 Then
                Silent += 1
                If FirstSilent < 0 Then FirstSilent = Frame
            End If
        Next
        Assert.InRange(FirstSilent, 15 * Rate, 15 * Rate + 1024)
        Assert.InRange(Silent, Rate \ 2 - 1024, Rate \ 2 + 1024)
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub VolumeAutomationScalesTheChannel()
        Dim Source As String = MakeWave(2 * Rate, 1, Function(c, i) 8000S)
        Dim Input As AudioChannel = Nothing
        Dim Engine As AE = MakeEngine({Clip(Source, 0, 0, 2000)}, Input)
        ' The lane starts at 0.5 (-6 dB on the strip's scale) and rises to 0.75 at beat 1, then holds.
        Dim Lane As New AutomationClass(1, 2) With {.AutomationType = AutomationClass.AutomationType_ENUM.Volume}
        Lane.Points(0).Value = 0.5 : Lane.Points(1).Value = 0.5
        Lane.Points.Add(New AutomationClass.AutomationPointClass(1, 0.75, 3))
        Input.Automation_Add(Lane)
        Dim Out() As Short = Bounce(Engine, 2 * Rate, False)
        Dim Level = Function(v As Double) 8000 / 32768 * 2 ^ ((40 * Math.Log10(v) + 6) / 6) * 32767
        ' Frame f is at Out(2 f): half way up the ramp at beat 0.5, the top from beat 1 on.
        Assert.InRange(Out(0), Level(0.5) - 2, Level(0.5) + 2)
        Assert.InRange(Out(Rate), Level(0.625) - 8, Level(0.625) + 8)
        Assert.InRange(Out(2 * Rate), Level(0.75) - 8, Level(0.75) + 8)
        Assert.InRange(Out(3 * Rate), Level(0.75) - 2, Level(0.75) + 2)
        File.Delete(Source)
    End Sub

    <Fact>
    Public Sub BounceConvertsToWma()
        Dim Source As String = MakeWave(3 * Rate, 2, Function(c, i) CShort(8000 * Math.Sin(i / 20.0)))
        Dim Input As AudioChannel = Nothing
        Dim Wave As String = TempPath(".wav"), Wma As String = TempPath(".wma")
        Bounce(MakeEngine({Clip(Source, 0, 0, 3000)}, Input), 3 * Rate, False, Wave)
        ' As the export does: open both files, then encode until done.
        Dim Encoder As New WmaEncoder With {.SourceWAVE_File = Wave, .OutputWMA_File = Wma}
        Assert.True(Encoder.OpenFiles(), Encoder.errorString)
        Dim Done As Double
        Do Until Encoder.Encode(Done)
        Loop
        Assert.Equal(1.0, Done)
        Dim Info As String = Probe(Wma, "format=duration:stream=codec_name", "default=nw=1")
        Assert.Contains("codec_name=wmav2", Info)
        Dim Seconds As Double = Double.Parse(Info.Split({"duration="}, StringSplitOptions.None)(1).Split(CChar(vbLf))(0), Globalization.CultureInfo.InvariantCulture)
        ' The bounce ends on a whole block: 3 s and at most one block more.
        Assert.InRange(Seconds, 2.95, 3.1)
        File.Delete(Source) : File.Delete(Wave) : File.Delete(Wma)
    End Sub

    <Fact>
    Public Sub PlaybackAdvancesAtTheDevicePace()
        Dim Source As String = MakeWave(Rate, 2, Function(c, i) 1000S)
        Dim Input As AudioChannel = Nothing
        Dim Engine As AE = MakeEngine({Clip(Source, 0, 0, 1000)}, Input)
        Assert.True(Engine.Init(AE.EngineRunMode_ENUM.Play, 0), Engine.ErrorString)
        Dim Clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Assert.True(Engine.Start())
        Threading.Thread.Sleep(1000)
        Dim Pos As Long = Engine.PlaybackSamplePos
        Dim Elapsed As Double = Clock.Elapsed.TotalSeconds
        Engine.Stop()
        Dim BeatPos As Double = AE.PlaybackBeatPos
        ' Started again without a new Init, it plays on.
        Assert.True(Engine.Start())
        Engine.Stop()
        Engine.Free(True, True)
        ' The prefill runs ahead of the device by the buffer, the rest at real-time pace.
        Assert.InRange(Pos, CLng(0.5 * Rate), CLng((Elapsed + 0.5) * Rate))
        Assert.Equal(BeatPos, Pos / Rate, 6)
        File.Delete(Source)
    End Sub
End Class
