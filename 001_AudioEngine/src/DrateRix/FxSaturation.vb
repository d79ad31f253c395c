Imports System.IO
Imports AudioEngine.AE
Imports System.Math
Imports AudioEngine.FxUtil

Namespace DrateRix
Partial Public Class FxSaturation
    Inherits VSTFx

    ''' <summary>
    ''' Created on the first ShowEditor call. Free closes it only on a permanent release.
    ''' </summary>
    Dim frmAmpSimOBJ As frmSaturation

    Dim running As Boolean
    ''' <summary>
    ''' Derived factors are computed by UpdateParamsToEffectFormat. The audio loop reads only these,
    ''' never ParamValues.
    ''' </summary>
    Dim GainFactor As Double
    Dim HalfWaveFactor As Double
    Dim SaturationFactor As Double
    Public MonoMode As Boolean = False

    Dim CurProgramIndex As Int32 = 0
    ''' <summary>
    ''' The index order (0 Saturation, 1 Harmonics, 2 Gain) is shared by ParamLabels, MinValues,
    ''' MaxValues and the editor knobs, so keep them all in step.
    ''' </summary>
    Dim ParamNames() As String = New String() {"Saturation", "Harmonics", "Gain"}
    Dim ParamLabels() As String = New String() {"%", "%", "dB"}
    Dim ParamValues(ParamNames.Count) As Single
    Dim ProgramNames() As String = New String() {"Default"}
    ''' <summary>
    ''' Real parameter ranges. ParamValues holds the normalized 0 to 1 form, and the editor takes
    ''' its knob limits from these shared arrays.
    ''' </summary>
    Public Shared MinValues() As Single = {0, 0, -12}
    Public Shared MaxValues() As Single = {4, 0.5, 12}

    Public Sub New(ByVal SampleRate As Int32, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)
        EffectType = VST_FX_Type.Distortion

        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter

        Info = New VST_INFO_Class()
        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False
        Info.CanReplacingProcess = True
        Info.dllPath = "gf:Saturation FX"
        Info.effectName = "Saturation FX"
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
        Info.productName = "Northwind Saturation FX"
        Info.vendorName = "Northwind Audio"
        Info.usesProgramChunks = False

        DisplayName = Info.effectName
        ' Sets gain to 0 dB. This goes through Program_SetParameter, so the derived factors exist
        ' before the first Init. No editor exists yet, so the update event reaches no form.
        Program_SetDeNormalizedParameter(2, 0)

    End Sub

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        If DisplayName = "" Then
        End If
        Dim UpdateCtrls As Boolean = False

        ' The form is built once and reused. Later calls only show it and bring it to the front.
        If wEditorForm Is Nothing Then
            frmAmpSimOBJ = New frmSaturation()
            wEditorForm = frmAmpSimOBJ
            wEditorForm.VST = Me
            frmAmpSimOBJ.VSTSaturation = Me

            wEditorForm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor Then
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            ' Centres the editor over OwnerForm.
            If OwnerForm IsNot Nothing Then
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If

            wEditorForm.Text = DisplayName
            If Bypass Then
                wEditorForm.btnBypass.Checked = True
            End If
            UpdateCtrls = True
        End If
        If wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If

        wEditorForm.BringToFront()
        ' Must come after Show. The form's Load handler sets Loaded, and before that the form
        ' ignores evUpdateControls, so an earlier refresh would leave the knobs unset.
        If UpdateCtrls = True Then
            UpdateControls()
        End If
    End Sub

    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)

        UpdateParamsToEffectFormat()
    End Sub

    Private Sub UpdateParamsToEffectFormat()
        SyncLock SyncLockOBJ
            ' Saturation 0 to 4 becomes a drive of 0 to 20, e.g. 0.6 gives 3. Tanh is applied only
            ' when the drive is above 1, so settings up to 0.2 leave the signal linear.
            SaturationFactor = Math.Round(Program_GetDeNormalizedParamValue(0) * 5, 2)
            ' Harmonics 0 to 0.5 becomes a scale of 1 to 0.5 for negative samples. For example,
            ' 0.3 gives 0.7, so -0.4 becomes -0.28 while positive samples keep their level, making
            ' the waveform asymmetric.
            HalfWaveFactor = Math.Round(1 - Program_GetDeNormalizedParamValue(1), 2)
            ' The linear gain factor is rounded to two decimals, so it changes in steps of 0.01.
            GainFactor = Math.Round(dB_Functions.Get_Factor_from_dB(Program_GetDeNormalizedParamValue(2)), 2)
        End SyncLock

    End Sub

    ''' <summary>
    ''' Buffers are planar: left samples sit at 0 to N-1 and right samples at N to 2N-1, where N is
    ''' RequestedSamples. In RequestData mode the input is pulled first, and a failure returns False
    ''' without touching Buffer.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If workMode = workMode_Enum.RequestData AndAlso InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return DataFlow_ParentClass.RequestDataResult.False

        If wByPass Then
            ' Bypass copies the input unchanged for all TotalChannels blocks.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return RequestDataResult.Valid
        End If

        Dim EndIndex As Int32 = RequestedSamples - 1
        Dim i As Int32

        With InputObj
            If MonoMode = False Then
                Dim Ls As Double
                Dim Rs As Double
                For i = 0 To EndIndex
                    Ls = .Buffer(i)
                    Rs = .Buffer(i + RequestedSamples)
                    ' The negative half is scaled before tanh, so the drive shapes the asymmetric
                    ' wave.
                    If Ls < 0 Then
                        Ls = Ls * HalfWaveFactor
                    End If
                    If Rs < 0 Then
                        Rs = Rs * HalfWaveFactor
                    End If
                    ' Tanh keeps the result inside -1 to 1 before gain. For example, a drive of 10
                    ' on 0.5 gives tanh(5) ≈ 0.9999. The gain can then lift this by up to +12 dB.
                    If SaturationFactor > 1 Then
                        Dim Y As Double = Ls * SaturationFactor
                        Ls = Math.Tanh(Y)
                        Rs = Math.Tanh(Rs * SaturationFactor)
                    End If
                    Buffer(i) = Ls * GainFactor
                    Buffer(i + RequestedSamples) = Rs * GainFactor
                Next
            Else
                ' Mono mode processes only the first block, and the right half of Buffer is not
                ' written.
                Dim L As Double
                For i = 0 To EndIndex
                    L = .Buffer(i)
                    If L < 0 Then
                        L = L * HalfWaveFactor
                    End If
                    If SaturationFactor > 1 Then
                        Dim Y As Double = L * SaturationFactor
                        L = Math.Tanh(Y)
                    End If
                    Buffer(i) = L * GainFactor
                Next
            End If
        End With
        Return RequestDataResult.Valid
    End Function

    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Int32, ByVal EngineSampleRate As Int32, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        ' Sized for at least two channels, so the stereo index i + RequestedSamples fits even when
        ' numOutputs is below 2.
        Dim BufSize As Int32 = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then BufSize = BufferSize_Samples * 2
        ReDim Buffer(BufSize)

        If workMode = workMode_Enum.RequestData AndAlso ((InitNextChildObj = True) Or InitializeInputs) AndAlso InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
            ErrorString = "Error starting InputObj"
            Return False
        End If
        ' Recomputes the derived factors after every Init.
        UpdateParamsToEffectFormat()
        Return True
    End Function


    Public Overrides Function Start() As Boolean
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
        ' On a temporary release the editor stays open.
        If Not TemporaryRelease Then
            If Not frmAmpSimOBJ Is Nothing Then
                frmAmpSimOBJ.Close()
                frmAmpSimOBJ = Nothing
            End If
        End If
        Return True
    End Function

#Region "Custom Make VST Editor Code"

#Region "Program_ Functions"

    ''' <summary>Returns the number of programs this FX has.  (Some FX may only have 1 program, and some may offer a large number of programs.)</summary>
    Public Overrides ReadOnly Property Program_Count() As Int32
        Get
            Return Info.numPrograms
        End Get
    End Property

    ''' <summary>Selects which internal program to use whenever getParameter() or setParameter() functions are called.</summary>
    ''' <param name="Index">0 Based Index</param>
    Public Overrides Sub Program_SetProgram(ByVal Index As Int32)
        CurProgramIndex = Index
        UpdateControls()
    End Sub

    ''' <summary>Returns the index of the current program.  Usefull for selective Program Dropdown lists.</summary>
    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Int32
        Get
            Return CurProgramIndex
        End Get
    End Property

    ''' <summary>The total number of Parameters for this Program.</summary>
    Public Overrides ReadOnly Property Program_TotalParams() As Int32
        Get
            Return Info.numParams
        End Get
    End Property

    ''' <summary>Returns a parameter value.</summary>
    ''' <param name="Index">(0 Based Index)</param>
    ''' <remarks>All parameter values are floats from 0 to 1.</remarks>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Int32) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property

    ''' <summary>Returns the name of the program in the current Effect</summary>
    ''' <param name="Index">(0 Based Index)</param>
    ''' <remarks>User can use this name to distinguish different programs in the host. Programs are used in VST 2.x to load and save several parameters at once, also referred to as patches in other audio programs. This is a more efficient way of storing parameter interdependence as the linear single parameter setParameter and getParameter methods are not meant to be employed for loading and saving data.</remarks>
    Public Overrides ReadOnly Property Program_GetProgramName(ByVal Index As Int32) As String
        Get
            Return ProgramNames(Index)
        End Get
    End Property

    ''' <summary>Returns the current program name</summary>
    ''' <remarks>User can use this name to distinguish different programs in the host. Programs are used in VST 2.x to load and save several parameters at once, also referred to as patches in other audio programs. This is a more efficient way of storing parameter interdependence as the linear single parameter setParameter and getParameter methods are not meant to be employed for loading and saving data.</remarks>
    Public Overrides ReadOnly Property Program_GetCurrentProgramName() As String
        Get
            Return ProgramNames(CurProgramIndex)
        End Get
    End Property


    ''' <summary>Sets a Parameterer.</summary>
    ''' <param name="Index">(0 Based Index)</param>
    ''' <param name="Param">Parameter Value (0 to 1)</param>
    Public Overrides Sub Program_SetParameter(ByVal Index As Int32, ByVal Param As Double)
        ' Param is normalized 0 to 1. It is stored as is, then the derived factors are recomputed
        ' and the editor is notified.
        ParamValues(Index) = Param
        ParamChanged(Index, Param)
        UpdateControls()
    End Sub


    ''' <summary>Returns the name of the parameter.  User can use this name to distinguish different parameters for automation.</summary>
    ''' <param name="Index">(0 Based Index)</param>
    Public Overrides ReadOnly Property Program_GetParamName(ByVal Index As Int32) As String
        Get
            Return ParamNames(Index)
        End Get
    End Property

    ''' <summary>Returns the unit connected to the parameter value. Example: number "10" with parameter label unit "m" can be interpreted as "10m". This can be used by the host to provide a good user impression by assigning e.g. "pan" value and parameter label unit. This way the host can treat this information valuable for visual appearance and interpret it for internal conversion processing.</summary>
    ''' <param name="Index">(0 Based Index)</param>
    ''' <remarks>Optional</remarks>
    Public Overrides ReadOnly Property Program_GetParamLabel(ByVal Index As Int32) As String
        Get
            Return ParamLabels(Index)
        End Get
    End Property


    ''' <summary>Some parameters with floating point value representations prefer some sort of user-friendly representation instead of a real number. e.g. parameter low-cut frequency representing the human hearing (sort of logarithmic representation) can show "10" instead of "0.1". In 0.1 representation it is hard to realize what's happening in audio signal, whilst 10 Hz is obvious. Out of range real value parameters should be returned also with suitable user-friendly representation.</summary>
    ''' <param name="Index">(0 Based Index)</param>
    Public Overrides ReadOnly Property Program_GetParamDisplay(ByVal Index As Int32) As String
        Get
            Return ""
        End Get
    End Property


    ''' <summary>This function is called to update the Plugin before a new program is selected.  Example:  If the program info is stored in a file that needs to be accessed.</summary>
    Public Overrides Function Program_BeginSetProgram() As Boolean
        Return True
    End Function

    ''' <summary>Called after the program has been changed.</summary>
    Public Overrides Sub Program_EndSetProgram()
        UpdateControls()
    End Sub

    Public Event evUpdateControls()

    Private Sub UpdateControls()
        ' Only effects with an editor raise the event.
        If Info.HasEditor = False Then Exit Sub
        RaiseEvent evUpdateControls()
    End Sub

    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Int32, ByVal Param As Double)
        ' Converts a value in the MinValues to MaxValues range into 0 to 1 for storage. The editor
        ' and the constructor both set parameters this way.
        Program_SetParameter(Index, FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            ' Reverse of the conversion above, giving the value in its real range, such as dB for
            ' gain.
            Return FxUtil.Functions.DeNormalizeValue(Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

#End Region

#End Region

End Class
End Namespace
