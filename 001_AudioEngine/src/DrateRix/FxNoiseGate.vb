' Implements a stereo noise gate as an engine effect: it attenuates both channels while their
' averaged level stays under a threshold, and lets the level back up once the signal exceeds it.
' Four normalized parameters are stored in ParamValues, and UpdateParamsToEffectFormat turns them
' into per-sample step sizes for the current sample rate. RequestData_Internal pulls a block from
' InputObj and ramps the shared CurReduction divisor sample by sample. It also records the block's
' mean level, which the editor form reads through CurReduction_dB and Avg_dB. Init must run before
' processing so that the output buffer exists and the steps match the engine sample rate.
Imports System.Xml.Serialization
Imports System.Math
Imports AudioEngine.Util, AudioEngine.dB_Functions, AudioEngine.FxUtil.Functions
Imports System.Linq

Namespace DrateRix
Public Class FxNoiseGate
    Inherits VSTFx 

    ''' <summary>
    ''' These public fields are overwritten with the denormalized parameters on every parameter
    ''' update, so their initializers do not become the effect's defaults.
    ''' </summary>
    Public AttackMS As Single = 6.25
    Public ReleaseMS As Single = 50
    Public Threshold_dB As Single = -16
    Public Reduction As Single = 6


    Private AttackSamples As Integer
    Private ReleaseSamples As Integer

    ''' <summary>
    ''' Linear amplitude compared with each mixed sample; derived from Threshold_dB as 10^(dB/20).
    ''' </summary>
    Private Threshold As Double
    Private MaxReductionFactor As Double
    ''' <summary>
    ''' Amount CurReduction moves per sample, chosen so a full swing between 1 and
    ''' MaxReductionFactor takes AttackSamples or ReleaseSamples samples.
    ''' </summary>
    Private AttackStep As Double
    Private ReleaseStep As Double

    ''' <summary>
    ''' Current divisor applied to the output, kept between 1 (no attenuation) and
    ''' MaxReductionFactor (fully gated).
    ''' </summary>
    Private CurReduction As Double
    ''' <summary>
    ''' Mean absolute mixed amplitude of the last processed block, read by the editor's meter.
    ''' </summary>
    Private avgLinear As Double


    Private frmNoiseGateOBJ As frmNoiseGate

    Public dbg_DryRightSide As Boolean
    Private dbg_ConsoleOutputCounter As Integer

    '**********************************
    ' Parameters
    '**********************************
    Private CurProgramIndex As Integer = 0
    Private ParamNames() As String = {"Attack", "Release", "Threshold", "Reduction"}
    Private ParamLabels() As String = {"ms", "ms", "dB", "dB"}

    ''' <summary>
    ''' Normalized parameter store indexed like ParamNames; Program_SetParameter writes it and
    ''' UpdateParamsToEffectFormat reads indices 0 to 3.
    ''' </summary>
    Private ParamValues() As Single = New Single(ParamNames.Count) {}

    Private ProgramNames() As String = {"Default"}
    '**********************************

    Public ReadOnly Property CurReduction_dB As Double
        Get
            Return Get_dB_from_Factor(CurReduction)
        End Get
    End Property
    Public ReadOnly Property Avg_dB As Double
        Get
            ' Scales the block mean by 1/0.707 before converting it to dB for display.
            Return Get_dB_from_Value(avgLinear / 0.707)
        End Get
    End Property

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        EffectType = VST_FX_Type.Gate
        ' Falls back to 44100 Hz so the default parameters set below produce finite sample counts
        ' before Init supplies the real rate.
        If wSampleRate = 0 Then
            wSampleRate = 44100
        End If

        InternalEffect = True
        Me.MidiClock = MidiClock

        ObjectID = AE.IDCounter

        Info = New VST_INFO_Class

        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True

        Info.dllPath = "gf:noise gate"
        Info.effectName = "Noise Gate"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 350
        Info.editorHeight = 136
        Info.HasTail = False
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "Northwind Noise Gate"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False


        DisplayName = Info.effectName

        '*****************************************
        ' Default Values for Params
        '*****************************************
        Program_SetDeNormalizedParameter(0, 18)
        Program_SetDeNormalizedParameter(1, 1000)
        Program_SetDeNormalizedParameter(2, -16)
        Program_SetDeNormalizedParameter(3, 10)

    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        ' The planar buffer holds one block per channel and is given room for at least two
        ' channels, because processing always writes both halves.
        Dim BufferSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then BufferSize = BufferSize_Samples * 2

        ReDim Buffer(BufferSize)

        ' In pull mode the upstream input, and the side-chain input if one is attached, are
        ' initialized with the same block size and rate; any failure stops initialization with an
        ' error string.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) Then
            If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting InputObj"
                Return False
            End If

            If Not SideChainInput Is Nothing Then
                If SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = "Error starting SideChainInput"
                    Return False
                End If
            End If
        End If
        ' Recomputes the step sizes, because attack and release samples depend on the sample rate
        ' just taken from the engine.
        UpdateParamsToEffectFormat()
        Return True

    End Function
    Public Overrides Function Start() As Boolean
        ' Starts fully gated, so audio opens up over the attack time instead of passing at full
        ' level.
        CurReduction = MaxReductionFactor
        avgLinear = 0
        Started = True
        Return True

    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        Dim Amplitude As Single
        Dim Factor As Double
        Dim avg As Double = 0

        ' In pull mode the input block must be valid first; a failed upstream request is passed on
        ' as a failure.
        If workMode = workMode_Enum.RequestData AndAlso InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        If wByPass = True Then
            ' Bypass passes the input through unchanged for every channel.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If

        With InputObj
            For sampleIX As Integer = 0 To RequestedSamples - 1
                ' Left samples occupy 0..N-1 and right samples N..2N-1; both are mixed to one mono
                ' amplitude that drives the gain for both channels.
                Amplitude = Abs((.Buffer(sampleIX) / 2 + .Buffer(sampleIX + RequestedSamples) / 2))
                avg += Abs(Amplitude)

                Factor = 1.0#

                ' Below the threshold the divisor ramps up toward full reduction (release time);
                ' at or above it, it ramps down toward 1 (attack time). Example at 44100 Hz with
                ' defaults: release 1000 ms gives 44100 samples, so a 10 dB reduction closes over
                ' one second.
                If Amplitude < Threshold Then
                    CurReduction += ReleaseStep
                    If CurReduction > MaxReductionFactor Then CurReduction = MaxReductionFactor
                    Factor = CurReduction
                Else
                    CurReduction -= AttackStep
                    If CurReduction < 1 Then CurReduction = 1
                    Factor = CurReduction
                End If

                ' Dividing by Factor attenuates; a Factor of 1 leaves the sample unchanged.
                Buffer(sampleIX) = .Buffer(sampleIX) / Factor
                Buffer(sampleIX + RequestedSamples) = .Buffer(sampleIX + RequestedSamples) / Factor
            Next

        End With

        ' Max guards the mean against a zero-length request.
        avg = avg / Max(RequestedSamples, 1)
        avgLinear = avg

        ' Debug option: restores the unprocessed right channel so gated and dry signals can be
        ' compared side by side.
        If dbg_DryRightSide Then Array.Copy(InputObj.Buffer, RequestedSamples, Buffer, RequestedSamples, RequestedSamples)

        Return RequestDataResult.Valid
    End Function

    Public Overrides Sub ShowEditor(ByVal Owner As IWin32Window, ByVal OwnerForm As Form)
        Dim NewWindow As Boolean = False

        ' The editor form is created once and reused; later calls only show it again and bring it
        ' to the front.
        If wEditorForm Is Nothing Then
            frmNoiseGateOBJ = New frmNoiseGate
            wEditorForm = frmNoiseGateOBJ
            wEditorForm.VST = Me
            frmNoiseGateOBJ.VSTNoiseGate = Me
            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor = True Then
                ' Adds the toolstrip height so the client area stays the declared editor size
                ' below it.
                wEditorForm.ClientSize = New System.Drawing.Size(Info.editorWidth, Info.editorHeight + wEditorForm.ToolStrip1.Height)
            Else
                wEditorForm.CreateGUI(Me)
            End If

            If Not OwnerForm Is Nothing Then
                ' Centres the new window over the owner form.
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If

            wEditorForm.Text = DisplayName
            If Bypass Then wEditorForm.btnBypass.Checked = True

            NewWindow = True

        End If

        If wEditorForm.Visible = False Then
            If Owner Is Nothing Then
                wEditorForm.Show()
            Else
                wEditorForm.Show(Owner)
            End If

        End If
        wEditorForm.BringToFront()
        ' Pushes the current parameter values into a newly built form's controls.
        If NewWindow Then UpdateControls()

    End Sub

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function


    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor form; a full release closes it and drops the
        ' reference.
        If Not TemporaryRelease Then
            If Not frmNoiseGateOBJ Is Nothing Then
                frmNoiseGateOBJ.Close()
                frmNoiseGateOBJ = Nothing
            End If
        End If
        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        avgLinear = 0
        Started = False
        Return True
    End Function

    ''' <summary>
    ''' Converts the normalized parameters into the values the audio loop uses, under SyncLockOBJ so
    ''' they are recomputed as one group.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()
        SyncLock SyncLockOBJ

            AttackMS = DeNormalizeValue(ParamValues(0), MinValues(0), MaxValues(0))
            ReleaseMS = DeNormalizeValue(ParamValues(1), MinValues(1), MaxValues(1))
            Threshold_dB = DeNormalizeValue(ParamValues(2), MinValues(2), MaxValues(2))
            Reduction = DeNormalizeValue(ParamValues(3), MinValues(3), MaxValues(3))

            ' Rejects thresholds above -1 dB; values within the shared ranges, which run from -3
            ' to -36 dB, pass this check.
            If Threshold_dB > -1 Then Throw New Exception("Invalid Threshold")

            MaxReductionFactor = Get_Factor_from_dB(Reduction)
            ' Integer conversion rounds, e.g. 18 ms at 44100 Hz is 793.8, which becomes 794
            ' samples.
            AttackSamples = AttackMS * wSampleRate / 1000
            ReleaseSamples = ReleaseMS * wSampleRate / 1000

            Threshold = 10 ^ (Threshold_dB / 20)
            AttackStep = (MaxReductionFactor - 1) / AttackSamples
            ReleaseStep = (MaxReductionFactor - 1) / ReleaseSamples
            ' Every parameter change resets the gate to its fully closed state.
            CurReduction = MaxReductionFactor

        End SyncLock
    End Sub

#Region "VST Prop/Method"
    Event evUpdateControls()

#Region "VST Programs"
    '***********************************
    ' Programs
    '***********************************
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            ' Reports zero programs, although ProgramNames holds one name for the current-program
            ' lookups.
            Return Info.numPrograms
        End Get
    End Property
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index
        UpdateControls()
    End Sub
    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property
    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Return ProgramNames(Index)
        End Get
    End Property
    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return ProgramNames(CurProgramIndex)
        End Get
    End Property

#End Region
#Region "VST Parameters"
    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Info.numParams
        End Get
    End Property
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Index is not range-checked; the value is expected normalized, and the derived values and
        ' editor are refreshed at once.
        ParamValues(Index) = Param
        ParamChanged(Index, Param)
        UpdateControls()
    End Sub
    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property
    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property
    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Integer) As String
        Get
            ' No display text is provided; the editor formats values itself.
            Return ""
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()

    End Sub

    Private Sub UpdateControls()
        ' Raises evUpdateControls only for effects that declare an editor; the form handles it to
        ' refresh its controls.
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub

    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Accepts a value in parameter units and stores its normalized form using that index's
        ' range.
        Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property


#End Region
#End Region


    ''' <summary>
    ''' Shared ranges per parameter index (attack, release, threshold, reduction), used by both the
    ''' effect and its editor; for the threshold, Min is -3 and Max is -36.
    ''' </summary>
    Shared Sub New()
        ReDim MinValues(3)
        MinValues(0) = 0.01
        MinValues(1) = 5
        MinValues(2) = -3
        MinValues(3) = 2

        ReDim MaxValues(3)
        MaxValues(0) = 100
        MaxValues(1) = 2000
        MaxValues(2) = -36
        MaxValues(3) = 24

    End Sub

    Public Shared MinValues() As Single
    Public Shared MaxValues() As Single
End Class
End Namespace
