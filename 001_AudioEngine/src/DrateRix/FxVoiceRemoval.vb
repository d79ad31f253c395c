' Implements a built-in stereo effect with one parameter, Removal, that rescales the side (L minus
' R) part of the signal while keeping the mid (L plus R) part. It reuses the VSTFx plug-in
' interface: the constructor fills Info as a plug-in would describe itself, the Program_ members
' expose the parameter, and ShowEditor opens a dedicated form alongside the evUpdateControls
' event. In pull mode RequestData_Internal fetches input from InputObj before processing, and Init
' sizes Buffer and optionally initializes the input chain.
Namespace DrateRix
Public Class FxVoiceRemoval

    Inherits VSTFx

    Dim frmVoiceRemovalOBJ As frmVoiceRemoval

    Const Initial_Removal As Double = 0.4

    Dim running As Boolean

    Dim CurProgramIndex As Integer = 0
    Dim ParamNames() As String = {"Removal"}
    Dim ParamLabels() As String = {""}
    Dim ParamValues(ParamNames.Count) As Single
    Dim ProgramNames() As String = {"Default"}

    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Compressor
        wSampleRate = SampleRate
        ' Marks the effect as internal; LoadVSTinternal does no loading and returns True.
        InternalEffect = True
        Me.MidiClock = MidiClock

        Me.ObjectID = AE.IDCounter

        ' Info describes the effect as two inputs, two outputs, one parameter, no programs and its
        ' own editor.
        Info = New VST_INFO_Class()

        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Voice Removal"
        Info.effectName = "Voice Removal"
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
        Info.productName = "Northwind Voice Removal"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False

        DisplayName = Info.effectName

        ' Default Removal 0.4 gives a side gain of 1.8 in RequestData_Internal.
        ParamValues(0) = Initial_Removal

        UpdateParamsToEffectFormat()

    End Sub

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As Form)
        If DisplayName = "" Then
        End If

        Dim NewForm As Boolean = False
        ' The editor form is built once and reused; later calls only show it or bring it forward.
        If wEditorForm Is Nothing Then
            frmVoiceRemovalOBJ = New frmVoiceRemoval
            wEditorForm = frmVoiceRemovalOBJ
            wEditorForm.VST = Me
            frmVoiceRemovalOBJ.VSTParamEq = Me
            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False
            ' Info.HasEditor is set True in the constructor, so the dedicated form is kept; the
            ' frmVSTHolder branch, which calls CreateGUI, runs only otherwise.
            If Info.HasEditor Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                ' Centres the editor over the owner form.
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If

            wEditorForm.Text = DisplayName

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
            ' Raises evUpdateControls so a newly created form can reflect the current values.
            UpdateControls()
        End If
    End Sub

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()
    End Sub

    Private Sub UpdateParamsToEffectFormat()

    End Sub

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' In pull mode the input is requested first; in other modes InputObj.Buffer is expected to
        ' be filled already.
        If workMode = workMode_Enum.RequestData Then
            Dim RequestDataR As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
            If RequestDataR <> RequestDataResult.Valid Then
                Return RequestDataResult.False
            End If
        End If

        If wByPass Then
            ' Bypass copies the input to the output unchanged.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If

        Dim u As Integer = RequestedSamples - 1

        ' Side gain: Removal 0 gives 1 and passes audio unchanged, the default 0.4 gives 1.8, and
        ' Removal 1 gives 3.
        Dim R As Single = ParamValues(0) * 2 + 1

        With InputObj
            For i As Integer = 0 To u
                ' Separate layout: left samples at i, right samples at i + RequestedSamples.
                Dim L As Single = .Buffer(i)
                Dim r1 As Single = .Buffer(i + RequestedSamples)
                Dim Mid As Single = (L + r1) / 2
                Dim Side As Single = (L - r1) / 2
                ' Worked example at gain 1.8: L 0.5 and R 0.1 give mid 0.3 and side 0.2, so the
                ' outputs are 0.66 and -0.06.
                Buffer(i) = Mid + Side * R
                Buffer(i + RequestedSamples) = Mid - Side * R
            Next
        End With

        Return RequestDataResult.Valid
    End Function

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' Output is sized for at least two channels even when Info reports fewer, since processing
        ' always writes both halves.
        Dim BufferLen As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then
            BufferLen = BufferSize_Samples * 2
        End If
        ReDim Buffer(BufferLen)

        ' Inputs are initialized only in pull mode and when the caller or InitializeInputs asks
        ' for it; a failed input init aborts with ErrorString set.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) AndAlso InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
            ErrorString = "Error starting InputObj"
            Return False
        End If
        UpdateParamsToEffectFormat()

        Return True
    End Function

    Public Overrides Function Start() As Boolean
        ' Start and Stop only toggle flags; the effect keeps no other running state.
        running = True
        Started = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        Started = False
        running = False
        Return True
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' A temporary release keeps the editor form open; a full release closes it.
        If TemporaryRelease = False Then
            If frmVoiceRemovalOBJ IsNot Nothing Then
                frmVoiceRemovalOBJ.Close()
                frmVoiceRemovalOBJ = Nothing
            End If
        End If
        Return True
    End Function

    Public Event evUpdateControls()

    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            ' Info.numPrograms is 0, though ProgramNames still names the program at
            ' CurProgramIndex 0.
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
    ''' No range check: Index must lie within ParamValues, and the Double is narrowed to Single on
    ''' store.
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
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub
End Class
End Namespace
