' Ducks an audio signal: each processing call reads a level for its duck channel from a list
' shared by all instances, compares it with a threshold and steps through a wait, attack, hold and
' release cycle. Three ramp objects, one for each non-waiting state, change the gain in 0.2 dB
' steps and scale a planar stereo buffer sample by sample. Parameters are stored normalized and
' turned into real units through the min and max tables. UpdateParamsToEffectFormat then converts
' them into sample lengths and ramp settings, and it needs both a sample rate and the ramp objects
' to exist. Init must run before processing so that the output buffer exists and the ramps use the
' engine rate.
Imports System.Drawing
Imports System.Windows.Forms
Imports AudioEngine.FxUtil

Namespace DrateRix
Public Class FxAutoDuck
    Inherits VSTFx


    ''' <summary>
    ''' Shared by every instance, so levels stored by one instance can drive ducking in another;
    ''' reads are keyed by the owner hash code and the duck channel.
    ''' </summary>
    Public Shared DuckInputList As New DuckInputDataClass

    ''' <summary>
    ''' The attenuation of the active ramp in dB, reported to the editor; it is 0 while waiting or
    ''' stopped.
    ''' </summary>
    Private wCurReduction_dB As Double
    Public ReadOnly Property CurAvg_dB() As Double
        Get
            Return wCurAvg_dB
        End Get
    End Property
    ''' <summary>
    ''' The last level read from the shared list; -60 is the idle value that Start and Stop restore.
    ''' </summary>
    Private wCurAvg_dB As Double = -60

    Public ReadOnly Property CurReduction_dB() As Double
        Get
            Return wCurReduction_dB
        End Get
    End Property

    ''' <summary>
    ''' The values double as indexes into VolumeChangeObj, so Decreasing, Hold and Releasing use
    ''' slots 1 to 3, and Wait has no ramp.
    ''' </summary>
    Private Enum StateEnum
        Wait
        Decreasing
        Hold
        Releasing
    End Enum

    ''' <summary>
    ''' A gain ramp from StartdB to EnddB in fixed dB steps; within each step the linear factor
    ''' moves evenly from that step's starting gain to the next one.
    ''' </summary>
    Private Class VolumeChangeClass
        Public CurStepI As Integer
        Public CurFactor As Double
        Public FactorStep As Double
        Public StartFactor As Double
        Public EndFactor As Double

        Public CurdB As Double
        Public StartdB As Double
        Public EnddB As Double


        Private Const Step_dBChange As Double = 0.2
        ''' <summary>
        ''' The number of samples spent on one step; SetVolumeChangeLength sets it and SetFactors
        ''' divides by it to get the per-sample increment.
        ''' </summary>
        Public SamplesPer_dBStep As Integer

        ''' <summary>
        ''' Frames processed since the state was entered; callers reset it and compare it with the
        ''' hold and release lengths.
        ''' </summary>
        Public SamplesCounter As Long = 0

        ''' <summary>
        ''' Spreads the whole change over TotalSamples. For example, 0 to -12 dB over 88200 samples
        ''' is 12 / 0.2 = 60 steps, so each step gets 1470 samples. When start and end are equal,
        ''' each step is one sample long, so SetFactors runs on every sample with a constant gain.
        ''' </summary>
        Public Sub SetVolumeChangeLength(ByVal TotalSamples As Integer)
            'Volume change set in dB changes
            'Total samples = total dB change / dBStep * samples per dB step
            'SamplesPerdB = Total Samples / (Total dB change / dB Step)
            If EnddB = StartdB Then SamplesPer_dBStep = 1 : Return

            ' Abs keeps the rate positive for falling ramps, and the Double result is converted to
            ' Integer on assignment.
            SamplesPer_dBStep = Math.Abs(TotalSamples / ((EnddB - StartdB) / Step_dBChange))
        End Sub
        ''' <summary>
        ''' Sets only the range and the position; SetFactors must run after this so that a factor is
        ''' loaded before processing.
        ''' </summary>
        Public Sub SetInitialValues(ByVal StartdB As Double, ByVal EnddB As Double)
            Me.StartdB = StartdB
            Me.EnddB = EnddB
            CurdB = StartdB
        End Sub
        ''' <summary>
        ''' The buffer is planar: left samples fill 0 to RequestedSamples-1 and right samples
        ''' follow, so both channels get the same factor at each index.
        ''' </summary>
        Public Sub ProcessStereoBuffer(ByVal Buffer() As Single, ByVal RequestedSamples As Integer)
            For I As Integer = 0 To RequestedSamples - 1
                ' When a step's samples are used up, the next step is loaded, and the factor
                ' restarts at that step's exact start gain so rounding in the increment does not
                ' build up.
                If CurStepI >= SamplesPer_dBStep Then
                    SetFactors()
                End If

                Buffer(I) *= CurFactor
                Buffer(I + RequestedSamples) *= CurFactor

                CurFactor += FactorStep
                CurStepI += 1
            Next
            ' Counts frames, not channel samples, and advances once per buffer.
            SamplesCounter = SamplesCounter + RequestedSamples
        End Sub
        ''' <summary>
        ''' Moves CurdB one step toward EnddB, sets up the linear interpolation for that step and
        ''' resets the step counter.
        ''' </summary>
        Public Sub SetFactors()
            Dim Factor As Double = 1
            Dim MinVal As Double = StartdB
            Dim MaxVal As Double = EnddB
            ' For falling ramps the step sign flips and the bounds swap so that MinVal stays below
            ' MaxVal; for example, 0 to -12 gives Factor -1, MinVal -12 and MaxVal 0.
            If EnddB < StartdB Then Factor = -1 : MaxVal = MinVal : MinVal = EnddB

            ' The hold transition in RequestData_Internal tests CurdB for exact equality with
            ' Reduction_dB, so the ramp has to finish on the bound passed here.
            Dim newdB As Double = Util.FixBound(CurdB + Step_dBChange * Factor, MinVal, MaxVal)

            Dim StartF As Double = dB_Functions.Get_Factor_from_dB(CurdB)
            Dim EndF As Double = dB_Functions.Get_Factor_from_dB(newdB)

            CurdB = newdB
            CurFactor = StartF
            StartFactor = StartF
            EndFactor = EndF

            ' Spreads the gain difference over one step, so the factor arrives at EndF just as the
            ' next step begins.
            FactorStep = (EndF - StartF) / SamplesPer_dBStep
            CurStepI = 0
        End Sub
    End Class
