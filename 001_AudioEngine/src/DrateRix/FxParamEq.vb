' Implements a stereo peaking equalizer as an internal effect. Its three parameters (center
' frequency, Q and gain) are kept normalized in ParamValues. Each change goes through
' Program_SetParameter into UpdateParamsToEffectFormat, which converts them to real units and
' rebuilds one set of second-order filter coefficients shared by both channels.
' RequestData_Internal pulls a planar stereo block from InputObj and runs each channel through its
' own filter history. Init sizes Buffer and recomputes the coefficients for the engine sample
' rate, and Start clears the histories. Editor changes arrive from frmParamEq and are echoed back
' to it through the evUpdateControls event.
Option Strict Off
Imports AudioEngine.FxUtil.Functions

Namespace DrateRix
Public Class FxParamEq
    Inherits VSTFx


    ''' <summary>
    ''' Starting values in real units are a 1000 Hz center, a Q of 1 and +3 dB; the constructor
    ''' normalizes them into ParamValues.
    ''' </summary>
    Private Const Initial_Freq As Double = 1000
    Private Const Initial_Q As Double = 1
    Private Const Initial_Gain As Double = 3

    Public Gain As Double
    Public Freq As Double
    Public Q As Double

    ''' <summary>
    ''' Biquad coefficients. After UpdateParamsToEffectFormat the others are divided by a0, so the
    ''' per-sample loop never reads a0.
    ''' </summary>
    Private b0 As Double
    Private b1 As Double
    Private b2 As Double
    Private a0 As Double
    Private a1 As Double
    Private a2 As Double

    ''' <summary>
    ''' Left and right need separate histories because they share coefficients but each filter state
    ''' must follow its own signal.
    ''' </summary>
    Private Lxmem1 As Double              'xn-1   (audio sample, delayed version n-1)
    Private Lxmem2 As Double              'xn-2   (audio sample, delayed version n-2)
    Private Lymem1 As Double               'Yn-1   "y" output, delayed version n-1
    Private Lymem2 As Double               'Yn-2   "y" output, delayed version n-2
    Private Rxmem1 As Double              'xn-1   (audio sample, delayed version n-1)
    Private Rxmem2 As Double              'xn-2   (audio sample, delayed version n-2)
    Private Rymem1 As Double               'Yn-1   "y" output, delayed version n-1
    Private Rymem2 As Double               'Yn-2   "y" output, delayed version n-2

    Private frmParamEqOBJ As frmParamEq

    Private running As Boolean


    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        Me.EffectType = AudioEngine.VSTFx.VST_FX_Type.EQ
        Me.wSampleRate = SampleRate
        Me.InternalEffect = True
        Me.MidiClock = MidiClock
        Me.ObjectID = AudioEngine.AE.IDCounter

        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Parametric EQ"
        Info.effectName = "Parametric EQ"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = 3
        Info.numPrograms = 0
        Info.productName = "Sample Audio Parametric EQ"
        Info.vendorName = "Sample Audio Labs"
        Info.usesProgramChunks = False
        Me.DisplayName = Info.effectName

        ' ParamNames is a field initializer, so it is already filled here and Count is 3. ReDim
        ' takes an upper bound, so indices 0 to 3 exist; 0 is Frequency, 1 is Q and 2 is Gain.
        ReDim Me.ParamValues(Me.ParamNames.Count)


        ' Values are stored normalized against the shared MinValues/MaxValues ranges, the same
        ' form that Program_SetParameter and Program_GetParamValue use.
        Me.ParamValues(0) = NormalizeValue(Initial_Freq, MinValues(0), MaxValues(0))
        Me.ParamValues(1) = NormalizeValue(Initial_Q, MinValues(1), MaxValues(1))
        Me.ParamValues(2) = NormalizeValue(Initial_Gain, MinValues(2), MaxValues(2))

        ' Computes coefficients with the constructor's sample rate; Init repeats this once the
        ' engine rate is known.
        Me.UpdateParamsToEffectFormat()


    End Sub


    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim Create As Boolean = False
        ' The editor form is built once per effect; later calls only show it again and bring it to
        ' the front.
        If Me.wEditorForm Is Nothing Then

            Me.frmParamEqOBJ = New frmParamEq
            Me.wEditorForm = Me.frmParamEqOBJ
            Me.wEditorForm.VST = Me
            Me.frmParamEqOBJ.VSTParamEq = Me
            Me.wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False


            'Some VST Effects may not have GUIs even if they have an editor
            If Me.Info.HasEditor = True Then
            Else
                'This VST does not have an editor
                'Create a Base GUI for this VST effect
                Me.wEditorForm = New frmVSTHolder
                Me.wEditorForm.VST = Me
                Me.wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                ' Centers the editor over OwnerForm. For an owner at Left 100 and Width 800 and an
                ' editor 310 wide, Left = 100 + (400 - 155) = 345.
                Me.wEditorForm.Left = CInt(OwnerForm.Left + ((OwnerForm.Width / 2) - (Me.wEditorForm.Width / 2)))
                Me.wEditorForm.Top = CInt(OwnerForm.Top + ((OwnerForm.Height / 2) - (Me.wEditorForm.Height / 2)))
            End If
            Me.wEditorForm.Text = Me.DisplayName

            If Me.Bypass Then Me.wEditorForm.btnBypass.Checked = True

            Create = True
        End If

        If Not Me.wEditorForm.Visible Then
            If Owner IsNot Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If

        Me.wEditorForm.BringToFront()

        ' Runs after Show, so the form's Load handler has already built the knobs; before that its
        ' evUpdateControls handler would skip them because Loaded is still False.
        If Create Then Me.UpdateControls()

    End Sub

    ''' <summary>
    ''' Any parameter change rebuilds all coefficients from the stored ParamValues, whichever Index
    ''' changed.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        Me.UpdateParamsToEffectFormat()

    End Sub

    Private Sub UpdateParamsToEffectFormat()
        ' Coefficients and filter histories are replaced together while SyncLockOBJ is held.
        SyncLock SyncLockOBJ
            Me.Freq = Me.Program_GetDeNormalizedParamValue(0)
            Me.Q = Me.Program_GetDeNormalizedParamValue(1)
            Me.Gain = Me.Program_GetDeNormalizedParamValue(2)

            ' A is the square root of the linear peak gain, so the response at Freq is A*A =
            ' 10^(Gain/20), which is Gain dB. At DC the response is 1, because b0+b1+b2 and
            ' a0+a1+a2 both equal 2 - 2cos(omega). With the defaults at 44100 Hz, A = 10^(3/40) ≈
            ' 1.189 and omega = 2π·1000/44100 ≈ 0.1425.
            Dim A As Double = 10.0 ^ (Me.Gain / 40.0)
            Dim omega As Double = 2.0 * Math.PI * Me.Freq / Me.wSampleRate
            Dim uSinW As Double = Math.Sin(omega)
            ' alpha sets the width of the peak, and since it grows with Q here, a larger Q gives a
            ' wider boost or cut.
            Dim alpha As Double = uSinW * Math.Sinh(Math.Log(2) / 2 * Me.Q * omega / uSinW)
            Me.b0 = 1 + alpha * A
            Me.b1 = -2 * Math.Cos(omega)
            Me.b2 = 1 - alpha * A

            Me.a0 = 1 + alpha / A
            Me.a1 = -2 * Math.Cos(omega)
            Me.a2 = 1 - alpha / A

            ' Scale filter coefficients by a0 to make computation more efficient
            Me.b0 /= Me.a0
            Me.b1 /= Me.a0
            Me.b2 /= Me.a0
            Me.a1 /= Me.a0
            Me.a2 /= Me.a0

            ' clear out the filter memory completely
            Lxmem1 = 0
            Lxmem2 = 0
            Lymem1 = 0
            Lymem2 = 0

            Rxmem1 = 0
            Rxmem2 = 0
            Rymem1 = 0
            Rymem2 = 0
        End SyncLock
    End Sub


    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' In RequestData mode the effect pulls its input first; any non-Valid result from InputObj
        ' is returned as False and Buffer is left untouched.
        If Me.workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        End If

        ' Bypass copies the planar block unchanged and does not advance the histories, so
        ' filtering resumes with samples from before the bypass.
        If Me.wByPass Then
            Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        Dim RequestedSamples_1 As Integer = RequestedSamples - 1

        Dim Left As Double, Right As Double
        Dim n As Integer

        ' Buffers are planar: left samples occupy 0 to RequestedSamples-1 and right samples start
        ' at offset RequestedSamples; for a block of 256 the right channel starts at index 256.
        With Me.InputObj
            For n = 0 To RequestedSamples_1
                ' Each output combines the current input, the two previous inputs and the two
                ' previous outputs of the same channel. The history keeps full Double precision,
                ' and only the value written to Buffer is rounded to Single.
                Left = Me.b0 * .Buffer(n) + Me.b1 * Me.Lxmem1 + Me.b2 * Me.Lxmem2 - Me.a1 * Me.Lymem1 - Me.a2 * Me.Lymem2

                ' The shift goes oldest first: x[n-1] moves into x[n-2] before the current input
                ' overwrites x[n-1]. Swapping these two lines would lose x[n-1].
                Me.Lxmem2 = Me.Lxmem1
                Me.Lxmem1 = .Buffer(n)
                Me.Lymem2 = Me.Lymem1
                Me.Lymem1 = Left

                Right = Me.b0 * .Buffer(n + RequestedSamples) + Me.b1 * Me.Rxmem1 + Me.b2 * Me.Rxmem2 - Me.a1 * Me.Rymem1 - Me.a2 * Me.Rymem2

                Me.Rxmem2 = Me.Rxmem1
                Me.Rxmem1 = .Buffer(n + RequestedSamples)
                Me.Rymem2 = Me.Rymem1
                Me.Rymem1 = Right

                Buffer(n) = CSng(Left)
                Buffer(n + RequestedSamples) = CSng(Right)


            Next
        End With

        Return RequestDataResult.Valid
    End Function

    ''' <summary>
    ''' There is no library to load for this internal effect, so loading always reports success.
    ''' </summary>
    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function


    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        Me.wBufferSize = BufferSize_Samples
        ' omega depends on wSampleRate, which is why UpdateParamsToEffectFormat runs again at the
        ' end of Init.
        Me.wSampleRate = EngineSampleRate

        ' Buffer always holds at least two planar channels. With numOutputs 2 and 512 samples,
        ' TotalSamples is 1024, and ReDim's upper bound gives 1025 elements.
        Dim TotalSamples As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then TotalSamples = BufferSize_Samples * 2

        ReDim Me.Buffer(TotalSamples)

        If workMode = workMode_Enum.RequestData Then
            'Initialize InputObj Object
            If InitNextChildObj Or InitializeInputs Then
                If Not Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                    ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        Me.UpdateParamsToEffectFormat()

        Return True

    End Function


    Public Overrides Function Start() As Boolean
        ' Clearing both histories keeps a new run from continuing with samples left over from an
        ' earlier one.
        Lxmem1 = 0
        Lxmem2 = 0
        Lymem1 = 0
        Lymem2 = 0

        Rxmem1 = 0
        Rxmem2 = 0
        Rymem1 = 0
        Rymem2 = 0

        Me.running = True
        Me.Started = True

        Return True

    End Function


    ''' <summary>
    ''' Stop only clears the flags; coefficients and histories stay until Start runs or a parameter
    ''' changes.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        Me.Started = False
        Me.running = False
        Return True

    End Function


    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean

        ' A temporary release keeps the editor form open; only a full release closes it and drops
        ' this reference.
        If Not TemporaryRelease Then
            If Me.frmParamEqOBJ IsNot Nothing Then
                Me.frmParamEqOBJ.Close()
                Me.frmParamEqOBJ = Nothing
            End If
        End If

        Return True

    End Function


#Region " Parameters & Programs"

    ''' <summary>
    ''' Real-unit ranges by parameter index: 0 is Frequency in Hz, 1 is Q, 2 is Gain in dB.
    ''' frmParamEq uses the same arrays, so knob limits and normalization match.
    ''' </summary>
    Public Shared MinValues() As Single = New Single() {30, 0.3, -12}
    Public Shared MaxValues() As Single = New Single() {16000, 3.0, 12}


#Region " Parameter Changes Events to UpdateControls"
    Public Event evUpdateControls()
#End Region

    Private CurProgramIndex As Integer = 0

    Private ParamNames() As String = {"Frequency", "Q", "Gain"}
    Private ParamLabels() As String = {"Hz", "", "dB"}
    Private ParamValues() As Single
    Private ProgramNames() As String = {"Default"}


    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Only the index is recorded and the editor refreshed; parameter values are not kept per
    ''' program.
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


    ''' <summary>
    ''' Returns the stored normalized value, not Hz, Q or dB; Program_GetDeNormalizedParamValue
    ''' gives real units.
    ''' </summary>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return Me.ParamValues(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Integer) As String
        Get
            Return Me.ProgramNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return Me.ProgramNames(Me.CurProgramIndex)
        End Get
    End Property


    ''' <summary>
    ''' Stores a normalized value, rebuilds coefficients and then notifies the editor, so host
    ''' changes and knob moves take the same path.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.ParamValues(Index) = CSng(Param)
        Me.ParamChanged(Index, CSng(Param))
        Me.UpdateControls()

    End Sub

    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Integer) As String
        Get
            Return Me.ParamNames(Index)
        End Get
    End Property

    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Integer) As String
        Get
            Return Me.ParamLabels(Index)
        End Get
    End Property


    ''' <summary>
    ''' No text display is provided; every index yields an empty string.
    ''' </summary>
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


#Region " De normalized / normalized parameter routines"


    ''' <summary>
    ''' Does nothing when Info.HasEditor is False; otherwise handlers such as frmParamEq's refresh
    ''' their knobs.
    ''' </summary>
    Private Sub UpdateControls()
        If Not Me.Info.HasEditor Then Exit Sub

        RaiseEvent evUpdateControls()

    End Sub

    ''' <summary>
    ''' Normalizes a real-unit value with that index's range, for example -12 to 12 dB for Gain,
    ''' then goes through the normal setter; the editor knobs use this path.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Me.Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    ''' <summary>
    ''' The inverse of the setter above; UpdateParamsToEffectFormat and the editor read real units
    ''' through it.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

#End Region

End Class

End Namespace
