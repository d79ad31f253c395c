' Measures the level of a stereo input block and publishes it to a shared registry so that an
' auto-duck effect can read how loud its side-chain inputs are. FxAutoDuckInput passes its audio
' through unchanged. On each processed block it computes a scaled RMS of the two channels mixed to
' mono and stores it through FxAutoDuck.DuckInputList under this instance's hash code, tagged with
' owner, duck channel and bypass state. DuckInputDataClass keeps those entries and sums the
' non-bypassed ones matching an owner and channel. Free removes the entry.
Imports System.Xml.Serialization

Namespace DrateRix
    Public Class FxAutoDuckInput
        Inherits VSTFx

        'Constants
        Private Const Initial_Channel As Double = 1

        'Buffers
        Public duckChannel As Double
        ''' <summary>
        ''' Holds the level of the last processed block and is reset to 0 on bypass, Start, Stop and
        ''' Free.
        ''' </summary>
        Public CurAvg As Double

        Private GainFactor As Double

        Private frmAutoDuckInputOBJ As frmAutoDuckInput
        Private running As Boolean

        REM Plugin Specific Code =======================================
        Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
            MyBase.New(SampleRate, MidiClock)
            EffectType = VSTFx.VST_FX_Type.Duck
            wSampleRate = SampleRate
            InternalEffect = True
            Me.MidiClock = MidiClock
            ObjectID = AE.IDCounter
            Info = New VSTFx.VST_INFO_Class
            Info.CanDO_midiProgramNames = False
            Info.CanDO_receiveVstEvents = False
            Info.CanDO_receiveVstMidiEvent = False
            Info.CanReplacingProcess = True
            Info.dllPath = "gf:AutoDuck Input"
            Info.effectName = "AutoDuck Input"
            Info.effectVersion = 1
            Info.effectWrittenForVstVersion = 2400
            Info.HasEditor = True
            Info.editorWidth = 310
            Info.editorHeight = 80
            Info.HasTail = True
            Info.isInstrument = False
            Info.numInputs = 2
            Info.numOutputs = 2
            Info.numParams = 1
            Info.numPrograms = 0
            Info.productName = "Contoso AutoDuck Input"
            Info.vendorName = "Contoso Audio"
            Info.usesProgramChunks = False
            DisplayName = Info.effectName
            ' Stores channel 1 in normalized form, so the default duck channel is the lowest one
            ' in the 1 to 100 range.
            ParamValues(0) = AudioEngine.FxUtil.Functions.NormalizeValue(1.0F, MinValues(0), MaxValues(0))
            ' Derives duckChannel right away, which only works because wSampleRate was set just
            ' above; with a SampleRate of 0 it stays unset until Init.
            UpdateParamsToEffectFormat()
        End Sub
        Public Shared MinValues() As Single = {Initial_Channel}
        Public Shared MaxValues() As Single = {100}
        Private CurProgramIndex As Integer = 0
        Private ParamNames() As String = {"AutoDuck Channel"}
        Private ParamLabels() As String = {""}
        ''' <summary>
        ''' In VB the size is an upper bound, so this holds ParamNames.Count + 1 elements; only
        ''' index 0 is read or written.
        ''' </summary>
        Private ParamValues(ParamNames.Count) As Single
        Private ProgramNames() As String = {"Default"}


        Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
            If Me.DisplayName = "" Then
            End If

            Dim SetParams As Boolean = False

            ' The editor is built only once; later calls just show it and bring it to the front.
            If Me.wEditorForm Is Nothing Then
                frmAutoDuckInputOBJ = New frmAutoDuckInput
                Me.wEditorForm = frmAutoDuckInputOBJ
                wEditorForm.VST = Me
                frmAutoDuckInputOBJ.VSTAutoDuckInput = Me
                Me.wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
                Me.wEditorForm.MaximizeBox = False


                ' The constructor sets HasEditor to True, so the dedicated form is kept and the
                ' generic holder branch is not taken for this plugin.
                If Me.Info.HasEditor = True Then
                Else
                    'Create generic GUI
                    Me.wEditorForm = New frmVSTHolder
                    Me.wEditorForm.VST = Me
                    CType(Me.wEditorForm, frmVSTHolder).CreateGUI(Me)
                End If


                If OwnerForm IsNot Nothing Then
                    ' Centres the editor over the owner, e.g. owner Left 100 and Width 600 with
                    ' the 310-wide editor gives 100 + 300 - 155 = 245.
                    wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                    wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
                End If


                Me.wEditorForm.Text = DisplayName
                If Me.Bypass Then Me.wEditorForm.btnBypass.Checked = True

                SetParams = True
            End If

            If Me.wEditorForm.Visible = False Then
                If Owner IsNot Nothing Then
                    Me.wEditorForm.Show(Owner)
                Else
                    Me.wEditorForm.Show()
                End If
            End If
            Me.wEditorForm.BringToFront()
            ' Controls are refreshed only when the form was just created, since an existing form
            ' already shows current values.
            If SetParams = True Then Me.UpdateControls()
        End Sub
        Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
            UpdateParamsToEffectFormat()
        End Sub

        Private Sub UpdateParamsToEffectFormat()
            If wSampleRate = 0 Then Return
            SyncLock SyncLockOBJ
                ' duckChannel is a Double but SetAvg takes an Integer, so VB rounds it on the way,
                ' e.g. 2.5 becomes 2 by banker's rounding.
                duckChannel = Me.Program_GetDeNormalizedParamValue(0)
            End SyncLock
        End Sub

        Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
            ' In RequestData mode the input is pulled first; any result other than Valid aborts
            ' this block.
            If workMode = workMode_Enum.RequestData Then
                If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then Return DataFlow_ParentClass.RequestDataResult.False
            End If
            ' Copies the input unchanged, so this plugin never alters the audio it measures.
            Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * Me.TotalChannels)

            ' When bypassed it returns before publishing, so the registry keeps whatever was last
            ' stored for this instance.
            If wByPass Then
                CurAvg = 0
                Return DataFlow_ParentClass.RequestDataResult.Valid
            End If

            Dim i As Integer
            With Me.InputObj
                Dim tmpAVG As Double = 0
                For i = 0 To RequestedSamples - 1
                    ' The buffer is planar, the first channel in the first RequestedSamples slots
                    ' and the second right after; each sample pair is mixed to mono and squared.
                    tmpAVG = tmpAVG + ((.Buffer(i) + .Buffer(i + RequestedSamples)) / 2) ^ 2
                Next
                ' The RMS is scaled by about the square root of two, e.g. both channels at a
                ' constant 0.5 give a mono 0.5, mean square 0.25, root 0.5 and a level of 0.707.
                tmpAVG = (Math.Sqrt(tmpAVG / RequestedSamples) * 1.414)
                CurAvg = tmpAVG
                ' The entry is keyed by this object's hash code and grouped by Owner_Hashcode,
                ' which is how the reading side finds it.
                FxAutoDuck.DuckInputList.SetAvg(Me.Owner_Hashcode, Me.GetHashCode, duckChannel, tmpAVG, Me.Bypass)
            End With

            Return RequestDataResult.Valid
        End Function
        Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
            Return True
        End Function

        Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
            Me.wBufferSize = BufferSize_Samples
            Me.wSampleRate = EngineSampleRate
            Dim BufferLength As Integer
            ' Two interleaved-size channels per frame; with numOutputs 2 and 512 samples this is
            ' 1024, and the array below gets 1025 elements.
            BufferLength = BufferSize_Samples * Info.numOutputs
            If Me.Info.numOutputs < 2 Then BufferLength = BufferSize_Samples * 2

            Me.Buffer = New Single(BufferLength) {}
            ' Inputs are initialized only in pull mode and only when chaining or when
            ' InitializeInputs asks for it.
            If Me.workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or Me.InitializeInputs = True) Then
                If Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then Me.ErrorString = "Error starting InputObj" : Return False
            End If

            ' Re-derives duckChannel now that a sample rate is known.
            Me.UpdateParamsToEffectFormat()

            Return True
        End Function
        Public Overrides Function Start() As Boolean
            CurAvg = 0
            Me.Started = True
            Me.running = True
            Return True
        End Function
        Public Overrides Function [Stop]() As Boolean
            CurAvg = 0
            Me.Started = False
            Me.running = False
            Return True
        End Function

        ''' <summary>
        ''' A temporary release keeps the editor and the registry entry so the plugin can resume.
        ''' </summary>
        Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
            CurAvg = 0
            If TemporaryRelease = False Then
                If frmAutoDuckInputOBJ IsNot Nothing Then
                    frmAutoDuckInputOBJ.Close()
                    frmAutoDuckInputOBJ = Nothing
                End If
                ' Without this removal GetAVG would keep adding this instance's last level.
                FxAutoDuck.DuckInputList.RemovePlugin(Me.GetHashCode)
            End If
            Return True
        End Function

#Region "DelagateFunctions"
        ''' <summary>
        ''' Raised by UpdateControls so the editor form can reread parameter values.
        ''' </summary>
        Public Event evUpdateControls()
