' Implements a stereo flanger as an internal effect: each block is copied from the input, run
' through a triangle-LFO delay line in DelayObj, then blended with the untouched input. Parameters
' are kept normalized in ParamValues; Program_SetParameter stores one, and ParamChanged converts
' all three through MinValues and MaxValues into Freq, DelayMS and Mix and pushes them to
' DelayObj. evUpdateControls lets the editor refresh. Init must run before processing to size
' Buffer and give DelayObj the engine rate, and Start and Stop then switch DelayObj on and off.
Imports AudioEngine.FxUtil
Namespace DrateRix
Public Class FxFlanger
    Inherits VSTfx
    ''' <summary>
    ''' LFO rate in Hz, denormalized from parameter 0 and rounded to two decimals; its range is 0.1
    ''' to 4.
    ''' </summary>
    Public Freq As Double
    ''' <summary>
    ''' Delay in milliseconds, kept within 1 to 4, and wet amount from 0 to 1, both refreshed only
    ''' by UpdateParamsToEffectFormat.
    ''' </summary>
    Public DelayMS, Mix As Double
    Private frmFlangerOBJ As frmFlanger
    Private running As Boolean
    ''' <summary>
    ''' Performs the modulated delay; it produces only the wet signal because its dry mix is set to
    ''' 0.
    ''' </summary>
    Dim DelayObj As New FxUtil.DelayOBJ_TriangleLFO
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Flanger
        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter
        Info = New VST_INFO_Class
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Flanger"
        Info.effectName = "Flanger"
        Info.effectVersion = 1
        Info.effectWrittenForVstVersion = 2400
        Info.HasEditor = True
        Info.editorWidth = 310
        Info.editorHeight = 80
        Info.HasTail = True
        Info.isInstrument = False
        Info.numInputs = 2
        Info.numOutputs = 2
        Info.numParams = ParamNames.Count
        Info.numPrograms = 0
        Info.productName = "Northwind Flanger"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False
        DisplayName = Info.effectName
        ' Defaults are 1.5 Hz, 1 ms and 0.5 mix; each call already configures DelayObj, and Init
        ' pushes the values again once the engine rate is known.
        Program_SetDeNormalizedParameter(0, 1.5)
        Program_SetDeNormalizedParameter(1, 1)
        Program_SetDeNormalizedParameter(2, 0.5)
    End Sub

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim NewForm As Boolean = False
        If wEditorForm Is Nothing Then
            frmFlangerOBJ = New frmFlanger
            wEditorForm = frmFlangerOBJ
            wEditorForm.VST = Me
            frmFlangerOBJ.VSTFlanger = Me
            wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            ' Because HasEditor is True the dedicated frmFlanger is kept; the generic holder form
            ' is used only when it is False.
            If Info.HasEditor = True Then
            Else
                wEditorForm = New AudioEngine.frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If
            wEditorForm.Text = DisplayName
            If Bypass = True Then wEditorForm.btnBypass.Checked = True
            NewForm = True
        End If
        If wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then wEditorForm.Show(Owner) Else wEditorForm.Show()
        End If
        wEditorForm.BringToFront()
        ' Only a freshly built form is filled from the current parameters; reopening an existing
        ' form leaves its controls as they are.
        If NewForm = True Then UpdateControls()
    End Sub
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub
    Private Sub UpdateParamsToEffectFormat()
        ' The values and DelayObj settings change together while SyncLockOBJ is held; the nested
        ' Program_SetDeNormalizedParameter below re-enters the lock on the same thread, which
        ' SyncLock allows.
        SyncLock SyncLockOBJ
            Freq = Math.Round(Program_GetDeNormalizedParamValue(0), 2)
            Dim OldTime As Double = DelayMS
            DelayMS = Math.Round(Program_GetDeNormalizedParamValue(1), 2)
            Mix = Math.Round(Program_GetDeNormalizedParamValue(2), 4)
            ' An out-of-range delay falls back to 1 ms and the stored parameter is rewritten to
            ' match, which re-runs this method once with a valid value.
            If DelayMS < 1 OrElse DelayMS > 4 Then DelayMS = 1 : Program_SetDeNormalizedParameter(1, 1)
            DelayObj.DelayMS_L = DelayMS
            DelayObj.DelayMS_R = DelayMS
            DelayObj.LFO_Frec = Freq
            ' Feedback, dry level, LFO depth and volume are fixed here and are not exposed as
            ' parameters.
            DelayObj.FeedbackFactor_L = 0.2
            DelayObj.FeedbackFactor_R = 0.2
            DelayObj.DryMix_L = 0
            DelayObj.DryMix_R = 0
            DelayObj.LFO_DelayPercentage = 0.4
            DelayObj.UseLFO = True
            DelayObj.GlobalVolume = 1
        End SyncLock
    End Sub
    Protected Overloads Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If workMode = VSTfx.workMode_Enum.RequestData Then
            ' In pull mode the input is asked for this block first; any answer other than Valid is
            ' reported upward as False and Buffer is left unchanged.
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then Return DataFlow_ParentClass.RequestDataResult.False
        End If
        ' DelayObj processes this copy in place, while InputObj.Buffer keeps the dry signal for
        ' the final blend.
        System.Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
        If wByPass = True Then Return DataFlow_ParentClass.RequestDataResult.Valid
        ' Mix is halved so the wet share never exceeds 0.5; with Mix 0.5, Wet is 0.25, DryAmp
        ' rounds 0.9375 to 0.94 and WetAmp rounds 0.3125 to 0.31.
        Dim Wet As Double = Mix * 0.5
        Dim DryAmp As Double = Math.Round((1 - Wet) * 1.25, 2)
        Dim WetAmp As Double = Math.Round((Wet) * 1.25, 2)
        DelayObj.ProcessDataReplace(Buffer, RequestedSamples)
        ' Blends the dry input with the processed Buffer using the two gains; the count covers two
        ' interleaved channels per sample.
        Functions.SumBuffers(InputObj.Buffer, Buffer, RequestedSamples * 2, DryAmp, WetAmp)
        Return RequestDataResult.Valid
    End Function
    Protected Overloads Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    Public Overloads Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples : wSampleRate = EngineSampleRate
        Dim BufLen As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then BufLen = BufferSize_Samples * 2
        ReDim Buffer(BufLen)
        ' The input chain is initialized only in pull mode and only when InitNextChildObj or
        ' InitializeInputs asks for it; a failure sets ErrorString and aborts Init.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj = True Or InitializeInputs) AndAlso InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then ErrorString = "Error starting InputObj" : Return False
        ' DelayObj is set up for the engine rate first, and the parameters are then applied to it
        ' again.
        DelayObj.Init(EngineSampleRate)
        UpdateParamsToEffectFormat()

        Return True
    End Function

    Public Overloads Overrides Function Start() As Boolean
        DelayObj.Start()
        running = True : Started = True
        Return True
    End Function
    Public Overloads Overrides Function [Stop]() As Boolean
        DelayObj.Stop()
        Started = False : running = False
        Return True
    End Function
    Public Overloads Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor open; a full release closes it and drops the
        ' reference.
        If TemporaryRelease = False AndAlso frmFlangerOBJ IsNot Nothing Then
            frmFlangerOBJ.Close() : frmFlangerOBJ = Nothing
        End If
        Return True
    End Function
