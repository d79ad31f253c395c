Imports AudioEngine
Imports AudioEngine.DrateRix

''' <summary>
''' The built-in effects, made from their "gf:" paths by the plug-in manager as the program makes them, each run as a channel runs
''' its inserts (on the block before it) on a signal whose result their parameters explain.
''' </summary>
<Collection("AudioEngine")>
Public Class EffectTests
    Private Const Rate As Integer = 44100
    Private Const N As Integer = 512

    ''' <summary>Holds the block an effect works on, as a channel holds its mix for its inserts.</summary>
    Friend Class BlockSource
        Inherits DataFlow_ParentClass
        Public Sub New()
            Buffer = New Single(N * 2 - 1) {}
            TotalChannels = 2
        End Sub
        Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
            Return RequestDataResult.Valid
        End Function
        Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
            Return True
        End Function
    End Class

    Friend Shared Function MakeFx(ByVal Name As String) As VSTFx
        Dim Fx As VSTFx = VSTManager.Manager.GetVSTObj("gf:" & Name, Rate, New MidiClock(New Object))
        Assert.NotNull(Fx)
        Assert.True(Fx.LoadVST("gf:" & Name, 77))
        Fx.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
        Fx.InputObj = New BlockSource
        Return Fx
    End Function

    ''' <summary>Runs Frames samples of Signal(channel, frame) through Fx; returns left and right.</summary>
    Friend Shared Function Run(ByVal Fx As VSTFx, ByVal Frames As Integer, ByVal Signal As Func(Of Integer, Integer, Single)) As Single()()
        Assert.True(Fx.Init(0, N, Rate, False))
        Fx.Start()
        Dim Out()() As Single = {New Single(Frames - 1) {}, New Single(Frames - 1) {}}
        For Pos As Integer = 0 To Frames - 1 Step N
            Dim Src() As Single = Fx.InputObj.Buffer
            For i As Integer = 0 To N - 1
                Src(i) = Signal(0, Pos + i)
                Src(i + N) = Signal(1, Pos + i)
            Next
            Assert.Equal(DataFlow_ParentClass.RequestDataResult.Valid, Fx.RequestData(Pos, N))
            For i As Integer = 0 To Math.Min(N, Frames - Pos) - 1
                Out(0)(Pos + i) = Fx.Buffer(i)
                Out(1)(Pos + i) = Fx.Buffer(i + N)
            Next
        Next
        Return Out
    End Function

    Private Shared Function Sine(ByVal Freq As Double, ByVal Amp As Double) As Func(Of Integer, Integer, Single)
        Return Function(c, i) CSng(Amp * Math.Sin(2 * Math.PI * Freq * i / Rate))
    End Function

    Private Shared Function Impulse(ByVal c As Integer, ByVal i As Integer) As Single
        Return If(i = 0, 1.0F, 0.0F)
    End Function

    Private Shared Function Peak(ByVal Samples() As Single, ByVal From As Integer, ByVal Till As Integer) As Double
        Dim P As Double = 0
        For i As Integer = From To Till - 1
            P = Math.Max(P, Math.Abs(Samples(i)))
        Next
        Return P
    End Function

    <Fact>
    Public Sub CompressorDividesWhatPassesTheThresholdByTheRatio()
        Dim Fx As Object = MakeFx("Compressor")
        Fx.Program_SetDeNormalizedParameter(FxCompressor.ParamIndex.Attack, 0.01)
        Fx.Program_SetDeNormalizedParameter(FxCompressor.ParamIndex.Threshold, -12)
        ' A ratio of 6 dB is a divisor of 2 once the attack has run; output gain 0 dB.
        Fx.Program_SetDeNormalizedParameter(FxCompressor.ParamIndex.Ratio, 6)
        Fx.Program_SetDeNormalizedParameter(FxCompressor.ParamIndex.Gain, 0)
        Dim Loud = Run(Fx, 4 * N, Function(c, i) 0.5F)
        Assert.Equal(0.25, Loud(0)(4 * N - 1), 3)
        Dim Quiet = Run(Fx, 4 * N, Function(c, i) 0.1F)
        Assert.Equal(0.1, Quiet(1)(4 * N - 1), 3)
    End Sub

    <Fact>
    Public Sub NoiseGateLowersWhatStaysUnderTheThreshold()
        Dim Fx As Object = MakeFx("Noise Gate")
        Fx.Program_SetDeNormalizedParameter(0, 0.01)
        Fx.Program_SetDeNormalizedParameter(1, 5)
        Fx.Program_SetDeNormalizedParameter(2, -20)
        ' 12 dB of reduction divides by 4.
        Fx.Program_SetDeNormalizedParameter(3, 12)
        Dim Quiet = Run(Fx, 4 * N, Function(c, i) 0.01F)
        Assert.Equal(0.0025, Quiet(0)(4 * N - 1), 5)
        Dim Loud = Run(Fx, 4 * N, Function(c, i) 0.5F)
        Assert.Equal(0.5, Loud(0)(4 * N - 1), 4)
    End Sub

    <Fact>
    Public Sub ParametricEqRaisesItsBandByItsGain()
        Dim Fx As Object = MakeFx("Parametric EQ")
        Fx.Program_SetDeNormalizedParameter(0, 1000)
        Fx.Program_SetDeNormalizedParameter(1, 1)
        Fx.Program_SetDeNormalizedParameter(2, 12)
        Dim Out = Run(Fx, 16 * N, Sine(1000, 0.1))
        Assert.InRange(Peak(Out(0), 8 * N, 16 * N), 0.1 * 10 ^ (12 / 20) * 0.97, 0.1 * 10 ^ (12 / 20) * 1.03)
        Assert.InRange(Peak(Run(Fx, 16 * N, Sine(100, 0.1))(1), 8 * N, 16 * N), 0.1, 0.115)
    End Sub

    <Fact>
    Public Sub GraphicEqRaisesTheBandsFaderAndCutsWhereSwitchedOn()
        Dim Fx As FxGraphicEq = DirectCast(MakeFx("Graphic EQ"), FxGraphicEq)
        ' Band 6 is 1 kHz; +12 dB on it, nothing elsewhere.
        Fx.Program_SetDeNormalizedParameter(7, 12)
        Dim Out = Run(Fx, 16 * N, Sine(1000, 0.1))
        Assert.InRange(Peak(Out(0), 8 * N, 16 * N), 0.1 * 10 ^ (12 / 20) * 0.97, 0.1 * 10 ^ (12 / 20) * 1.03)
        ' The high cut at 3 kHz takes a 16 kHz tone far down.
        Fx.Program_SetParameter(12, 1)
        Fx.Program_SetDeNormalizedParameter(13, 3)
        Assert.InRange(Peak(Run(Fx, 16 * N, Sine(16000, 0.1))(1), 8 * N, 16 * N), 0, 0.01)
    End Sub

    <Fact>
    Public Sub DelayRepeatsTheInputAfterItsTime()
        Dim Fx As Object = MakeFx("Delay")
        ' Left: 100 ms, no feedback, half wet.
        Fx.Program_SetDeNormalizedParameter(0, 100)
        Fx.Program_SetDeNormalizedParameter(1, 0)
        Fx.Program_SetDeNormalizedParameter(2, 0.5)
        Dim Out = Run(Fx, 10 * N, AddressOf Impulse)
        Dim D As Integer = Rate \ 10
        Assert.Equal(0.5, Out(0)(0), 4)
        Assert.Equal(0.5, Out(0)(D), 4)
        Assert.Equal(0, Peak(Out(0), 1, D), 4)
        Assert.Equal(0, Peak(Out(0), D + 1, 10 * N), 4)
    End Sub

    <Fact>
    Public Sub ChorusMixesADelayedCopy()
        Dim Fx As Object = MakeFx("Chorus")
        Fx.Program_SetDeNormalizedParameter(FxChorus.ParamIndex.Mix, 0)
        Dim Dry = Run(Fx, 2 * N, Sine(300, 0.5))
        Assert.Equal(CDbl(Sine(300, 0.5)(0, 700)), Dry(0)(700), 5)
        ' Fully wet: 0.3 of the input plus 0.7 of the delay line (input x 0.8, then x 0.8); the copy
        ' comes no sooner than the delay time (10 ms).
        Fx.Program_SetDeNormalizedParameter(FxChorus.ParamIndex.Mix, 1)
        Fx.Program_SetDeNormalizedParameter(FxChorus.ParamIndex.DelayMS, 10)
        Dim Wet = Run(Fx, 8 * N, AddressOf Impulse)
        Assert.Equal(0.3 + 0.7 * 0.64, Wet(0)(0), 3)
        Assert.Equal(0, Peak(Wet(0), 1, Rate \ 100), 4)
        Assert.InRange(Peak(Wet(0), Rate \ 100, 8 * N), 0.1, 1)
    End Sub

    <Fact>
    Public Sub FlangerMixesAShortDelayedCopy()
        Dim Fx As Object = MakeFx("Flanger")
        Fx.Program_SetDeNormalizedParameter(1, 2)
        Fx.Program_SetDeNormalizedParameter(2, 1)
        ' Mix 1: dry and wet at 0.62 each (0.625 rounded to even), the wet copy 2 ms late or more.
        Dim Out = Run(Fx, 4 * N, AddressOf Impulse)
        Assert.Equal(0.62, Out(0)(0), 4)
        Assert.Equal(0, Peak(Out(0), 1, Rate \ 500), 4)
        Assert.InRange(Peak(Out(0), Rate \ 500, 4 * N), 0.1, 1)
    End Sub

    <Fact>
    Public Sub ReverbAddsADecayingTailByItsMix()
        Dim Fx As Object = MakeFx("Reverb")
        Fx.Program_SetDeNormalizedParameter(2, 0)
        Dim Dry = Run(Fx, 2 * N, Sine(300, 0.5))
        Assert.Equal(CDbl(Sine(300, 0.5)(1, 900)), Dry(1)(900), 5)
        Fx.Program_SetDeNormalizedParameter(0, 1)
        Fx.Program_SetDeNormalizedParameter(1, 10)
        Fx.Program_SetDeNormalizedParameter(2, 1)
        Dim Wet = Run(Fx, 2 * Rate, AddressOf Impulse)
        ' No dry signal, nothing before the first reflection (10 ms), a tail that dies away.
        Assert.Equal(0, Peak(Wet(0), 0, Rate \ 100), 4)
        Dim Early As Double = Peak(Wet(0), Rate \ 100, Rate \ 4)
        Assert.True(Early > 0.001)
        Assert.True(Peak(Wet(0), 3 * Rate \ 2, 2 * Rate) < Early / 10)
    End Sub

    <Fact>
    Public Sub SaturationShapesEachHalfByItsDrive()
        Dim Fx As Object = MakeFx("Saturation FX")
        ' Drive 2 x 5 = 10, the negative half at half level, 0 dB.
        Fx.Program_SetDeNormalizedParameter(0, 2)
        Fx.Program_SetDeNormalizedParameter(1, 0.5)
        Fx.Program_SetDeNormalizedParameter(2, 0)
        Dim Out = Run(Fx, N, Function(c, i) If(i Mod 2 = 0, 0.1F, -0.1F))
        Assert.Equal(Math.Tanh(1.0), Out(0)(0), 4)
        Assert.Equal(Math.Tanh(-0.5), Out(1)(1), 4)
    End Sub

    <Fact>
    Public Sub AmpSimDrivesHarderWithMoreGainOnOneChannel()
        Dim Fx As Object = MakeFx("AmpSim FX")
        Fx.Program_SetDeNormalizedParameter(0, 0)
        Dim Low = Run(Fx, 16 * N, Function(c, i) CSng(If(c = 0, 0.02, 0) * Math.Sin(2 * Math.PI * 500 * i / Rate)))
        Fx.Program_SetDeNormalizedParameter(0, 1)
        Dim High = Run(Fx, 16 * N, Function(c, i) CSng(If(c = 0, 0.02, 0) * Math.Sin(2 * Math.PI * 500 * i / Rate)))
        Assert.True(Peak(High(0), 8 * N, 16 * N) > 1.5 * Peak(Low(0), 8 * N, 16 * N))
        ' The amp is mono: the left input comes out on both sides.
        Assert.Equal(High(0)(10 * N), High(1)(10 * N))
    End Sub

    <Fact>
    Public Sub StereoImagerScalesTheSidesByItsWidth()
        Dim Fx As Object = MakeFx("Stereo Imager")
        Fx.Program_SetDeNormalizedParameter(0, 0)
        Fx.Program_SetDeNormalizedParameter(1, 0)
        Dim Mono = Run(Fx, N, Function(c, i) If(c = 0, 0.6F, 0.2F))
        Assert.Equal(0.4, Mono(0)(5), 5)
        Assert.Equal(0.4, Mono(1)(5), 5)
        Fx.Program_SetDeNormalizedParameter(0, 200)
        Dim Wide = Run(Fx, N, Function(c, i) If(c = 0, 0.6F, 0.2F))
        Assert.Equal(0.8, Wide(0)(5), 5)
        Assert.Equal(0.0, Wide(1)(5), 5)
    End Sub

    <Fact>
    Public Sub VoiceRemovalRaisesTheSidesAgainstTheCentre()
        Dim Fx As VSTFx = MakeFx("Voice Removal")
        ' Removal 1: the side signal three times, the centre as it was.
        Fx.Program_SetParameter(0, 1)
        Dim Out = Run(Fx, N, Function(c, i) If(c = 0, 0.6F, 0.2F))
        Assert.Equal(0.4 + 0.2 * 3, Out(0)(7), 5)
        Assert.Equal(0.4 - 0.2 * 3, Out(1)(7), 5)
    End Sub

    <Fact>
    Public Sub AutoDuckLowersItsChannelWhileTheDuckInputIsLoud()
        Dim Source As Object = MakeFx("AutoDuck Input")
        Dim Duck As Object = MakeFx("AutoDuck")
        Duck.Program_SetDeNormalizedParameter(0, 100)
        Duck.Program_SetDeNormalizedParameter(3, -20)
        Duck.Program_SetDeNormalizedParameter(4, -12)
        Source.Init(0, N, Rate, False) : Source.Start()
        Duck.Init(0, N, Rate, False) : Duck.Start()
        Dim Last As Single
        For Pos As Integer = 0 To 40 * N Step N
            ' The voice (duck input) is loud; the ducked channel carries a constant 0.5.
            For i As Integer = 0 To 2 * N - 1
                Source.InputObj.Buffer(i) = 0.5F
                Duck.InputObj.Buffer(i) = 0.5F
            Next
            Source.RequestData(Pos, N)
            Assert.Equal(0.5F, Source.Buffer(3))
            Duck.RequestData(Pos, N)
            ' The first attack falls from full level, not from silence.
            If Pos = 0 Then Assert.Equal(0.5, Duck.Buffer(0), 3)
            Last = Duck.Buffer(N - 1)
        Next
        ' -12 dB on the engine's scale is a quarter.
        Assert.Equal(0.125, Last, 3)
    End Sub

    <Fact>
    Public Sub ReverbKeepsItsTailWhenOnlyTheMixIsSetAgain()
        Dim A As Object = MakeFx("Reverb")
        Dim B As Object = MakeFx("Reverb")
        For Each Fx In {A, B}
            Fx.Program_SetDeNormalizedParameter(0, 1)
            Fx.Program_SetDeNormalizedParameter(1, 10)
            Fx.Program_SetDeNormalizedParameter(2, 0.5)
            Assert.True(Fx.Init(0, N, Rate, False))
            Fx.Start()
        Next
        For Block As Integer = 0 To 40
            ' B gets its Mix (index 2) again mid-tail; A is left alone.
            If Block = 10 Then B.Program_SetDeNormalizedParameter(2, 0.5)
            For Each Fx In {A, B}
                For i As Integer = 0 To 2 * N - 1
                    Fx.InputObj.Buffer(i) = If(Block = 0 AndAlso i = 0, 1.0F, 0.0F)
                Next
                Assert.Equal(DataFlow_ParentClass.RequestDataResult.Valid, Fx.RequestData(Block * N, N))
            Next
            ' Only the left side: the right side's offsets are drawn at random on each setting.
            Assert.Equal(CType(A.Buffer, Single()).Take(N), CType(B.Buffer, Single()).Take(N))
        Next
    End Sub

    <Fact>
    Public Sub BandTestFindsTheLoudestBandAtTheTone()
        Dim Fx As FxBandTest = DirectCast(MakeFx("BandTest"), FxBandTest)
        Dim Levels As List(Of FxBandTest.BandLevelClass) = Nothing
        AddHandler Fx.BandLevelsUpdated, Sub(L) Levels = L
        Dim Out = Run(Fx, 8 * N, Sine(440, 0.5))
        Assert.Equal(CDbl(Sine(440, 0.5)(0, 4000)), Out(0)(4000), 5)
        Dim Loudest As FxBandTest.BandLevelClass = Levels.OrderByDescending(Function(B) B.Level).First
        Assert.Equal(440, Loudest.Info_BandFreq, 0)
    End Sub
End Class