#End Region

#Region "Program Overrides"
        Public Overrides ReadOnly Property Program_Count() As Integer
            Get
                ' Reports zero programs even though ProgramNames holds one name.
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
        ''' Stores the normalized value, re-derives duckChannel through ParamChanged, then refreshes
        ''' the editor.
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
            ' Raises no event when there is no editor.
            If Me.Info.HasEditor = False Then Return
            RaiseEvent evUpdateControls()
        End Sub
        Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
            ' Converts a real channel number such as 3 into the normalized form within 1 to 100
            ' before storing it.
            Program_SetParameter(Index, AudioEngine.FxUtil.Functions.NormalizeValue(Param, FxAutoDuckInput.MinValues(Index), FxAutoDuckInput.MaxValues(Index)))
        End Sub
        Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
            Get
                Return AudioEngine.FxUtil.Functions.DeNormalizeValue(Program_GetParamValue(Index), FxAutoDuckInput.MinValues(Index), FxAutoDuckInput.MaxValues(Index))
            End Get
        End Property
#End Region
    End Class


    ''' <summary>
    ''' Registry shared by input plugins and the ducking effect that reads their levels.
    ''' </summary>
    Public Class DuckInputDataClass
        Public Class AVGInfoClass
            Public DuckChannel As Integer
            Public VSTHashCode As Integer
            Public OwnerHashCode As Integer
            Public AverageLevel_Intensity As Double
            Public Bypass As Boolean
        End Class

        ''' <summary>
        ''' One entry per input plugin instance, keyed by its hash code.
        ''' </summary>
        Public AVGList As New SortedList(Of Integer, AVGInfoClass)

        ''' <summary>
        ''' Updates an existing entry or inserts a new one; OwnerHashCode is only written on insert,
        ''' so an entry keeps the owner it was first stored with.
        ''' </summary>
        Public Overloads Sub SetAvg(ByVal OwnerHashCode As Integer, ByVal VSTHashCode As Integer, ByVal DuckChannel As Integer, ByVal AVG As Double, ByVal Bypass As Boolean)
            'if the VSTHashCode exist then change it. if not..create it and add it.
            If Me.AVGList.ContainsKey(VSTHashCode) = True Then
                With AVGList(VSTHashCode)
                    .AverageLevel_Intensity = AVG
                    .Bypass = Bypass
                    .DuckChannel = DuckChannel
                End With
            Else
                Dim tmp As New AVGInfoClass
                With tmp
                    .DuckChannel = DuckChannel
                    .OwnerHashCode = OwnerHashCode
                    .VSTHashCode = VSTHashCode
                    .AverageLevel_Intensity = AVG
                    .Bypass = Bypass
                End With
                Me.AVGList.Add(VSTHashCode, tmp)
            End If
        End Sub


        ''' <summary>
        ''' Sums rather than averages the levels of matching non-bypassed entries, e.g. two inputs
        ''' at 0.3 and 0.4 on the same owner and channel give 0.7; cnt only decides whether to
        ''' return the sum or 0.
        ''' </summary>
        Public Function GetAVG(ByVal OwnerHashCode As Integer, ByVal DuckChannel As Integer) As Double
            Dim tmpDubAVG As Double
            Dim cnt As Integer
            For Each x As KeyValuePair(Of Integer, AVGInfoClass) In Me.AVGList
                With x.Value
                    If .OwnerHashCode = OwnerHashCode Then
                        If .Bypass = False AndAlso .DuckChannel = DuckChannel Then
                            tmpDubAVG = tmpDubAVG + .AverageLevel_Intensity
                            cnt = cnt + 1
                        End If
                    End If
                End With
            Next
            If cnt <> 0 Then
                Return tmpDubAVG
            End If
            Return 0
        End Function
        Public Function GetAVG_dB(ByVal OwnerHashCode As Integer, ByVal DuckChannel As Integer) As Double
            ' Converts the summed level to decibels through dB_Functions.
            Return dB_Functions.Get_dB_from_Value(GetAVG(OwnerHashCode, DuckChannel))
        End Function
        Public Sub RemovePlugin(ByVal VSTHashCode As Integer)
            Try
                ' Removing a key that is not present is not an error; the Try also swallows any
                ' exception.
                AVGList.Remove(VSTHashCode)
            Catch ex As Exception

            End Try
        End Sub
    End Class

End Namespace
