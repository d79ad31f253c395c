' Implements a stereo chorus effect for the audio engine: parameters are stored normalized (0–1)
' and converted through MinValues/MaxValues into Hz, milliseconds and a mix amount, which
' UpdateParamsToEffectFormat pushes into a FxUtil.DelayObj running an LFO. On each block
' RequestData_Internal copies the input, runs the delay in place on the copy and sums it back with
' the untouched input, weighted by Mix. Init must run before processing because it sizes Buffer
' and initialises DelayObj with the engine rate. Every parameter change raises evUpdateControls so
' an open editor can refresh.
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxChorus
    Inherits VSTFx

    ''' <summary>
    ''' Denormalized, rounded parameter values, rewritten on every parameter change; Mix is read
    ''' again on every processed block.
    ''' </summary>
    Public Freq As Double
    Public DelayMS As Double
    Public Mix As Double

    ''' <summary>
    ''' Typed reference to the same form held in wEditorForm, kept so Free can close it.
    ''' </summary>
    Private frmChorusOBJ As frmChorus
    Private running As Boolean

    ''' <summary>
    ''' Delay line with LFO that does the wet processing; configured by UpdateParamsToEffectFormat
    ''' and sized by Init.
    ''' </summary>
    Private DelayObj As New FxUtil.DelayObj


    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        Me.EffectType = VST_FX_Type.Chorus

        wSampleRate = SampleRate

        Me.InternalEffect = True
        Me.MidiClock = MidiClock


        ' Set the UNIC ObjectID. Severals instances of this class can be loaded. Each instance has a diferent ObjectID
        Me.ObjectID = AE.IDCounter

        ' Set the information
        Info = New VST_INFO_Class
        Me.Info.CanDO_midiProgramNames = False
        Me.Info.CanDO_receiveVstEvents = False
        Me.Info.CanDO_receiveVstMidiEvent = False
        Me.Info.CanReplacingProcess = True
        Me.Info.dllPath = "gf:Chorus"
        Me.Info.effectName = "Chorus"
        Me.Info.effectVersion = 1
        Me.Info.effectWrittenForVstVersion = 2400
        Me.Info.HasEditor = True
        Me.Info.editorWidth = 310
        Me.Info.editorHeight = 80
        Me.Info.HasTail = True
        Me.Info.isInstrument = False
        Me.Info.numInputs = 2
        Me.Info.numOutputs = 2
        Me.Info.numParams = ParamNames.Count
        Me.Info.numPrograms = 0
        Me.Info.productName = "Contoso Chorus"
        Me.Info.vendorName = "Contoso Audio"
        Me.Info.usesProgramChunks = False

        ' Set the default DisplayName
        Me.DisplayName = Me.Info.effectName

        ' Set the default params
        Program_SetDeNormalizedParameter(0, 1.5)
        ' With the call above, the defaults are a Frequency of 1.5 Hz and a Mix of 0.5; Delay is
        ' not set, so it keeps the normalized value 0 of the new ParamValues array. Each call
        ' already runs UpdateParamsToEffectFormat, so DelayObj holds settings before Init.
        Program_SetDeNormalizedParameter(2, 0.5)
    End Sub

#Region " UI "
    Public Overrides Sub ShowEditor(ByVal Owner As Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        If Me.DisplayName = "" Then

        End If

        Dim ShowParams As Boolean

        ' The editor is created only on the first call; later calls just show it again and bring
        ' it to the front.
        If Me.wEditorForm Is Nothing Then
            Me.frmChorusOBJ = New frmChorus
            Me.wEditorForm = frmChorusOBJ
            Me.wEditorForm.VST = Me
            frmChorusOBJ.VSTChorus = Me

            Me.wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False

            If Info.HasEditor = True Then
            Else
                Me.wEditorForm = New frmVSTHolder
                Me.wEditorForm.VST = Me
                DirectCast(Me.wEditorForm, frmVSTHolder).CreateGUI(Me)
            End If

            If Not OwnerForm Is Nothing Then
                ' Centres the editor over the owner: an owner at Left 100 and Width 800 with a
                ' 310-wide editor gives 100 + 400 - 155 = 345.
                Me.wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (Me.wEditorForm.Width / 2)
                Me.wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (Me.wEditorForm.Height / 2)
            End If

            Me.wEditorForm.Text = Me.DisplayName
            ' Mirrors the current bypass state onto the new editor's bypass button.
            If Me.Bypass = True Then Me.wEditorForm.btnBypass.Checked = True
            ShowParams = True
        End If

        If Me.wEditorForm.Visible = False Then
            If Not Owner Is Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If
        Me.wEditorForm.BringToFront()

        'Update the BriteRel
        If ShowParams = True Then
            ' ShowParams is set only when the form was just created, so the new controls get the
            ' current parameter values.
            Me.UpdateControls()
        End If
    End Sub
#End Region

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        Me.UpdateParamsToEffectFormat()
    End Sub

    ''' <summary>
    ''' Rebuilds all DelayObj settings from the normalized store under SyncLockOBJ, so all the
    ''' fields are written together. Only the delay, LFO rate and mix come from parameters;
    ''' feedback, dry mix and volume are fixed at 0.2, 0.8 and 0.8.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()
        SyncLock Me.SyncLockOBJ
            Freq = Math.Round(Program_GetDeNormalizedParamValue(ParamIndex.Frequency), 2)
            DelayMS = Math.Round(Program_GetDeNormalizedParamValue(ParamIndex.DelayMS), 2)
            Mix = Math.Round(Program_GetDeNormalizedParamValue(ParamIndex.Mix), 4)

            DelayObj.DelayMS_L = DelayMS
            ' The right channel runs 4 ms longer than the left, which widens the stereo image: a
            ' 10 ms delay gives 10 ms left and 14 ms right.
            DelayObj.DelayMS_R = DelayMS + 4
            DelayObj.LFO_Frec = Freq
            DelayObj.FeedbackFactor_L = 0.2
            DelayObj.FeedbackFactor_R = 0.2

            DelayObj.DryMix_L = 0.8
            DelayObj.DryMix_R = 0.8

            DelayObj.UseLFO = True
            DelayObj.GlobalVolume = 0.8
        End SyncLock
    End Sub

#Region " Audio Engine Process "
    ''' <summary>
    ''' In RequestData mode the input is pulled first, and a non-Valid answer from it aborts the
    ''' block. Otherwise InputObj.Buffer is read as it already stands.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If Me.workMode = workMode_Enum.RequestData Then
            If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        End If

        ' The input is copied before any processing, so DelayObj works in place on Me.Buffer while
        ' InputObj.Buffer keeps the dry signal for the final sum.
        Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)

        ' When bypassed, the output is the plain copy of the input.
        If Me.wByPass = True Then Return RequestDataResult.Valid

        ' Mix is scaled by 0.7 and rounded; Mix 0.5 gives W_Mix 0.35, so the two weights passed to
        ' SumBuffers are 0.65 and 0.35.
        Dim W_Mix As Double = Math.Round(Me.Mix * 0.7, 2)
        Dim Vol1 As Double = 1 - W_Mix
        Dim Vol2 As Double = W_Mix

        'Process the Delay Object (Inserts Feedback + WetMix)
        DelayObj.ProcessDataReplace(Me.Buffer, RequestedSamples)

        'Sum inputs
        FxUtil.Functions.SumBuffers(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * 2, Vol1, Vol2)

        Return RequestDataResult.Valid
    End Function

