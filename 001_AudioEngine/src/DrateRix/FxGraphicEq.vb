Imports AudioEngine.FxUtil.Functions

Namespace DrateRix
''' <summary>
''' Ten-band graphic equalizer with switchable low cut and high cut and an output gain. Parameters:
''' 0 low cut on/off, 1 low cut frequency (Hz), 2 to 11 band gains (dB), 12 high cut on/off, 13 high
''' cut frequency (kHz), 14 output gain (dB). Each active stage is a biquad run in turn on both
''' channels, or on the first only in MonoMode.
''' </summary>
Public Class FxGraphicEq
    Inherits VSTFx

    ''' <summary>
    ''' Stage layout built on this count: stage 0 is the low cut, stages 1 to Bands are the bands
    ''' (band c is stage c + 1), and the last stage is the high cut.
    ''' </summary>
    Public Const Bands As Integer = 10
    ''' <summary>
    ''' Band centre frequencies in Hz. A band whose centre is not below half the sample rate is
    ''' switched off: at 22050 Hz the limit is 11025, so the 16000 Hz band never runs.
    ''' </summary>
    Public Shared Freqs() As Double = {31, 62, 125, 250, 500, 1000, 2000, 4000, 8000, 16000}
    ''' <summary>
    ''' Per-parameter ranges, indexed like ParamNames, that NormalizeValue and DeNormalizeValue map
    ''' to and from the stored 0..1 values. The low cut is in Hz (20 to 500) but the high cut is in
    ''' kHz (3 to 20).
    ''' </summary>
    Public Shared MinValues() As Single = {0, 20, -12, -12, -12, -12, -12, -12, -12, -12, -12, -12, 0, 3, -12}
    Public Shared MaxValues() As Single = {1, 500, 12, 12, 12, 12, 12, 12, 12, 12, 12, 12, 1, 20, 12}

    ''' <summary>Processes only the first channel (the amp simulation runs its stages mono).</summary>
    Public MonoMode As Boolean = False

    Private Const Stages As Integer = Bands + 2
    ''' <summary>
    ''' Biquad coefficients per stage. a0 is filled into a local in UpdateParamsToEffectFormat and
    ''' is not kept here.
    ''' </summary>
    Private b0(Stages - 1), b1(Stages - 1), b2(Stages - 1), a1(Stages - 1), a2(Stages - 1) As Double
    ''' <summary>
    ''' A stage that is off is skipped in the sample loop, so its history in Mem is not advanced
    ''' either.
    ''' </summary>
    Private StageOn(Stages - 1) As Boolean
    ''' <summary>Filter history per stage and channel: x[n-1], x[n-2], y[n-1], y[n-2].</summary>
    Private Mem(Stages - 1, 1, 3) As Double
    ''' <summary>
    ''' Linear output gain from parameter 14. It is applied once, after the whole cascade.
    ''' </summary>
    Private GainFactor As Double = 1
    Private frmGraphicEqOBJ As frmGraphicEq

    Private ParamNames() As String = {"Low cut", "Low cut freq", "31 Hz", "62 Hz", "125 Hz", "250 Hz", "500 Hz", "1 kHz", "2 kHz", "4 kHz", "8 kHz", "16 kHz", "Hi cut", "Hi cut freq", "Gain"}
    Private ParamLabels() As String = {"", "Hz", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "dB", "", "kHz", "dB"}
    ''' <summary>
    ''' Normalized values, one per name (15 entries). Everything else, including the coefficients,
    ''' is derived from these.
    ''' </summary>
    Private ParamValues(ParamNames.Length - 1) As Single
    Private ProgramNames() As String = {"Default"}
    Private CurProgramIndex As Integer = 0

    Public Event evUpdateControls()

    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.EQ
        wSampleRate = SampleRate
        InternalEffect = True
        ObjectID = AE.IDCounter

        Info = New VST_INFO_Class
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Graphic EQ"
        Info.effectName = "Graphic EQ"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 560
        Info.editorHeight = 200
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = ParamNames.Length
        Info.numPrograms = 0
        Info.productName = "Graphic EQ"
        Info.usesProgramChunks = False
        DisplayName = Info.effectName

        ' Flat: cuts off, low cut at 50 Hz, high cut at 16 kHz, bands and gain at 0 dB.
        For c As Integer = 0 To ParamValues.Length - 1
            ' Every parameter starts at the same 0.5. The two switches and the two cut frequencies
            ' are then overwritten below.
            ParamValues(c) = 0.5
        Next
        ParamValues(0) = 0
        ParamValues(1) = NormalizeValue(50, MinValues(1), MaxValues(1))
        ParamValues(12) = 0
        ParamValues(13) = NormalizeValue(16, MinValues(13), MaxValues(13))
        ' Coefficients here use the rate passed to the constructor. Init recomputes them with the
        ' engine's rate.
        UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' The editor form is created once and reused. Later calls only show it or bring it to the
    ''' front.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim Create As Boolean = False
        If wEditorForm Is Nothing Then
            frmGraphicEqOBJ = New frmGraphicEq
            wEditorForm = frmGraphicEqOBJ
            wEditorForm.VST = Me
            frmGraphicEqOBJ.VSTGraphicEq = Me
            wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            If OwnerForm IsNot Nothing Then
                ' Centres the new form over OwnerForm, e.g. an owner at Left 100 and Width 800
                ' with a 560-wide form gives Left 100 + 400 - 280 = 220.
                wEditorForm.Left = CInt(OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2)
                wEditorForm.Top = CInt(OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2)
            End If
            wEditorForm.Text = DisplayName
            If Bypass Then wEditorForm.btnBypass.Checked = True
            Create = True
        End If
        If Not wEditorForm.Visible Then
            If Owner IsNot Nothing Then wEditorForm.Show(Owner) Else wEditorForm.Show()
        End If
        wEditorForm.BringToFront()
        ' Only a freshly created form is filled with the current values here. An existing form is
        ' kept up to date through evUpdateControls.
        If Create Then UpdateControls()
    End Sub

    ''' <summary>Rebuilds the coefficients of every stage from the parameters; history is kept.</summary>
    Private Sub UpdateParamsToEffectFormat()
        ' Every coefficient array and GainFactor is rewritten inside this one SyncLock block.
        SyncLock SyncLockOBJ
            Dim Rate As Integer = wSampleRate
            Dim a0 As Double
            ' A switch counts as on only above 0.5. Program_GetParamDisplay uses the same
            ' threshold for On/Off.
            StageOn(0) = ParamValues(0) > 0.5
            ' The high-pass coefficients are computed whether or not the low cut is on, with Q
            ' 0.707.
            EQUtil.Init_HighPassVars(Program_GetDeNormalizedParamValue(1), 0.707, Rate, b0(0), b1(0), b2(0), a0, a1(0), a2(0))
            For c As Integer = 0 To Bands - 1
                Dim Gain As Double = Program_GetDeNormalizedParamValue(2 + c)
                ' A band runs only when its gain is not exactly 0 dB and its centre is below half
                ' the rate. Flat bands cost nothing per sample.
                StageOn(c + 1) = Gain <> 0 AndAlso Freqs(c) < Rate / 2
                ' Peaking filter with Q 1. Coefficients of an inactive band are left as they were.
                If StageOn(c + 1) Then EQUtil.Init_PeakDipEQVars(Freqs(c), 1, Gain, Rate, b0(c + 1), b1(c + 1), b2(c + 1), a0, a1(c + 1), a2(c + 1))
            Next
            ' kHz to Hz, capped at 45% of the rate. At 44100 Hz a 20 kHz setting becomes 19845 Hz,
            ' and at 22050 Hz a 16 kHz setting becomes 9922.5 Hz.
            Dim HiCut As Double = Math.Min(Program_GetDeNormalizedParamValue(13) * 1000, Rate * 0.45)
            StageOn(Stages - 1) = ParamValues(12) > 0.5
            EQUtil.Init_LowPassVars(HiCut, 0.707, Rate, b0(Stages - 1), b1(Stages - 1), b2(Stages - 1), a0, a1(Stages - 1), a2(Stages - 1))
            ' Parameter 14 in dB becomes the linear factor used after the cascade.
            GainFactor = dB_Functions.Get_Factor_from_dB(Program_GetDeNormalizedParamValue(14))
        End SyncLock
    End Sub

    ''' <summary>
    ''' Buffers are planar: channel Ch occupies Ch * RequestedSamples onward. In MonoMode only the
    ''' first block is read and written.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If workMode = workMode_Enum.RequestData Then
            ' In pull mode a failed input leaves Buffer untouched and reports False. Otherwise
            ' InputObj.Buffer is assumed to be already filled.
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        End If
        Dim Channels As Integer = If(MonoMode, 1, 2)
        If wByPass Then
            ' Bypass copies the input as is, without GainFactor, and leaves Mem alone, so the
            ' filters resume from old history when bypass ends.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * Channels)
            Return RequestDataResult.Valid
        End If
        Dim Src() As Single = InputObj.Buffer
        For Ch As Integer = 0 To Channels - 1
            Dim Offset As Integer = Ch * RequestedSamples
            For i As Integer = Offset To Offset + RequestedSamples - 1
                Dim X As Double = Src(i)
                ' Stages run in series in stage order, low cut first, then the bands, then the
                ' high cut. Each active stage's output is the next one's input.
                For S As Integer = 0 To Stages - 1
                    If Not StageOn(S) Then Continue For
                    Dim Y As Double = b0(S) * X + b1(S) * Mem(S, Ch, 0) + b2(S) * Mem(S, Ch, 1) - a1(S) * Mem(S, Ch, 2) - a2(S) * Mem(S, Ch, 3)
                    Mem(S, Ch, 1) = Mem(S, Ch, 0) : Mem(S, Ch, 0) = X
                    Mem(S, Ch, 3) = Mem(S, Ch, 2) : Mem(S, Ch, 2) = Y
                    X = Y
                Next
                Buffer(i) = CSng(X * GainFactor)
            Next
        Next
        Return RequestDataResult.Valid
    End Function

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' Room for two planar channels of BufferSize_Samples each (ReDim adds one more element).
        ' This is enough for the RequestedSamples * Channels indexing in RequestData_Internal.
        ReDim Buffer(BufferSize_Samples * 2)
        ' The input chain is initialized only when this effect pulls its input, and only if asked
        ' to or if InitializeInputs is set.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) Then
            If Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
                ErrorString = "Error starting InputObj"
                Return False
            End If
        End If
        UpdateParamsToEffectFormat()
        Return True
    End Function

    Public Overrides Function Start() As Boolean
        ' Filter history is cleared on each Start, so the tail of a previous run does not ring
        ' into the new one. Init and parameter changes keep it.
        Array.Clear(Mem, 0, Mem.Length)
        Started = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        Started = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor form. Only a full release closes it.
        If Not TemporaryRelease AndAlso frmGraphicEqOBJ IsNot Nothing Then
            frmGraphicEqOBJ.Close()
            frmGraphicEqOBJ = Nothing
        End If
        Return True
    End Function

#Region " Parameters & Programs"
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        ' Only the index is stored. No parameter values change, since ProgramNames holds the
        ' single program.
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

    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ' The value is stored without clamping. Each call recomputes every stage, not just the one
        ' affected.
        ParamValues(Index) = CSng(Param)
        UpdateParamsToEffectFormat()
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
            If Index = 0 OrElse Index = 12 Then Return If(ParamValues(Index) > 0.5, "On", "Off")
            ' Values other than the switches are shown in the unit from ParamLabels with one
            ' decimal, e.g. the high cut as kHz.
            Return Format(Program_GetDeNormalizedParamValue(Index), "0.0")
        End Get
    End Property

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        ' HasEditor is set in the constructor, so the event is always raised once a handler
        ' exists.
        If Not Info.HasEditor Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub

    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Takes the value in Hz, kHz or dB and stores it normalized against that parameter's
        ' range.
        Program_SetParameter(Index, NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return DeNormalizeValue(ParamValues(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property
#End Region
End Class
End Namespace
