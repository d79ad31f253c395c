' Builds an amp simulator effect out of five mono sub-effects wired in series: graphic EQ,
' saturation, graphic EQ, saturation, graphic EQ. Seven user parameters (gain, tone, master, boost
' and clean channel) are stored normalised, and UpdateParamsToEffectFormat translates them into
' settings on those stages. Init must run before Start and before audio requests, because it sizes
' the output buffer, wires the first stage to the real upstream input and initialises every stage.
' Each audio request pulls the five stages in order, takes the last stage's mono buffer and copies
' it into the second channel to give stereo output.
Imports System.Drawing
Imports System.Windows.Forms
Imports GFPlugInManager
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxAmpSim
    Inherits VSTFx

    ''' <summary>
    ''' The stages must be created before the Program_SetParameter calls on Me at the end, because
    ''' each of those calls runs UpdateParamsToEffectFormat, which writes into the stages.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Distortion

        wSampleRate = SampleRate
        Me.InternalEffect = True
        Me.MidiClock = MidiClock
        Me.ObjectID = AE.IDCounter

        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:AmpSim FX"
        Info.effectName = "AmpSim FX"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 1
        Info.numOutputs = 2
        ' ParamNames is a field initialiser, which VB runs after MyBase.New and before the rest of
        ' this body, so its count of seven is already available here.
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "Example AmpSim FX"
        Info.vendorName = "Example Audio Labs"
        Info.usesProgramChunks = False


        DisplayName = Info.effectName

        GraphEQ1 = New FxGraphicEq(SampleRate, MidiClock)
        Saturation1 = New FxSaturation(SampleRate, MidiClock)
        GraphEQ2 = New FxGraphicEq(SampleRate, MidiClock)
        Saturation2 = New FxSaturation(SampleRate, MidiClock)
        GraphEQ3 = New FxGraphicEq(SampleRate, MidiClock)

        ' Each stage reads from the one before it. GraphEQ1 points at this object only until Init
        ' rewires it to the real upstream input.
        GraphEQ1.InputObj = Me
        Saturation1.InputObj = GraphEQ1
        GraphEQ2.InputObj = Saturation1
        Saturation2.InputObj = GraphEQ2
        GraphEQ3.InputObj = Saturation2

        ' Every stage processes one channel; the second channel is produced by a copy in
        ' RequestData_Internal.
        GraphEQ1.MonoMode = True
        Saturation1.MonoMode = True
        GraphEQ2.MonoMode = True
        Saturation2.MonoMode = True
        GraphEQ3.MonoMode = True

        ' The stage presets are written in full first; the parameter calls at the end then
        ' overwrite several of them (saturation drive, GraphEQ1 index 4 and the GraphEQ3 tone
        ' indices).
        Set_GraphEQ1_DefaultParams()

        Saturation1.Program_SetParameter(0, 0.8114285)
        Saturation1.Program_SetParameter(1, 0.6028572)
        Saturation1.Program_SetParameter(2, 0.5)


        Set_GraphEQ2_DefaultParams()

        Saturation2.Program_SetParameter(0, 0.5085714)
        Saturation2.Program_SetParameter(1, 0.3628571)
        Saturation2.Program_SetParameter(2, 0.5)


        Set_GraphEQ3_DefaultParams()

        ' Only Gain through Master get defaults here; Boost and Clean Channel stay at 0, so the
        ' amp starts on the driven channel without boost. Gain 0.3 gives a saturation drive of
        ' 0.3*0.8+0.2 = 0.44.
        Program_SetParameter(0, 0.3)
        Program_SetParameter(1, 0.5)
        Program_SetParameter(2, 0.5)
        Program_SetParameter(3, 0.5)
        Program_SetParameter(4, 0.5)

    End Sub

    ''' <summary>
    ''' Full preset of 15 values for the input EQ; index 4 is later driven by gain in
    ''' UpdateParamsToEffectFormat.
    ''' </summary>
    Private Sub Set_GraphEQ1_DefaultParams()
        GraphEQ1.Program_SetParameter(0, 1)
        GraphEQ1.Program_SetParameter(1, 0.0625)
        GraphEQ1.Program_SetParameter(2, 0)
        GraphEQ1.Program_SetParameter(3, 0)
        GraphEQ1.Program_SetParameter(4, 0.2647059)

        GraphEQ1.Program_SetParameter(5, 0.5)
        GraphEQ1.Program_SetParameter(6, 0.5)
        GraphEQ1.Program_SetParameter(7, 0.5)
        GraphEQ1.Program_SetParameter(8, 0.5)
        GraphEQ1.Program_SetParameter(9, 0.5)
        GraphEQ1.Program_SetParameter(10, 0.5)
        GraphEQ1.Program_SetParameter(11, 0.5)
        GraphEQ1.Program_SetParameter(12, 0)
        GraphEQ1.Program_SetParameter(13, 0.4117647)
        GraphEQ1.Program_SetParameter(14, 0.5)
    End Sub

    ''' <summary>
    ''' Preset for the middle EQ; index 14 is later switched by Boost.
    ''' </summary>
    Private Sub Set_GraphEQ2_DefaultParams()
        GraphEQ2.Program_SetParameter(0, 1)
        GraphEQ2.Program_SetParameter(1, 0.0625)
        GraphEQ2.Program_SetParameter(2, 0)
        GraphEQ2.Program_SetParameter(3, 0.5)
        GraphEQ2.Program_SetParameter(4, 0.4509804)
        GraphEQ2.Program_SetParameter(5, 0.372549)
        GraphEQ2.Program_SetParameter(6, 0.3235294)
        GraphEQ2.Program_SetParameter(7, 0.4705882)
        GraphEQ2.Program_SetParameter(8, 0.509804)
        GraphEQ2.Program_SetParameter(9, 0.5)
        GraphEQ2.Program_SetParameter(10, 0.5)
        GraphEQ2.Program_SetParameter(11, 0.5)
        GraphEQ2.Program_SetParameter(12, 0)
        GraphEQ2.Program_SetParameter(13, 0.4117647)
        GraphEQ2.Program_SetParameter(14, 0.5)
    End Sub

    ''' <summary>
    ''' Preset for the output EQ; indices 3, 4, 6, 9 and 14 are later replaced by Bass, Middle,
    ''' Treble and Master.
    ''' </summary>
    Private Sub Set_GraphEQ3_DefaultParams()
        GraphEQ3.Program_SetParameter(0, 1)
        GraphEQ3.Program_SetParameter(1, 0.0625)
        GraphEQ3.Program_SetParameter(2, 0)
        GraphEQ3.Program_SetParameter(3, 0.509804)
        GraphEQ3.Program_SetParameter(4, 0.5)
        GraphEQ3.Program_SetParameter(5, 0.5)
        GraphEQ3.Program_SetParameter(6, 0.4803922)
        GraphEQ3.Program_SetParameter(7, 0.4509804)
        GraphEQ3.Program_SetParameter(8, 0.5)
        GraphEQ3.Program_SetParameter(9, 0.5)
        GraphEQ3.Program_SetParameter(10, 0.1666667)
        GraphEQ3.Program_SetParameter(11, 0.3333333)
        GraphEQ3.Program_SetParameter(12, 1)
        GraphEQ3.Program_SetParameter(13, 0.2352941)
        GraphEQ3.Program_SetParameter(14, 0.5)
    End Sub

    ''' <summary>
    ''' Builds the editor form on the first call only and reuses it afterwards. UpdateControls runs
    ''' only for a new form, so that form starts out showing the current values.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim IsNew As Boolean = False

        If wEditorForm Is Nothing Then
            frmAmpSimOBJ = New frmAmpSim
            wEditorForm = frmAmpSimOBJ
            wEditorForm.VST = Me
            frmAmpSimOBJ.VSTAmpSim = Me
            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            ' HasEditor is set to True in the constructor, so the custom frmAmpSim normally stays;
            ' otherwise a generic frmVSTHolder replaces it.
            If Info.HasEditor = True Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm Is Nothing = False Then
                ' Centres the editor over the owner form. For example, an owner at Left 100 and
                ' Width 800 with an editor Width of 310 gives 100 + 400 - 155 = 345.
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If

            wEditorForm.Text = DisplayName
            If Bypass = True Then wEditorForm.btnBypass.Checked = True

            IsNew = True
        End If

        If wEditorForm.Visible = False Then
            If Owner Is Nothing = False Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If

        wEditorForm.BringToFront()

        If IsNew = True Then UpdateControls()
    End Sub

    Private frmAmpSimOBJ As frmAmpSim
    Private GraphEQ1 As FxGraphicEq
    Private Saturation1 As FxSaturation

    Private GraphEQ2 As FxGraphicEq
    Private Saturation2 As FxSaturation
    Private Compressor1 As FxCompressor

    Private GraphEQ3 As FxGraphicEq

    Private running As Boolean

    Private CleanChannel As Boolean
    Private Boost As Boolean

    ''' <summary>
    ''' The order here fixes the parameter indices used everywhere: 0 Gain, 1 Bass, 2 Middle, 3
    ''' Treble, 4 Master, 5 Boost, 6 Clean Channel.
    ''' </summary>
    Private ParamNames() As String = {"Gain", "Bass", "Middle", "Treble", "Master", "Boost", "Clean Channel"}
    Private ParamLabels() As String = {"%", "", "", "", "", "", ""}
    ''' <summary>
    ''' VB array bounds are upper limits, so this array has eight slots (0 to 7) for seven
    ''' parameters; the stage mapping reads only slots 0 to 6.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single

    Private CurProgramIndex As Integer = 0
    Private ProgramNames() As String = {"Default"}

    ''' <summary>
    ''' With the clean channel on, the stored Boost value is forced to 0, so boost cannot be active
    ''' on the clean channel and the editor shows it as off.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        CleanChannel = ParamValues(6) > 0.5

        If CleanChannel = True Then
            ParamValues(5) = 0
        End If

        UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Maps the normalised user values onto the stage parameters while holding SyncLockOBJ, so the
    ''' whole group of stage updates is made together with respect to other code that takes the same
    ''' lock.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()
        SyncLock SyncLockOBJ
            CleanChannel = ParamValues(6) > 0.5
            Boost = ParamValues(5) > 0.5

            Dim NewValue As Single

            ' The clean channel uses a small drive range: gain 0.3 gives 0.3*0.1+0.025 = 0.055,
            ' against 0.44 on the driven channel. Saturation2 index 2 is also switched between
            ' 0.75 (clean) and 0.25 (driven).
            If CleanChannel = True Then
                NewValue = ParamValues(0) * 0.1 + 0.025
                Saturation1.Program_SetParameter(0, NewValue)
                Saturation2.Program_SetParameter(0, NewValue)
                Saturation2.Program_SetParameter(2, 0.75)

                GraphEQ2.Program_SetParameter(14, 0.5)
            Else
                NewValue = ParamValues(0) * 0.8 + 0.2
                Saturation1.Program_SetParameter(0, NewValue)
                Saturation2.Program_SetParameter(0, NewValue)
                Saturation2.Program_SetParameter(2, 0.25)

                ' Boost only takes effect on the driven channel: GraphEQ2 index 14 goes to 1 with
                ' boost and back to 0.5 without it.
                If Boost = True Then
                    GraphEQ2.Program_SetParameter(14, 1)
                Else
                    GraphEQ2.Program_SetParameter(14, 0.5)
                End If
            End If

            ' Input EQ index 4 falls as drive rises: a drive of 0.44 gives 0.6-0.176 = 0.424, and
            ' a drive of 0.055 gives 0.578.
            GraphEQ1.Program_SetParameter(4, 0.6 - 0.4 * NewValue)

            ' Bass sets two adjacent output EQ indices; Middle, Treble and Master each set one.
            GraphEQ3.Program_SetParameter(3, ParamValues(1))
            GraphEQ3.Program_SetParameter(4, ParamValues(1))
            GraphEQ3.Program_SetParameter(6, ParamValues(2))
            GraphEQ3.Program_SetParameter(9, ParamValues(3))
            GraphEQ3.Program_SetParameter(14, ParamValues(4))
        End SyncLock
    End Sub

    ''' <summary>
    ''' In RequestData mode the upstream data is pulled first, and a failed pull returns False with
    ''' no processing.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then
                Return RequestDataResult.False
            End If
        End If

        If wByPass = True Then
            ' Bypass copies the input buffer unchanged, RequestedSamples frames for every channel.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If

        ' The stages are pulled in chain order, upstream first.
        GraphEQ1.RequestData(SampleNumber, RequestedSamples)
        Saturation1.RequestData(SampleNumber, RequestedSamples)
        GraphEQ2.RequestData(SampleNumber, RequestedSamples)
        Saturation2.RequestData(SampleNumber, RequestedSamples)
        GraphEQ3.RequestData(SampleNumber, RequestedSamples)
        ' After this line Buffer refers to GraphEQ3's own array rather than the one sized in Init.
        ' The copy that follows writes the mono samples at offset wBufferSize, which is the second
        ' channel's block; with 512-sample buffers, indices 0-511 go to 512-1023.
        Buffer = GraphEQ3.Buffer

        'stereo conversion:
        Array.Copy(Buffer, 0, Buffer, wBufferSize, RequestedSamples)

        Return RequestDataResult.Valid
    End Function

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Must run before Start and before the first audio request.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        ' Buffer holds the channels one block after another. With 512 samples and two outputs,
        ' BufferSize is 1024, and because ReDim takes an upper bound the array gets 1025 elements.
        Dim BufferSize As Integer = BufferSize_Samples * Info.numOutputs

        ' At least two channel blocks are kept, because RequestData_Internal writes a second
        ' channel.
        If Info.numOutputs < 2 Then BufferSize = BufferSize_Samples * 2


        ReDim Buffer(BufferSize)

        If workMode = workMode_Enum.RequestData Then
            ' The upstream input is initialised only when the caller or InitializeInputs asks for
            ' it; a failure stops here with ErrorString set.
            If (InitNextChildObj = True Or InitializeInputs = True) Then
                If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        ' The stage parameters are brought in line with the stored values before the stages are
        ' initialised.
        UpdateParamsToEffectFormat()

        ' Rewires the head of the chain from this object to the real input, so GraphEQ1 reads
        ' upstream audio. Each stage gets False for InitNextChildObj, which leaves the upstream
        ' input to the step above.
        GraphEQ1.InputObj = InputObj
        GraphEQ1.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        Saturation1.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        GraphEQ2.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        Saturation2.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        GraphEQ3.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)

        Return True
    End Function

    ''' <summary>
    ''' Starts all five stages along with this object; Stop mirrors this.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        GraphEQ1.Start()
        Saturation1.Start()
        GraphEQ2.Start()
        Saturation2.Start()
        GraphEQ3.Start()

        Started = True
        running = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        GraphEQ1.Stop()
        Saturation1.Stop()
        GraphEQ2.Stop()
        Saturation2.Stop()
        GraphEQ3.Stop()

        Started = False
        running = False
        Return True
    End Function

    ''' <summary>
    ''' Only a permanent release closes the editor form; a temporary release keeps it open.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            If frmAmpSimOBJ Is Nothing = False Then
                frmAmpSimOBJ.Close()
                frmAmpSimOBJ = Nothing
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Per-index ranges for de-normalised values. Only Master differs from 0 to 1, with a range of
    ''' -12 to 12.
    ''' </summary>
    Public Shared MinValues() As Single = {0, 0, 0, 0, -12, 0, 0}
    Public Shared MaxValues() As Single = {1, 1, 1, 1, 12, 1, 1}

    ''' <summary>
    ''' Raised by UpdateControls so that an editor form can refresh its controls.
    ''' </summary>
    Public Event evUpdateControls()

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Index must be 0, the only entry in ProgramNames, or the program-name properties go out of
    ''' range.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index
        UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property

    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Info.numParams
        End Get
    End Property

#Region "Program 'n' Parameters"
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
    ''' Stores the normalised value, recomputes all stage settings from the stored values and
    ''' notifies the editor. The index must be 0 to 6 for the mapping to use it.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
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
            Return ""
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Events are raised only when the effect has an editor.
    ''' </summary>
    Private Sub UpdateControls()
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub


    ''' <summary>
    ''' Converts a value given in MinValues/MaxValues units, such as Master in the -12 to 12 range,
    ''' to the normalised form. The index must be 0 to 6.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Refreshes the editor once after a program load.
    ''' </summary>
    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub
End Class
End Namespace