#End Region

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

#Region " Init / Start / Stop "
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        Me.wBufferSize = BufferSize_Samples
        Me.wSampleRate = EngineSampleRate

        ' Sizes the interleaved buffer for at least two channels: 512 samples with 2 outputs gives
        ' S = 1024, and fewer outputs still gives 1024.
        Dim S As Integer = BufferSize_Samples * Me.Info.numOutputs
        If Me.Info.numOutputs < 2 Then S = BufferSize_Samples * 2
        ReDim Buffer(S)

        ' The input chain is initialised only in RequestData mode, and only when asked to init
        ' children or when InitializeInputs is set.
        If Me.workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj = True Or Me.InitializeInputs) Then
            If Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                Me.ErrorString = "Error starting InputObj"
                Return False
            End If
        End If

        ' DelayObj is initialised for the engine rate, then the current parameters are pushed
        ' again so it holds them after the reinit.
        Me.DelayObj.Init(EngineSampleRate)

        UpdateParamsToEffectFormat()

        Return True
    End Function

    Public Overrides Function Start() As Boolean
        Me.Started = True
        DelayObj.Start()
        Me.running = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        ' Start and Stop only toggle the flags and forward to DelayObj; the buffers set up by Init
        ' are kept.
        DelayObj.Stop()
        Me.Started = False
        Me.running = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor form open; only a permanent release closes it and
        ' drops the reference.
        If TemporaryRelease = False Then
            If Not Me.frmChorusOBJ Is Nothing Then
                Me.frmChorusOBJ.Close()
                Me.frmChorusOBJ = Nothing
            End If
        End If

        Return True
    End Function
#End Region


#Region " Programs / Parameters "
#Region " Params "
    ''' <summary>
    ''' The order matches ParamNames, ParamLabels, MinValues and MaxValues, which are all indexed by
    ''' these values.
    ''' </summary>
    Enum ParamIndex
        Frequency
        DelayMS
        Mix
    End Enum

    ''' <summary>
    ''' Ranges per index: Frequency 0.1–4 Hz, Delay 10–30 ms, Mix 0–1.
    ''' </summary>
    Public Shared MinValues() As Single = {0.1, 10, 0}
    Public Shared MaxValues() As Single = {4, 30, 1}
#End Region

    Public Event evUpdateControls()
    Private CurProgramIndex As Integer = 0
    Private ParamNames() As String = {"Freq", "Delay", "Mix"}
    Private ParamLabels() As String = {"Hz", "MS", "%"}
    ''' <summary>
    ''' Normalized 0–1 values. Declared with upper bound ParamNames.Count, so there are four slots,
    ''' of which indexes 0–2 are used.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single
    Private ProgramNames() As String = {"Default"}


    ''' <summary>
    ''' Reports Info.numPrograms, set to 0 in the constructor, while ProgramNames still supplies a
    ''' name for index 0.
    ''' </summary>
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Only the index changes; there is one parameter store, so the values stay as they are.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index
        Me.UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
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

#Region " Parameters "
    ''' <summary>
    ''' Stores the normalized value, rebuilds DelayObj's settings and asks the editor to refresh, in
    ''' that order.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        ParamValues(Index) = Param
        Me.ParamChanged(Index, Param)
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
            ' No formatted display text is provided; an empty string is returned.
            Return ""
        End Get
    End Property

#End Region

    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    Public Overrides Sub Program_EndSetProgram()
        Me.UpdateControls()
    End Sub


    ''' <summary>
    ''' The event is raised only when Info.HasEditor is set, which the constructor sets to True.
    ''' </summary>
    Private Sub UpdateControls()
        If Not Me.Info.HasEditor Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub


    ''' <summary>
    ''' Converts a value in Hz, ms or mix units into the 0–1 range for that index before storing it.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property
#End Region


End Class
End Namespace
