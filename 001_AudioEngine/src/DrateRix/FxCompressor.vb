' Implements a built-in stereo compressor effect. It pulls audio from an upstream input, derives a
' mono level from the left and right halves of its planar buffer, and divides both channels by one
' shared gain-reduction value. Parameters are stored normalized in ParamValues.
' Program_SetParameter stores a value and calls UpdateParamsToEffectFormat, which converts all
' five to display units and recomputes threshold, gain and per-sample attack and release steps
' under SyncLockOBJ. Init sets the sample rate and output buffer before processing, Start resets
' the envelope, and editor forms follow changes through evUpdateControls.
Imports AudioEngine.dB_Functions
Namespace DrateRix
Public Class FxCompressor
    Inherits VSTFx

    ''' <summary>
    ''' Display-unit parameter values, overwritten from ParamValues by UpdateParamsToEffectFormat;
    ''' writing them directly does not change the derived processing values.
    ''' </summary>
    Public AttackMS As Single = 6.25
    Public ReleaseMS As Single = 50
    Public Ratio_dB As Single = 2
    Public Threshold_dB As Single = -16
    Public Gain As Single = 0

    ''' <summary>
    ''' Attack and release lengths in samples, computed as milliseconds times wSampleRate / 1000;
    ''' e.g. 6.25 ms at 44100 Hz is 275.625, stored as 276.
    ''' </summary>
    Dim AttackSamples As Integer
    Dim ReleaseSamples As Integer

    ''' <summary>
    ''' Derived values used per sample: the linear output gain, the linear threshold, and how far
    ''' CurStep moves per sample while the level is above or below the threshold.
    ''' </summary>
    Dim GainFactor As Double
    Dim Threshold As Double
    Dim RatioStep As Double
    Dim AttackStep As Double
    Dim ReleaseStep As Double

    ''' <summary>
    ''' Envelope state: CurStep moves between 1 and 10, and CurRatio = log10(CurStep) *
    ''' ratioIntensity + 1 is the divisor currently applied to the signal, so 1 means no
    ''' compression.
    ''' </summary>
    Dim CurStep As Double
    Dim CurRatio As Double
    Public ReadOnly Property CurCompression() As Double
        Get
            Return Me.CurRatio
        End Get
    End Property

    ''' <summary>
    ''' ratioIntensity is the linear factor of Ratio_dB minus one, so CurRatio peaks at that factor
    ''' when CurStep reaches 10; avgLinear is the mean detector level of the last processed block.
    ''' </summary>
    Dim ratioIntensity As Double
    Dim avgLinear As Double
    ''' <summary>
    ''' Meter reading of the last processed block; avgLinear is set at the end of each non-bypassed
    ''' RequestData_Internal call and cleared by Start and Stop.
    ''' </summary>
    Public ReadOnly Property Avg_dB() As Double
        Get
            Return Get_dB_from_Value(avgLinear / 0.707)
        End Get
    End Property

    Dim frmCompressorOBJ As frmCompressor

    ''' <summary>
    ''' When True, the right half of the output is overwritten with the dry input after processing,
    ''' so only the left channel carries the compressed signal.
    ''' </summary>
    Public dbg_DryRightSide As Boolean
    Dim dbg_ConsoleOutputCounter As Integer

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As AudioEngine.MidiClock)

        MyBase.New(SampleRate, MidiClock)

        Me.EffectType = VSTFx.VST_FX_Type.Compressor
        ' A zero rate would give zero-length attack and release in the parameter calls below;
        ' 44100 is used until Init supplies the engine rate.
        If wSampleRate = 0 Then
            wSampleRate = 44100
        End If
        Me.InternalEffect = True
        Me.MidiClock = MidiClock
        Me.ObjectID = AE.IDCounter

        Me.Info = New VSTFx.VST_INFO_Class
        Me.Info.CanDO_midiProgramNames = False
        Me.Info.CanDO_receiveVstEvents = False
        Me.Info.CanDO_receiveVstMidiEvent = False
        Me.Info.CanReplacingProcess = True
        Me.Info.dllPath = "gf:compressor"
        Me.Info.effectName = "Compressor"
        Me.Info.effectVersion = 1
        Me.Info.effectWrittenForVstVersion = 2400
        Me.Info.HasEditor = True
        Me.Info.editorWidth = 350
        Me.Info.editorHeight = 136
        Me.Info.HasTail = False
        Me.Info.isInstrument = False
        Me.Info.numInputs = 2
        Me.Info.numOutputs = 2
        ' ParamNames is filled by its field initializer before the constructor body runs, so this
        ' is five.
        Me.Info.numParams = Me.ParamNames.Count
        Me.Info.numPrograms = 0
        Me.Info.productName = "Contoso Compressor"
        Me.Info.vendorName = "Contoso Software"
        Me.Info.usesProgramChunks = False

        Me.DisplayName = Me.Info.effectName

        ' Sets the default Attack, Release, Ratio, Threshold and Gain in display units; each call
        ' normalizes the value with MinValues/MaxValues, stores it, recomputes the derived values
        ' and raises evUpdateControls.
        Me.Program_SetDeNormalizedParameter(0, 6.25)
        Me.Program_SetDeNormalizedParameter(1, 50)
        Me.Program_SetDeNormalizedParameter(2, 2)
        Me.Program_SetDeNormalizedParameter(3, -16)
        Me.Program_SetDeNormalizedParameter(4, 0)

    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        Array.Clear(PreviousSamples, 0, PreviousSamples.GetUpperBound(0))

        ' The output buffer is planar stereo, with left samples at 0..N-1 and right samples at
        ' N..2N-1, as RequestData_Internal indexes them.
        Dim BufferLen As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then
            'We force Stereo in effects for the moment.

            BufferLen = BufferSize_Samples * 2
        End If
        ReDim Buffer(BufferLen)

        ' Upstream objects are only initialized in pull mode, and only when the caller asks for
        ' the chain or this object's InitializeInputs is set; a failure of the input or side-chain
        ' stops Init with ErrorString set.
        If Me.workMode = VSTFx.workMode_Enum.RequestData AndAlso (InitNextChildObj Or Me.InitializeInputs) Then
            If Not Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                Me.ErrorString = "Error starting InputObj"
                Return False
            End If

            If Me.SideChainInput IsNot Nothing Then
                If Me.SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    Me.ErrorString = "Error starting SideChainInput"
                    Return False
                End If
            End If

        End If

        ' Recomputes the attack and release steps for the new wSampleRate and resets the envelope.
        Me.UpdateParamsToEffectFormat()

        Return True

    End Function


    Public Overrides Function Start() As Boolean

        ' Begins with no gain reduction (divisor 1, step at its lower bound) and an empty meter.
        CurRatio = 1
        CurStep = 1
        avgLinear = 0

        Started = True
        Return (True)

    End Function

    Dim PreviousSamples(10) As Single

    ''' <summary>
    ''' Produces one block: in pull mode it first fetches RequestedSamples from InputObj, then runs
    ''' the per-sample envelope and writes the compressed left and right halves into Buffer. Returns
    ''' False when the input does not deliver valid data; bypass copies the input unchanged.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        If Me.workMode = VSTFx.workMode_Enum.RequestData Then
            Dim i1 As DataFlow_ParentClass.RequestDataResult = Me.InputObj.RequestData(SampleNumber, RequestedSamples)

            If i1 <> DataFlow_ParentClass.RequestDataResult.Valid Then
                Return DataFlow_ParentClass.RequestDataResult.[False]
            End If
        End If

        If wByPass Then
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return (DataFlow_ParentClass.RequestDataResult.Valid)
        End If

        Dim curValue As Single
        Dim SumPeaks As Double = 0


        With InputObj
            For i As Integer = 0 To RequestedSamples - 1

                ' Detector is the absolute value of (L+R)/2, so signal that is opposite in phase
                ' between the channels cancels and does not trigger compression.
                curValue = Math.Abs(.Buffer(i) / 2 + .Buffer(i + RequestedSamples) / 2)
                SumPeaks += Math.Abs(curValue)


                ' Above the threshold the step climbs by AttackStep per sample and is clamped at
                ' 10, where CurRatio equals ratioIntensity + 1. For example, with ratioIntensity 3
                ' and CurStep 5.5, CurRatio is about 3 * 0.74 + 1 = 3.22. If AttackSamples is 0,
                ' AttackStep is infinite and the clamp is reached on the first sample.
                If curValue > Threshold Then

                    CurStep += AttackStep
                    If CurStep > 10 Then
                        CurStep = 10
                        CurRatio = ratioIntensity + 1
                    Else
                        CurRatio = (Math.Log10(CurStep) * ratioIntensity) + 1
                    End If


                Else

                    ' Below the threshold the step falls by ReleaseStep per sample, and at 1 the
                    ' divisor returns to exactly 1.
                    CurStep -= ReleaseStep
                    If CurStep < 1 Then
                        CurStep = 1
                        CurRatio = 1
                    Else
                        CurRatio = (Math.Log10(CurStep) * ratioIntensity) + 1
                    End If
                End If

                ' Both channels are divided by the same CurRatio, so the stereo balance is kept;
                ' GainFactor is applied as make-up gain in the same step.
                Me.Buffer(i) = .Buffer(i) * GainFactor / CurRatio
                Me.Buffer(i + RequestedSamples) = .Buffer(i + RequestedSamples) * GainFactor / CurRatio


            Next
        End With
        ' Max guards against dividing by zero when no samples were requested.
        SumPeaks /= Math.Max(RequestedSamples, 1I)
        avgLinear = SumPeaks

        If Me.dbg_DryRightSide Then
            Array.Copy(InputObj.Buffer, RequestedSamples, Buffer, RequestedSamples, RequestedSamples)
        End If

        Return (DataFlow_ParentClass.RequestDataResult.Valid)

    End Function

    Private Sub OldCompressorCode()
    End Sub

    ''' <summary>
    ''' Creates the editor form on the first call only, links it back to this effect, sizes it and
    ''' centres it over OwnerForm. Later calls just show and raise the existing form. Controls are
    ''' filled only for a new form, after it is shown.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)

        Dim NewForm As Boolean = False
        If wEditorForm Is Nothing Then
            Me.frmCompressorOBJ = New frmCompressor
            wEditorForm = Me.frmCompressorOBJ
            wEditorForm.VST = Me
            Me.frmCompressorOBJ.VSTCompressor = Me

            wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor Then
                'we have a default editor
                wEditorForm.ClientSize = New System.Drawing.Size(Info.editorWidth, Info.editorHeight + wEditorForm.ToolStrip1.Height)
            Else
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If
            wEditorForm.Text = Me.DisplayName

            If Bypass Then
                wEditorForm.btnBypass.Checked = True
            End If
            NewForm = True
        End If


        If wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If

        End If

        wEditorForm.BringToFront()

        If NewForm Then
            Me.UpdateControls()
        End If

    End Sub

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        Me.UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Display-unit ranges indexed like ParamIndex (Attack, Release, Ratio, Threshold, Gain).
    ''' NormalizeValue and DeNormalizeValue map between these ranges and the stored normalized
    ''' ParamValues. The Threshold range runs from -3 to -36 dB.
    ''' </summary>
    Public Shared MinValues() As Single = {0.01, 5, 1, -3, -6}
    Public Shared MaxValues() As Single = {60, 1000, 10, -36, 10}


    'VST Specific External Effect part
    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean

        Return (True)

    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' The form is only closed for a full release; a temporary release keeps the editor open.
        If TemporaryRelease = False Then
            If frmCompressorOBJ IsNot Nothing Then
                frmCompressorOBJ.Close()
                frmCompressorOBJ = Nothing
            End If
        End If
        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean

        ' Clears the meter level so Avg_dB does not keep the last block's value while stopped.
        avgLinear = 0
        Me.Started = False
        Return True
    End Function

    Private Sub UpdateParamsToEffectFormat()

        ' Holds SyncLockOBJ so the five values and everything derived from them change together
        ' for any code taking the same lock.
        SyncLock Me.SyncLockOBJ

            AttackMS = FxUtil.Functions.DeNormalizeValue(ParamValues(0), MinValues(0), MaxValues(0))
            ReleaseMS = FxUtil.Functions.DeNormalizeValue(ParamValues(1), MinValues(1), MaxValues(1))
            Ratio_dB = FxUtil.Functions.DeNormalizeValue(ParamValues(2), MinValues(2), MaxValues(2))
            Threshold_dB = FxUtil.Functions.DeNormalizeValue(ParamValues(3), MinValues(3), MaxValues(3))
            Gain = FxUtil.Functions.DeNormalizeValue(ParamValues(4), MinValues(4), MaxValues(4))
            ' A threshold above -1 dB raises an exception here, which also propagates out of
            ' Program_SetParameter and Program_SetDeNormalizedParameter.
            If Me.Threshold_dB > -1 Then
                'safeguard 
                Throw New Exception("Invalid Threshold")
            End If

            Me.ratioIntensity = Get_Factor_from_dB(Me.Ratio_dB) - 1

            AttackSamples = AttackMS * wSampleRate / 1000
            ReleaseSamples = ReleaseMS * wSampleRate / 1000
            Threshold = 10 ^ (Threshold_dB / 20)
            GainFactor = Get_Factor_from_dB(Gain)

            ' 9 is the span of CurStep from 1 to 10, so a full attack or release takes
            ' AttackSamples or ReleaseSamples samples; e.g. a 50 ms release at 44100 Hz gives 2205
            ' samples and a step of about 0.00408.
            AttackStep = 9 / AttackSamples
            ReleaseStep = 9 / ReleaseSamples


            ' Any parameter change restarts the envelope at no compression.
            CurRatio = 1
            CurStep = 1


        End SyncLock

    End Sub