#Region " Parameters "
    Dim ParamNames() As String = New String() _
    {"Freq", "Delay", "Mix"}
    Dim ParamLabels() As String = New String() _
    {"Hz", "MS", "%"}
    Dim ParamValues(ParamNames.Count) As Single
    Dim ProgramNames() As String = New String() {"Default"}
    ''' <summary>
    ''' Shared ranges used for normalizing: Freq 0.1 to 4 Hz, Delay 1 to 4 ms, Mix 0 to 1.
    ''' </summary>
    Public Shared MinValues() As Single = New Single() {0.1, 1, 0}
    Public Shared MaxValues() As Single = New Single() {4, 4, 1}
    Event evUpdateControls()
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property
    Dim CurProgramIndex As Integer = 0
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
    ''' Param is a normalized value; storing it triggers a reconversion of all three parameters and
    ''' an editor refresh.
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

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function
    Public Overrides Sub Program_EndSetProgram()
        ' Runs parameter 1 through Util.FixBound with 0 and 1 but does not call ParamChanged, so
        ' DelayObj keeps its settings until the next parameter change.
        ParamValues(1) = Util.FixBound(ParamValues(1), 0, 1)
        UpdateControls()
    End Sub
    Private Sub UpdateControls()
        If Info.HasEditor = False Then Exit Sub Else RaiseEvent evUpdateControls()
    End Sub
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        ' Maps a value in real units, such as a delay in ms, onto the normalized scale of
        ' parameter Index using its MinValues and MaxValues entries.
        Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property
#End Region
End Class
End Namespace
