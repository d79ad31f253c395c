' Implements a built-in two-channel stereo width and gain effect on top of the engine's VSTFx
' framework. For each block, RequestData_Internal pulls samples from InputObj and splits every
' left/right pair into a half-sum and a half-difference. It scales the difference by the width
' setting and recombines both parts with a gain factor. Parameters are stored normalized in
' ParamValues, and UpdateParamsToEffectFormat turns them into Width, Gain and GainFactor whenever
' the constructor, Init or Program_SetParameter runs. Init must run before processing because it
' allocates Buffer and can initialize the input chain.
Imports AudioEngine.FxUtil
Imports AudioEngine.FxUtil.Functions
Imports Microsoft.Win32

Namespace DrateRix
Public Class FxStereoImg
    Inherits VSTFx

    ''' <summary>
    ''' Fills in the VST_INFO_Class description, then stores the initial width and gain as
    ''' normalized values and derives the working fields from them, so the effect can process before
    ''' any parameter is set.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        EffectType = VST_FX_Type.Misc_FX

        'OBJ ID
        MyBase.wSampleRate = SampleRate
        MyBase.InternalEffect = True
        MyBase.MidiClock = MidiClock
        MyBase.ObjectID = AE.IDCounter
        '----------------------

        'FX Definition
        MyBase.Info = New VSTFx.VST_INFO_Class

        MyBase.Info.CanDO_midiProgramNames = False
        MyBase.Info.CanDO_receiveVstEvents = False
        MyBase.Info.CanDO_receiveVstMidiEvent = False
        MyBase.Info.CanReplacingProcess = True

        MyBase.Info.dllPath = "gf:Stereo Imager"
        MyBase.Info.effectName = "Stereo Imager"
        MyBase.Info.effectVersion = 1
        MyBase.Info.effectWrittenForVstVersion = 2400

        MyBase.Info.HasEditor = True
        MyBase.Info.editorWidth = 310
        MyBase.Info.editorHeight = 80

        MyBase.Info.HasTail = True
        MyBase.Info.isInstrument = False
        MyBase.Info.numInputs = 2
        MyBase.Info.numOutputs = 2
        ' numParams is what Program_TotalParams reports, and it matches the two entries of
        ' MinValues, MaxValues, ParamNames and ParamLabels.
        MyBase.Info.numParams = 2
        MyBase.Info.numPrograms = 0

        MyBase.Info.productName = "Sample Audio Stereo Imager"
        MyBase.Info.vendorName = "Sample Audio Software"
        MyBase.Info.usesProgramChunks = False


        MyBase.DisplayName = Info.effectName

        'FX Init ------
        ParamValues(0) = NormalizeValue(Initial_Width, MinValues(0), MaxValues(0))
        ' Width 100 in the 0..200 range gives (100 - 0) / 200 = 0.5, and gain 0 dB in the -12..12
        ' range gives (0 + 12) / 24 = 0.5, so both parameters start centered.
        ParamValues(1) = NormalizeValue(Initial_Gain, MinValues(1), MaxValues(1))

        UpdateParamsToEffectFormat()

    End Sub

    '-------------------
    '-------------------

    Public Shared MinValues() As Single = New Single() {0, -12}
    ''' <summary>
    ''' Index 0 is width in percent (0 to 200) and index 1 is gain in dB (-12 to 12); these bounds
    ''' drive every normalize and denormalize in the class.
    ''' </summary>
    Public Shared MaxValues() As Single = New Single() {200, 12}

    ''' <summary>
    ''' 100 % is the neutral width: RequestData_Internal divides Width by this constant, so 100
    ''' leaves the difference signal unchanged.
    ''' </summary>
    Private Const Initial_Width As Double = 100
    Private Const Initial_Gain As Double = 0

    ''' <summary>
    ''' Denormalized values written by UpdateParamsToEffectFormat; Width is in percent and Gain in
    ''' dB.
    ''' </summary>
    Public Gain As Double
    Public Width As Double
    ''' <summary>
    ''' Linear multiplier applied to every output sample, derived from Gain.
    ''' </summary>
    Private GainFactor As Double

    ''' <summary>
    ''' Keeps the editor created by ShowEditor so that Free can close it.
    ''' </summary>
    Private frmStereoImgOBJ As frmStereoImg 'Form object

    Private running As Boolean 'Running flag

    '----------------------

    Public Overrides Sub ShowEditor(Owner As System.Windows.Forms.IWin32Window, OwnerForm As System.Windows.Forms.Form)

        If DisplayName = "" Then
        End If

        Dim NewForm As Boolean = False
        ' The editor form is created once and kept in wEditorForm; later calls only show it again
        ' and bring it to the front.
        If wEditorForm Is Nothing Then   '1) Create the editor form if it is missing
            frmStereoImgOBJ = New frmStereoImg()
            wEditorForm = frmStereoImgOBJ
            wEditorForm.VST = Me

            frmStereoImgOBJ.VSTParamEq = Me
            wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor Then

            Else  'Create generic form

                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)

            End If

            '2) Place it
            If OwnerForm IsNot Nothing Then
                ' Centers the editor over the owner form: with the owner at Left 100 and Width 800
                ' and an editor 310 wide, Left becomes 100 + 400 - 155 = 345.
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If
            wEditorForm.Text = DisplayName

            ' A newly built form starts with its bypass button matching the current Bypass state.
            If Bypass Then
                wEditorForm.btnBypass.Checked = True
            End If

            NewForm = True
        End If

        '3)  Display it
        If wEditorForm.Visible = False Then

            ' Showing with an owner ties the editor to that window; without one it opens as a
            ' free-standing form.
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If

        End If
        wEditorForm.BringToFront()

        ' Controls are pushed only when the form is first created, after it is shown, so a
        ' reopened editor keeps what its controls already display.
        If NewForm = True Then
            UpdateControls()
        End If
    End Sub

    'ParamChanged
    Private Sub ParamChanged(Index As Integer, newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    'UpdateParamsToEffectFormat
    Private Sub UpdateParamsToEffectFormat()

        ' The three fields are written together under SyncLockOBJ, so code holding the same lock
        ' sees Width, Gain and GainFactor change as one step.
        SyncLock SyncLockOBJ
            ' Values come back in user units: a stored gain of 0.75 gives 0.75 * 24 - 12 = 6 dB.
            Width = Program_GetDeNormalizedParamValue(0)
            Gain = Program_GetDeNormalizedParamValue(1)
            GainFactor = dB_Functions.Get_Factor_from_dB(Gain)
        End SyncLock

    End Sub

    'RequestData
    Protected Overrides Function RequestData_Internal(SampleNumber As Long, RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        'Process inputs
        If workMode = workMode_Enum.RequestData Then
            ' In RequestData mode the effect pulls its input first; any result other than Valid
            ' from InputObj ends this block, and False is returned.
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then
                Return DataFlow_ParentClass.RequestDataResult.False
            End If
        End If

        ' Bypass copies the input block unchanged for all channels at once, skipping both the
        ' width and the gain.
        If wByPass Then
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        'Process data
        '----------------

        Dim LastSample As Integer = RequestedSamples - 1

        Dim CurSample_L As Double
        Dim CurSample_R As Double
        Dim FinalWidth As Double
        Dim ReadI As Integer

        With InputObj
            ' Width 100 gives 1, 0 gives 0 and 200 gives 2.
            FinalWidth = Width / Initial_Width

            For ReadI = 0 To LastSample
                ' Buffers are planar: left samples occupy 0..RequestedSamples-1 and the right
                ' channel starts at RequestedSamples. CurSample_L takes half the sum of each pair
                ' and CurSample_R half the difference.
                CurSample_L = (.Buffer(ReadI) + .Buffer(ReadI + RequestedSamples)) / 2
                CurSample_R = (.Buffer(ReadI) - .Buffer(ReadI + RequestedSamples)) / 2

                ' Only the difference is scaled. At 0 both outputs become the average (mono), at 1
                ' the input is rebuilt exactly, and at 2 the channels move apart. Example: L 0.6
                ' and R 0.2 give 0.4 and 0.2; at width 2 the difference becomes 0.4, so the
                ' outputs are 0.8 and 0.0 before gain.
                CurSample_R = CurSample_R * FinalWidth

                ' Sum plus difference restores the left channel and sum minus difference the right
                ' one; GainFactor then scales both.
                Buffer(ReadI) = (CurSample_L + CurSample_R) * GainFactor
                Buffer(ReadI + RequestedSamples) = (CurSample_L - CurSample_R) * GainFactor
            Next
        End With

        Return RequestDataResult.Valid
    End Function

    ''' <summary>
    ''' A built-in effect has nothing to load, so loading reports success.
    ''' </summary>
    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        'Empty
        Return True
    End Function

    'Init
    Public Overrides Function Init(StartSampleN As Long, BufferSize_Samples As Integer, EngineSampleRate As Integer, InitNextChildObj As Boolean) As Boolean

        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        ' Buffer holds BufferSize_Samples per output channel, with room for at least two channels,
        ' because processing writes a left and a right half.
        Dim buffSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then buffSize = BufferSize_Samples * 2
        ReDim Buffer(buffSize)

        '----------------
        'Init inputs
        If workMode = workMode_Enum.RequestData Then
            ' Inputs are initialized down the chain only when the caller or InitializeInputs asks
            ' for it; a failure sets ErrorString and aborts Init.
            If InitNextChildObj = True Or InitializeInputs Then
                If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If


        ' Derived values are refreshed on every Init, so processing starts from the current
        ' parameters.
        UpdateParamsToEffectFormat()
        Return True
    End Function

    'Start
    Public Overrides Function Start() As Boolean
        Started = True
        running = True
        Return True
    End Function

    'Stop
    Public Overrides Function [Stop]() As Boolean
        Started = False
        running = False
        Return True
    End Function

    'Free
    Public Overrides Function Free(TemporaryRelease As Boolean) As Boolean

        ' A temporary release keeps the editor form; only a full release closes it and drops the
        ' reference.
        If TemporaryRelease = False Then
            If frmStereoImgOBJ IsNot Nothing Then
                frmStereoImgOBJ.Close()
                frmStereoImgOBJ = Nothing
            End If
        End If

        Return True
    End Function

    '-----------------------------------------------------------

    Public Event evUpdateControls()

    Public Overrides ReadOnly Property Program_Count As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property


    Private CurProgramIndex As Integer = 0

    ''' <summary>
    ''' Only records the index and refreshes the editor; switching programs does not change
    ''' parameter values.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(Index As Integer)
        CurProgramIndex = Index
        UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_CurrentProgramIndex As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property

    '----
    '----

    Private ParamNames() As String = New String() {"Width", "Gain"}

    Private ParamLabels() As String = New String() {"%", "dB"}
    ''' <summary>
    ''' Holds the normalized (0 to 1) value of each parameter, indexed like ParamNames.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single


    Public Overrides ReadOnly Property Program_TotalParams As Integer
        Get
            Return Info.numParams
        End Get
    End Property


    ''' <summary>
    ''' This is the default property, so Me(Index) elsewhere in the class returns the normalized
    ''' stored value.
    ''' </summary>
    Public Overrides Default ReadOnly Property Program_GetParamValue(Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property

    Private ProgramNames() As String = {"Default"}

    Public Overrides ReadOnly Property Program_GetProgramName(Index As Integer) As String
        Get
            Return ProgramNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetCurrentProgramName As String
        Get
            Return ProgramNames(CurProgramIndex)
        End Get
    End Property

    '-----------------------
    '-----------------------

    Public Overrides Sub Program_SetParameter(Index As Integer, Param As Double)
        ' Param is expected in 0..1. It is stored as is, converted into Width and Gain, and then
        ' the editor is told to refresh.
        ParamValues(Index) = Param

        ParamChanged(Index, Param)

        UpdateControls()
    End Sub


    Public Overrides ReadOnly Property Program_GetParamName(Index As Integer) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamLabel(Index As Integer) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamDisplay(Index As Integer) As String
        Get
            Return ""
        End Get
    End Property

    '-------------------

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Ending a program load refreshes the editor once, after all parameters are set.
    ''' </summary>
    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    '-----------------------------

    Private Sub UpdateControls()
        ' Without an editor there is nothing to refresh, so the event is not raised.
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub

    'Program_SetDeNormalizedParameter
    Public Sub Program_SetDeNormalizedParameter(Index As Integer, Param As Double)
        ' Takes a value in user units and normalizes it by that parameter's range: gain 6 dB
        ' becomes (6 + 12) / 24 = 0.75.
        Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    'Program_GetDeNormalizedParamValue 
    Public ReadOnly Property Program_GetDeNormalizedParamValue(Index As Integer) As Single
        Get
            ' Reverses the normalization on the stored value: a width of 0.25 gives 0.25 * 200 + 0
            ' = 50 %.
            Return DeNormalizeValue(Me(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

End Class
End Namespace