#Region "Public Commands Emulation"


    ''' <summary>
    ''' Debug run that ramps a constant signal of 1 from -16 dB to 0 dB over 44100 samples and
    ''' writes the left channel of each buffer to a raw file.
    ''' </summary>
    Public Sub dbg_TestVolumeClass()
        Dim FFF As New VolumeChangeClass
        FFF.SetInitialValues(-16, 0)
        FFF.SetVolumeChangeLength(44100)
        FFF.SetFactors()
        If IO.File.Exists("d:\temp\outmono.raw") Then IO.File.Delete("d:\temp\outmono.raw")
        Dim FNum As Integer = FreeFile()
        FileOpen(FNum, "d:\temp\outmono.raw", OpenMode.Binary, OpenAccess.Write)
        Dim Buf(wBufferSize * 2) As Single
        ' Runs for about one and a half times the ramp length, so the flat part after the ramp is
        ' recorded as well.
        For K As Integer = 0 To 44100 / wBufferSize * 1.5
            For I As Integer = 0 To Buf.GetUpperBound(0)
                Buf(I) = 1
            Next
            FFF.ProcessStereoBuffer(Buf, wBufferSize)

            ' Only the first wBufferSize values, which are the left channel, are copied.
            Dim TmpBuf(wBufferSize) As Single
            Array.Copy(Buf, TmpBuf, wBufferSize)
            FilePut(FNum, TmpBuf)
        Next
        FileClose(FNum)
    End Sub
    ''' <summary>
    ''' Fills the whole input buffer, both channels, with one value so the output shows only the
    ''' applied gain.
    ''' </summary>
    Private Sub dbg_FillCurBuffer(ByVal value As Single)
        For Kk As Integer = 0 To InputObj.Buffer.GetUpperBound(0)
            InputObj.Buffer(Kk) = value
        Next
    End Sub
    ''' <summary>
    ''' Converts dB to a linear value before storing it in the shared list under this owner and
    ''' instance; RequestData_Internal reads it back as dB.
    ''' </summary>
    Private Sub dbg_QuickSetAvg(ByVal Avg_dB As Double)
        Dim NewAvg As Double = dB_Functions.Get_Value_from_dB(Avg_dB)
        DuckInputList.SetAvg(Me.Owner_Hashcode, Me.GetHashCode(), 1, NewAvg, False)
    End Sub
    ''' <summary>
    ''' Debug run of the whole state machine: three seconds of constant input while the level
    ''' switches between -20 dB, below the -12 dB threshold, and 0 dB, above it. The left output
    ''' channel is written to a raw file.
    ''' </summary>
    Public Sub dbg_TestFullCurve()

        Dim outmonoFILE As String = "d:\temp\outmono-curve.raw"
        If IO.File.Exists(outmonoFILE) Then IO.File.Delete(outmonoFILE)
        Dim outmonoFILENum As Integer = FreeFile()
        FileOpen(outmonoFILENum, outmonoFILE, OpenMode.Binary, OpenAccess.Write)

        Program_SetDeNormalizedParameter(0, 500)  'Attack
        Program_SetDeNormalizedParameter(1, 100)  'Hold
        Program_SetDeNormalizedParameter(2, 1000)  'Release
        Program_SetDeNormalizedParameter(3, -12)  'Threshold
        Program_SetDeNormalizedParameter(4, -16)  'Reduction
        Program_SetDeNormalizedParameter(5, 1) 'DuckChannel

        Dim t As Integer = 0
        ' The number of buffers in three seconds; for example, 44100 * 3 / 512 = 258.4, which
        ' rounds to 258.
        Dim tEnd As Integer = CInt(wSampleRate * 3 / wBufferSize)
        Do

            dbg_FillCurBuffer(1)


            Dim tms As Double = (t * wBufferSize) / wSampleRate
            tms = tms * 1000
            ' The ranges share their end points, and Select Case takes the first match, so exactly
            ' 200 ms still gets -20 dB.
            Select Case tms
                Case 0 To 200
                    dbg_QuickSetAvg(-20)
                Case 200 To 1000
                    dbg_QuickSetAvg(0)
                Case 1000 To 1600
                    dbg_QuickSetAvg(-20)
                Case 1600 To 1800
                    dbg_QuickSetAvg(0)
                Case 1800 To 3000
                    dbg_QuickSetAvg(-20)
            End Select

            RequestData_Internal(t * wBufferSize, wBufferSize)

            Dim TmpBuf(wBufferSize) As Single
            Array.Copy(Buffer, TmpBuf, wBufferSize)
            FilePut(outmonoFILENum, TmpBuf)
            t += 1
        Loop While t < tEnd
        Beep()
        FileClose(outmonoFILENum)

    End Sub


#End Region
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)


        EffectType = VST_FX_Type.Duck

        ' A rate is needed before the parameter calls below, because UpdateParamsToEffectFormat
        ' does nothing while the rate is 0.
        If wSampleRate = 0 Then wSampleRate = 44100
        InternalEffect = True
        Me.MidiClock = MidiClock


        ObjectID = AE.IDCounter
        Info = New VST_INFO_Class With {
            .CanDO_midiProgramNames = False,
            .CanDO_receiveVstEvents = False,
            .CanDO_receiveVstMidiEvent = False,
            .CanReplacingProcess = True,
            .dllPath = "gf:AutoDuck",
            .effectName = "AutoDuck",
            .effectVersion = 1,
            .effectWrittenForVstVersion = 2400,
            .HasEditor = True,
            .editorWidth = 350,
            .editorHeight = 180,
            .HasTail = False,
            .isInstrument = False,
            .numInputs = 2,
            .numOutputs = 2,
            .numParams = ParamNames.Count,
            .numPrograms = 0,
            .productName = "Northwind Auto Duck",
            .vendorName = "Northwind Audio",
            .usesProgramChunks = False
            }
        DisplayName = Info.effectName

        ' Slots 1 to 3 match the non-waiting state values; they must exist before the parameter
        ' calls below, which reach UpdateParamsToEffectFormat through Program_SetParameter.
        For I As Integer = 1 To 3
            VolumeChangeObj(I) = New VolumeChangeClass
        Next


        ' Each call normalizes an initial real value, stores it and rebuilds the ramps.
        Program_SetDeNormalizedParameter(0, InitialValues(0))
        Program_SetDeNormalizedParameter(1, InitialValues(1))
        Program_SetDeNormalizedParameter(2, InitialValues(2))
        Program_SetDeNormalizedParameter(3, InitialValues(3))
        Program_SetDeNormalizedParameter(4, InitialValues(4))
        Program_SetDeNormalizedParameter(5, InitialValues(5))

    End Sub
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate
        ' Makes room for both planar channels of a buffer, and reserves two channels even when
        ' there are fewer outputs.
        Dim RequiredBufferSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then RequiredBufferSize = BufferSize_Samples * 2
        ReDim Buffer(RequiredBufferSize)

        ' The upstream inputs are initialized only when this effect pulls its own data and the
        ' caller or the flag asks for it; any failure stops Init with an error text.
        If workMode = workMode_Enum.RequestData AndAlso (InitNextChildObj Or InitializeInputs) Then
            If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting InputObj" : Return False
            End If

            If Not SideChainInput Is Nothing AndAlso SideChainInput.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                ErrorString = "Error starting SideChainInput" : Return False
            End If
        End If

        ' Recomputes the sample lengths, because the engine rate may differ from the one used in
        ' the constructor.
        UpdateParamsToEffectFormat()

        Return True
    End Function
    ''' <summary>
    ''' Resets the state machine and the meters; each ramp's position is set again when its state is
    ''' entered.
    ''' </summary>
    Public Overrides Function Start() As Boolean

        CurState = StateEnum.Wait
        wCurReduction_dB = 0
        wCurAvg_dB = -60
        Started = True

        Return True
    End Function

#Region "Private stuff"
    Private Attack_LengthSamples As Integer
    Private Hold_LengthSamples As Integer
    Private Release_LengthSamples As Integer
    Private Threshold_dB As Double
    Private Reduction_dB As Double
    Private DuckChannel As Integer = 1
    Private HoldOnlyWhenMaxIsReached As Boolean = True
    Private VolumeChangeObj(3) As VolumeChangeClass
    Private CurState As StateEnum = StateEnum.Wait

#End Region

    ''' <summary>
    ''' For each buffer this pulls the input, picks the state from the shared level, copies input to
    ''' output and applies the active ramp. States change only at buffer boundaries, so the hold and
    ''' release times are rounded up to whole buffers.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If workMode = VSTFx.workMode_Enum.RequestData AndAlso InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then
            Return DataFlow_ParentClass.RequestDataResult.False
        End If

        ' Bypass passes the input through unchanged and leaves the state and the meters as they
        ' are.
        If wByPass Then
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        Dim AvgValue As Double = DuckInputList.GetAVG_dB(Owner_Hashcode, DuckChannel)
        wCurAvg_dB = AvgValue
        ' Above the threshold the attack starts or continues; a state that is already Decreasing
        ' keeps its ramp position.
        If AvgValue > Threshold_dB Then
            If CurState <> StateEnum.Decreasing Then
                ' Starting from the current state's attenuation avoids a jump: a release cut short
                ' at -5 dB resumes the attack at -5 dB, while from Wait the attack starts at 0 dB.
                If CurState <> StateEnum.Wait Then VolumeChangeObj(StateEnum.Decreasing).CurdB = VolumeChangeObj(CurState).CurdB _
                Else VolumeChangeObj(StateEnum.Decreasing).CurdB = 0
                VolumeChangeObj(StateEnum.Decreasing).SetFactors()
                VolumeChangeObj(StateEnum.Decreasing).SamplesCounter = 0
                CurState = StateEnum.Decreasing
            End If
        ElseIf CurState <> StateEnum.Wait Then
            ' Below the threshold with a ramp active, AddNewState stays True only when the cycle
            ' has to move on to Releasing.
            Dim AddNewState As Boolean = True
            ' Hold begins when the attack has reached the full reduction, or at once when
            ' HoldOnlyWhenMaxIsReached is off; an attack cut short before that point goes straight
            ' to release from its current level.
            If CurState = StateEnum.Decreasing AndAlso (VolumeChangeObj(StateEnum.Decreasing).CurdB = Reduction_dB Or HoldOnlyWhenMaxIsReached = False) Then
                VolumeChangeObj(StateEnum.Hold).CurdB = VolumeChangeObj(StateEnum.Decreasing).CurdB
                VolumeChangeObj(StateEnum.Hold).SetFactors()
                VolumeChangeObj(StateEnum.Hold).SamplesCounter = 0
                AddNewState = False
                CurState = StateEnum.Hold
            ElseIf CurState = StateEnum.Hold Then
                ' Hold lasts while its counter is below the hold length; after that, AddNewState
                ' moves the cycle on to Releasing.
                If VolumeChangeObj(StateEnum.Hold).SamplesCounter < Hold_LengthSamples Then
                    AddNewState = False
                End If
            ElseIf CurState = StateEnum.Releasing Then
                ' The release ends by sample count, not when it reaches 0 dB, and the buffer in
                ' which the count is reached already passes through unprocessed in Wait.
                If VolumeChangeObj(StateEnum.Releasing).SamplesCounter >= Release_LengthSamples Then
                    CurState = StateEnum.Wait
                End If
                AddNewState = False

            End If


            ' The release starts from the level of the state being left, which is either a
            ' cut-short attack or the hold.
            If AddNewState Then
                VolumeChangeObj(StateEnum.Releasing).CurdB = VolumeChangeObj(CurState).CurdB
                VolumeChangeObj(StateEnum.Releasing).SetFactors()
                VolumeChangeObj(StateEnum.Releasing).SamplesCounter = 0
                CurState = StateEnum.Releasing
            End If

        End If
        ' The output starts as a copy of the input, and the ramp then scales it in place.
        Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)

        ' Wait leaves the copy unchanged; every other state applies its ramp and reports that
        ' ramp's current dB.
        Select Case CurState
            Case StateEnum.Wait
                wCurReduction_dB = 0
            Case Else
                VolumeChangeObj(CurState).ProcessStereoBuffer(Buffer, RequestedSamples)
                wCurReduction_dB = VolumeChangeObj(CurState).CurdB
        End Select

        Return DataFlow_ParentClass.RequestDataResult.Valid
    End Function


#Region "Editor stuff"
    ''' <summary>
    ''' The editor form is kept here so that Free can close it.
    ''' </summary>
    Dim frmAutoDuckOBJ As frmAutoDuck

    ''' <summary>
    ''' Creates the editor form once, shows it if hidden and brings it to the front; the controls
    ''' are refreshed only when the form is first created.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As IWin32Window, ByVal OwnerForm As Form)
        Dim UpdateGUI As Boolean = False

        If wEditorForm Is Nothing Then

            frmAutoDuckOBJ = New frmAutoDuck
            wEditorForm = frmAutoDuckOBJ


            wEditorForm.VST = Me
            frmAutoDuckOBJ.VSTAutoDuck = Me


            wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            If Info.HasEditor Then
                ' The client area is the editor size plus the toolstrip, so the editor panel keeps
                ' its full height.
                wEditorForm.ClientSize = New Size(Info.editorWidth, Info.editorHeight + wEditorForm.ToolStrip1.Height)
            Else
                wEditorForm.CreateGUI(Me)
            End If

            If Not OwnerForm Is Nothing Then
                ' Centers the editor over the owner form.
                wEditorForm.Left = OwnerForm.Left + OwnerForm.Width / 2 - wEditorForm.Width / 2
                wEditorForm.Top = OwnerForm.Top + OwnerForm.Height / 2 - wEditorForm.Height / 2
            End If

            wEditorForm.Text = DisplayName

            If Bypass Then wEditorForm.btnBypass.Checked = True

            UpdateGUI = True
        End If

        If wEditorForm.Visible = False Then

            If Not Owner Is Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If

        End If

        wEditorForm.BringToFront()

        If UpdateGUI Then UpdateControls()
    End Sub


    ''' <summary>
    ''' Every parameter change rebuilds all derived values, whatever the index.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        UpdateParamsToEffectFormat()

    End Sub


#End Region


    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' A temporary release keeps the editor, while a full release closes it and drops the
    ''' reference.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If TemporaryRelease = False Then
            If frmAutoDuckOBJ IsNot Nothing Then frmAutoDuckOBJ.Close()
            frmAutoDuckOBJ = Nothing
        End If
        Return True


    End Function

    ''' <summary>
    ''' Resets only the meters and the started flag; Start resets the state machine.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        wCurReduction_dB = 0
        wCurAvg_dB = -60

        Started = False

        Return True
    End Function






    ''' <summary>
    ''' Converts the stored parameters into dB values, sample lengths and ramp settings while
    ''' holding SyncLockOBJ.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat()
        ' Without a rate the sample lengths would be zero, so nothing changes until a rate is set.
        If wSampleRate = 0 Then Return
        SyncLock SyncLockOBJ
            Reduction_dB = Me.Program_GetDeNormalizedParamValue(4)
            Threshold_dB = Me.Program_GetDeNormalizedParamValue(3)


            DuckChannel = Me.Program_GetDeNormalizedParamValue(5)

            Dim dbg_Time As Double

            'ms
            dbg_Time = Me.Program_GetDeNormalizedParamValue(0) / 1000
            ' Milliseconds become seconds above and samples here; for example, 2000 ms at 44100 Hz
            ' gives 88200 samples.
            Attack_LengthSamples = wSampleRate * dbg_Time
            With VolumeChangeObj(StateEnum.Decreasing)
                .StartdB = 0
                .EnddB = Reduction_dB
                .SetVolumeChangeLength(Attack_LengthSamples)
            End With

            dbg_Time = Me.Program_GetDeNormalizedParamValue(1) / 1000
            Hold_LengthSamples = wSampleRate * dbg_Time
            ' Hold stays flat at the reduction, and its equal ends give one sample per step.
            With VolumeChangeObj(StateEnum.Hold)
                .StartdB = Reduction_dB
                .EnddB = .StartdB
                .SetVolumeChangeLength(Hold_LengthSamples)
            End With

            dbg_Time = Me.Program_GetDeNormalizedParamValue(2) / 1000
            Release_LengthSamples = wSampleRate * dbg_Time
            ' Release climbs from the reduction back to 0 dB over the release length.
            With VolumeChangeObj(StateEnum.Releasing)
                .StartdB = Reduction_dB
                .EnddB = 0
                .SetVolumeChangeLength(Release_LengthSamples)
            End With
        End SyncLock
    End Sub




#Region "VST Low level Emulation"

    ''' <summary>
    ''' Real-unit defaults in parameter order: attack, hold and release in ms, threshold and
    ''' reduction in dB, then the duck channel. MinValues and MaxValues give each parameter's range
    ''' for normalization.
    ''' </summary>
    Public Shared InitialValues() As Single = {2000, 1000, 3000, -16, -12, 1}
    Public Shared MinValues() As Single = {100, 100, 500, -3, -3, 1}
    Public Shared MaxValues() As Single = {3000, 3000, 6000, -36, -24, 100}

    Private ParamNames() As String = {"Attack", "Hold", "Release", "Threshold", "Reduction", "Autoduck channel"}
    Private ParamLabels() As String = {"ms", "ms", "ms", "dB", "dB", ""}
    ''' <summary>
    ''' Holds the normalized values; this bound gives one more slot than there are parameters.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single

    Private CurProgramIndex As Integer = 0
    Private ProgramNames() As String = {"Default"}

    Public Event evUpdateControls()


    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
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
    ''' Stores a normalized value, rebuilds the derived settings and notifies the editor.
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
        ' The event is raised only when the effect has an editor to listen for it.
        If Info.HasEditor = False Then Return
        RaiseEvent evUpdateControls()

    End Sub

    ''' <summary>
    ''' Takes a value in real units and normalizes it by the parameter's range before storing it.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Program_SetParameter(Index, AudioEngine.FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub
    ''' <summary>
    ''' Turns the stored normalized value back into real units using the same range.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return AudioEngine.FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property

#End Region

End Class
End Namespace