#Region "Implement VSTFx Abstract MustOverride methods"
    ''' <summary>
    ''' Raised through UpdateControls when Info.HasEditor is set; editor forms use it to re-read
    ''' parameter values.
    ''' </summary>
    Public Event evUpdateControls()

    Private CurProgramIndex As Integer = 0
    Enum ParamIndex
        Attack
        Release
        Ratio
        Threshold
        Gain
    End Enum

    Private ParamNames() As String = {"Attack", "Release", "Ratio", "Threshold", "Output Gain"}
    Private ParamLabels() As String = {"ms", "ms", ":1", "dB", "dB"}
    Private ParamValues(Me.ParamNames.Count) As Single
    Private ProgramNames() As String = {"Default"}

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Only records the index; switching program does not change any parameter value.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        Me.CurProgramIndex = Index
        Me.UpdateControls()
    End Sub
    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return Me.CurProgramIndex
        End Get
    End Property
    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Me.Info.numParams
        End Get
    End Property
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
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
    ''' <summary>
    ''' Stores the normalized value, recomputes the derived values and notifies the editor.
    ''' ParamChanged ignores the index, so every change recomputes all five parameters.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ParamValues(Index) = Param
        ParamChanged(Index, Param)
        Me.UpdateControls()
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
            Return ""
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        Me.UpdateControls()
    End Sub

#End Region

    Private Sub UpdateControls()
        If Me.Info.HasEditor Then

            RaiseEvent evUpdateControls()
        End If
    End Sub

    ''' <summary>
    ''' Converts a display-unit value to normalized form before storing it;
    ''' Program_GetDeNormalizedParamValue below does the reverse for reading.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

End Class
End Namespace
