Namespace DrateRix
Public Class FxReverb
    Inherits VSTFx

    ''' <summary>
    ''' The constructor applies these values. They must lie inside MinValues and MaxValues: 1-3 s,
    ''' 0-30 ms and 0-1.
    ''' </summary>
    Private Const Initial_DecayTimeSecs As Double = 1.5
    Private Const Initial_Mix As Double = 0.1
    Private Const Initial_FirstReflectionMS As Double = 10

    '*** UI->Control params
    Public DecayTimeSecs As Double = 4.0
    Public FirstReflectionMS As Double
    Public Mix As Double
    '*** Left Delay - The delay is only on the left and it is here
    '*** to give a mono reverb a little bit more of a stereo effect
    '*** This is the most simple way to acomplish something like it.
    Public LeftDelaySecs As Double = 0.02

    '*** Create Reverb Buffer (Size = DecayTimeSecs in samples worst case scenario)
    Private ReverbBufferL(0) As Single
    Private ReverbBufferR(0) As Single
    '*** -3 dB 2nd and 3rd ve. buffers
    Private ReverbBufferL2nd(0) As Single
    Private ReverbBufferR2nd(0) As Single
    Private ReverbBufferL3rd(0) As Single
    Private ReverbBufferR3rd(0) As Single
    '*** Maximum Delays
    Private MaxDelays As Integer = 24
    ''' <summary>
    ''' Field initializers run in declaration order, so MaxDelays must stay above these arrays. Each
    ''' array holds MaxDelays + 1 = 25 entries, 0 to 24.
    ''' </summary>
    Private DelayPosition(MaxDelays) As Integer
    Private DelayAttenuationFactor(MaxDelays) As Double
    Private leftDelaySamplesOffset(MaxDelays) As Integer
    Private DelayTimeMS() As Double = {0}
    '*** UI
    Private frmReverbOBJ As frmReverb
    '*** Write index
    Private ReverbBufferWriteI As Integer
    Private ReverbBufferWriteIRight As Integer
    Private ReverbBufferWriteILeft As Integer
    '*** The decay time sometimes changes in runtime
    '*** This determines a full ReverbBuffer realocation.
    Private prevDecayTimeSecs As Double
    '*** Engine running flag (set by Start and Stop)
    Private running As Boolean
    '*** Ultra-fast way to issue modulo(x;bufferSize) using AND (&)
    '*** operator that is SIGNIFICANTLY faster
    Private IndexMask As Integer
    '*** Support variables
    Private leftDelaySamples As Integer
    '*** Filter Variables
    Private Gain As Double
    Private Freq As Double
    Private Q As Double
    Private b0 As Double
    Private b1 As Double
    Private b2 As Double
    Private a0 As Double
    Private a1 As Double
    Private a2 As Double
    Private Lxmem1 As Double
    Private Lxmem2 As Double
    Private Lymem1 As Double
    Private Lymem2 As Double
    Private Rxmem1 As Double
    Private Rxmem2 As Double
    Private Rymem1 As Double
    Private Rymem2 As Double
    '*** 500HZ Filter Vars
    Private b_b0 As Double
    Private b_b1 As Double
    Private b_b2 As Double
    Private b_a0 As Double
    Private b_a1 As Double
    Private b_a2 As Double
    Private b_Lxmem1 As Double
    Private b_Lxmem2 As Double
    Private b_Lymem1 As Double
    Private b_Lymem2 As Double
    Private b_Rxmem1 As Double
    Private b_Rxmem2 As Double
    Private b_Rymem1 As Double
    Private b_Rymem2 As Double


    ''' <summary>
    ''' Field initializers, including the delay arrays and ParamNames, have run before this body.
    ''' Each parameter call below also runs UpdateParamsToEffectFormat, so the tables and buffers
    ''' exist before Init.
    ''' </summary>
    Public Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        '*** Effect identification
        Me.EffectType = VSTFx.VST_FX_Type.Reverb
        Me.wSampleRate = SampleRate
        Me.InternalEffect = True
        Me.MidiClock = MidiClock
        Me.ObjectID = AE.IDCounter

        '*** Plugin info
        Me.Info = New VSTFx.VST_INFO_Class
        Me.Info.CanDO_midiProgramNames = False
        Me.Info.CanDO_receiveVstEvents = False
        Me.Info.CanDO_receiveVstMidiEvent = False
        Me.Info.CanReplacingProcess = True
        Me.Info.dllPath = "gf:reverb"
        Me.Info.effectName = "Reverb"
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
        Me.Info.productName = "Northwind Reverb"
        Me.Info.vendorName = "Northwind Software"
        Me.Info.usesProgramChunks = False
        Me.DisplayName = Me.Info.effectName

        '*** Load the initial Delay time and set the attenuation factor
        '*** (To maybe facilitate the computations when dCoef is not zero)
        Dim curAttFactor As Double = -3
        ' The first tap is -3 dB and each later tap is 60/23, about 2.61 dB, quieter, ending near
        ' -65.6 dB at tap 24. 2^(dB/6) counts 6 dB as a factor of two, so -3 dB gives 0.707.
        Dim curAtt_dCoef As Double = -60 / (MaxDelays - 1)
        Dim i As Integer
        For i = 0 To MaxDelays
            DelayAttenuationFactor(i) = 2 ^ (curAttFactor / 6)
            curAttFactor += curAtt_dCoef
        Next

        '*** Set Vars and leave
        Me.Program_SetDeNormalizedParameter(0, Initial_DecayTimeSecs)
        Me.Program_SetDeNormalizedParameter(1, Initial_FirstReflectionMS)
        Me.Program_SetDeNormalizedParameter(2, Initial_Mix)

    End Sub

    ''' <summary>
    ''' The editor form is created once and reused. Later calls only show it and bring it to the
    ''' front.
    ''' </summary>
    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        Dim IsFirstOpen As Boolean = False
        If Me.wEditorForm Is Nothing Then
            '*** Create the UI
            Me.frmReverbOBJ = New frmReverb
            Me.wEditorForm = Me.frmReverbOBJ
            Me.wEditorForm.VST = Me
            Me.frmReverbOBJ.VSTReverb = Me

            Me.wEditorForm.FormBorderStyle = FormBorderStyle.FixedSingle
            Me.wEditorForm.MaximizeBox = False

            If Me.Info.HasEditor = True Then
                '***Do nothing, the newly loaded UI will provide the
                '***editor. All this is done in LoadVST() already.
            Else
                Me.wEditorForm = New frmVSTHolder
                Me.wEditorForm.VST = Me
                Me.wEditorForm.CreateGUI(Me)
            End If
            If OwnerForm IsNot Nothing Then
                Me.wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (Me.wEditorForm.Width / 2)
                Me.wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (Me.wEditorForm.Height / 2)
            End If
            Me.wEditorForm.Text = Me.DisplayName

            '*** Bypass
            If Me.Bypass = True Then
                Me.wEditorForm.btnBypass.Checked = True
            End If

            IsFirstOpen = True
        End If

        '*** Show the UI
        If Me.wEditorForm.Visible = False Then
            If Owner IsNot Nothing Then
                Me.wEditorForm.Show(Owner)
            Else
                Me.wEditorForm.Show()
            End If
        End If

        Me.wEditorForm.BringToFront()

        '*** Update all UI controls
        If IsFirstOpen = True Then
            ' This runs after Show, so the form's Load has already set Loaded and the knobs accept
            ' the values.
            Me.UpdateControls()
        End If

    End Sub

    ''' <summary>
    ''' Decay time and first reflection move the taps, so they ask for the write index to restart at
    ''' 0. Mix alone does not.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)
        Dim ResetReadIndexes As Boolean = False

        '*** Update the changed variable depending on the changed param
        Select Case Index
            Case 0, 1
                ResetReadIndexes = True

        End Select

        '*** Update real variables and recalculate needed params
        UpdateParamsToEffectFormat(ResetReadIndexes)

    End Sub

    Private Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
        SyncLock Me.SyncLockOBJ
            '*** Update real variables
            Me.DecayTimeSecs = Program_GetDeNormalizedParamValue(0)
            Me.FirstReflectionMS = Program_GetDeNormalizedParamValue(1)
            Me.Mix = Program_GetDeNormalizedParamValue(2)

            '*** Prepare some variables
            leftDelaySamples = Me.LeftDelaySecs * wSampleRate

            '*** Resize buffer and set the write position to zero (if needed)
            Dim firstReflectionSamples As Integer = Me.FirstReflectionMS / 1000 * wSampleRate
            Dim minDecayTimeSamples As Double = Me.DecayTimeSecs / MaxDelays
            Dim decayTimeMSCoef As Double
            Dim totalDelayLines As Integer
            Dim decayTimeMS_Denom As Double
            Dim prevBufferSize As Integer
            Dim lastDelayTimeMS As Double
            Dim lastDelaySamples As Integer
            Dim i As Integer
            Dim highestDelaySamples As Integer
            Dim newBufferSize As Integer
            Dim shiftBits As Integer

            '*** Fill delayTimeMS() list. Makes for larger intervals
            '*** between loong delays.
            decayTimeMSCoef = 0
            ' 24 + 24^2 = 600, so tap i sits at (i + i^2)/600 of the decay time. With 1.5 s, tap 1
            ' is 5 ms, tap 2 is 15 ms and tap 24 is 1500 ms, so the gaps widen with i.
            totalDelayLines = Me.MaxDelays + (Me.MaxDelays ^ 2)
            decayTimeMS_Denom = (Me.DecayTimeSecs * 1000) / totalDelayLines
            ReDim Me.DelayTimeMS(Me.MaxDelays)
            For i = 0 To Me.MaxDelays
                Me.DelayTimeMS(i) = (i + i ^ 2) * decayTimeMS_Denom
                ' Tap positions are measured from write index 0, so they only match the buffer
                ' contents once ReverbBufferWriteI is also 0.
                Me.DelayPosition(i) = firstReflectionSamples + Me.DelayTimeMS(i) / 1000 * wSampleRate
                ' Rnd() is in [0,1), so each tap's right offset lies between leftDelaySamples and
                ' 1.3 times it. At 44100 Hz that is 882 to about 1146 samples, and new offsets are
                ' drawn on every call.
                Me.leftDelaySamplesOffset(i) = leftDelaySamples + Rnd() * (leftDelaySamples * 0.30)
            Next
            ' For tap 24 the factor is (24 + 576)/600 = 1, so lastDelaySamples equals
            ' DecayTimeSecs * wSampleRate.
            lastDelayTimeMS = Me.DelayTimeMS(Me.MaxDelays) / 1000
            lastDelaySamples = lastDelayTimeMS * wSampleRate

            '*** Calculate the total buffer size that is nedded
            highestDelaySamples = Me.DecayTimeSecs * wSampleRate + leftDelaySamples + firstReflectionSamples + lastDelaySamples - 1
            ' Free sets ReverbBufferL to Nothing, and the -1 then forces a fresh allocation.
            If ReverbBufferL Is Nothing = True Then
                prevBufferSize = -1
            Else
                prevBufferSize = ReverbBufferL.GetUpperBound(0)
            End If
            ' Reallocation gives six zero-filled buffers, which drops any tail, and it forces the
            ' write index back to 0 to match the new tap positions.
            If ResetReadIndexes OrElse highestDelaySamples > prevBufferSize Then
                '*** If we need more than the available buffer then resize it
                '*** Calculate the bit needed so that AND (&) operations
                '*** can be done to rapidly find module of read IO Indexes
                shiftBits = Math.Log(highestDelaySamples, 2) + 1
                newBufferSize = (2 ^ shiftBits) - 1 '*** -1 Just in case values exceed by a lot

                '*** Resize the actual buffers
                ReDim ReverbBufferL(newBufferSize)
                ReDim ReverbBufferR(newBufferSize)
                ReDim ReverbBufferL2nd(newBufferSize)
                ReDim ReverbBufferR2nd(newBufferSize)
                ReDim ReverbBufferL3rd(newBufferSize)
                ReDim ReverbBufferR3rd(newBufferSize)
                '*** Find the final mask for the modulo effect that will be used
                '*** instead of plain modulus
                Me.IndexMask = newBufferSize
                ResetReadIndexes = True
            End If

            '*** Reset values
            If ResetReadIndexes = True Then
                ReverbBufferWriteI = 0
            Else
                ' Mix alone keeps the tail: the taps set above from index 0 move to the write index.
                For i = 0 To Me.MaxDelays
                    Me.DelayPosition(i) = (Me.DelayPosition(i) + ReverbBufferWriteI) And Me.IndexMask
                Next
            End If

        End SyncLock
    End Sub


    ''' <summary>
    ''' Buffers are planar: the left channel is at 0 to RequestedSamples - 1 and the right channel
    ''' follows at v + RequestedSamples. Both Buffer and InputObj.Buffer must hold at least 2 *
    ''' RequestedSamples.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        '*** Request Data from our source
        If Me.workMode = workMode_Enum.RequestData Then
            ' In RequestData mode the input is pulled first. Any result other than Valid ends the
            ' block with False and leaves Buffer untouched.
            If Me.InputObj.RequestData(SampleNumber, RequestedSamples) <> RequestDataResult.Valid Then Return RequestDataResult.False
        End If

        '*** If bypass then pass the buffer unaltered
        If wByPass = True Then
            ' Bypass writes nothing to the reverb buffers or filters, so the stored tail is still
            ' there when processing resumes.
            Array.Copy(Me.InputObj.Buffer, Me.Buffer, (RequestedSamples * TotalChannels))
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        '*** Set Variables
        Dim Mix As Double = Me.Mix
        Dim antiMix As Double = 1 - Me.Mix


        '*** Determine the delay lines used by each of the three levels
        '*** of the reverb. Each level reads its own buffers.
        Dim bufferEnd_1st As Integer = Me.MaxDelays \ 3
        Dim bufferStart_2nd As Integer = bufferEnd_1st + 1
        Dim bufferStart_3rd As Integer = bufferEnd_1st + (Me.MaxDelays \ 3)
        Dim bufferEnd_2nd As Integer = bufferStart_3rd - 1
        Dim bufferEnd_3rd As Integer = Me.MaxDelays

        Dim v As Integer
        Dim iOutR As Integer
        Dim leftL1st As Single
        Dim rightL1st As Single
        Dim left1stOut As Single
        Dim right1stOut As Single
        Dim j As Integer
        Dim bufferPosR As Integer
        Dim bufferPosL As Integer
        Dim LeftOutF As Double
        Dim rightOutF As Double
        Dim leftOut As Single
        Dim rightOut As Single
        Dim bufferPosR_2nd As Integer
        Dim bufferPosL_2nd As Integer
        Dim bufferPosR_3rd As Integer
        Dim bufferPosL_3rd As Integer

        Dim InputBuffer As DataFlow_ParentClass = Me.InputObj
        Const Mid As Integer = 0

        '*** Do the work
        For v = Mid To RequestedSamples - 1
            '*** Delay and add for all levels
            iOutR = v + RequestedSamples
            '*** Store the incomming sample in our reverbBuffer
            ReverbBufferL(ReverbBufferWriteI) = InputBuffer.Buffer(v)
            ReverbBufferR(ReverbBufferWriteI) = InputBuffer.Buffer(iOutR)

            '*** Reset the output samples
            Buffer(v) = 0
            Buffer(iOutR) = 0

            '******************************************************************
            '*** First level
            '*** Loop to process all the select buffers from start till end
            '*** The gap between Start End End represents the sum of
            '*** delay times (in samples) of all the delays above them in
            '*** the loop.
            leftL1st = 0
            rightL1st = 0
            For j = 0 To bufferEnd_1st
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer
                bufferPosL = Me.DelayPosition(j)
                '*** Add the sample to the left part of the sample
                leftL1st += Me.ReverbBufferL(bufferPosL) * Me.DelayAttenuationFactor(j)

                '*** We need to read the samples for the RIGHT channel
                '*** as well so the routing tables are unchanged.
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer.
                bufferPosR = bufferPosL + Me.leftDelaySamplesOffset(j) And Me.IndexMask
                '*** Add the sample to the right part of the sample
                rightL1st += Me.ReverbBufferR(bufferPosR) * Me.DelayAttenuationFactor(j)

                '*** The new position will actually be localpos - 1 (containing
                '*** the information that was previously processed as East for the current
                '*** iteration)
                Me.DelayPosition(j) = (bufferPosL - 1) And Me.IndexMask
                '*** Done here for L and R. IF LP and HP were used as well
                '*** they would be processed now to save speed.
            Next
            left1stOut = leftL1st
            right1stOut = rightL1st
            '***
            '***
            '*** Second level
            '*** Write the first level samples on the second level of the
            '*** reverb effect
            ReverbBufferL2nd(ReverbBufferWriteI) = leftL1st
            ReverbBufferR2nd(ReverbBufferWriteI) = rightL1st
            '*** Actually read the contributions from the second level as well
            leftL1st = 0
            rightL1st = 0
            For j = bufferStart_2nd To bufferEnd_2nd
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer
                bufferPosL_2nd = Me.DelayPosition(j)
                '*** Add the sample to the left part of the sample
                leftL1st += Me.ReverbBufferL2nd(bufferPosL_2nd) * Me.DelayAttenuationFactor(j)

                '*** We need to read the samples for the RIGHT channel
                '*** as well so the routing tables are unchanged.
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer.
                bufferPosR_2nd = bufferPosL_2nd + Me.leftDelaySamplesOffset(j) And Me.IndexMask
                '*** Add the sample to the right part of the sample
                rightL1st += Me.ReverbBufferR2nd(bufferPosR_2nd) * Me.DelayAttenuationFactor(j)

                '*** The new position will actually be localpos - 1 (containing
                '*** the information that was previously processed as East for the current
                '*** iteration)
                Me.DelayPosition(j) = (bufferPosL_2nd - 1) And Me.IndexMask
                '*** Done here for L and R. IF LP and HP were used as well
                '*** they would be processed now to save speed.
            Next

            '*************************
            '*** CORE FILTERING
            LeftOutF = b0 * leftL1st + b1 * Lxmem1 + b2 * Lxmem2 - a1 * Lymem1 - a2 * Lymem2
            Lxmem2 = Lxmem1
            Lxmem1 = leftL1st
            Lymem2 = Lymem1
            Lymem1 = LeftOutF

            rightOutF = b0 * rightL1st + b1 * Rxmem1 + b2 * Rxmem2 - a1 * Rymem1 - a2 * Rymem2
            Rxmem2 = Rxmem1
            Rxmem1 = rightL1st
            Rymem2 = Rymem1
            Rymem1 = rightOutF
            leftOut = LeftOutF
            rightOut = rightOutF

            ' Add the filtered output and the first level output
            ReverbBufferL3rd(ReverbBufferWriteI) = leftOut + left1stOut
            ReverbBufferR3rd(ReverbBufferWriteI) = rightOut + right1stOut

            '*** Actually read the contributions from the third level as well
            leftL1st = 0
            rightL1st = 0
            For j = bufferStart_3rd To bufferEnd_3rd
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer
                bufferPosL_3rd = Me.DelayPosition(j)
                '*** Add the sample to the left part of the sample
                leftL1st += Me.ReverbBufferL3rd(bufferPosL_3rd) * Me.DelayAttenuationFactor(j)

                '*** We need to read the samples for the RIGHT channel
                '*** as well so the routing tables are unchanged.
                '*** Calculate the position from which the sample will be
                '*** read from in the buffer.
                bufferPosR_3rd = bufferPosL_3rd + Me.leftDelaySamplesOffset(j) And Me.IndexMask
                '*** Add the sample to the right part of the sample
                rightL1st += Me.ReverbBufferR3rd(bufferPosR_3rd) * Me.DelayAttenuationFactor(j)

                '*** The new position will actually be localpos - 1 (containing
                '*** the information that was previously processed as East for the current
                '*** iteration)
                Me.DelayPosition(j) = (bufferPosL_3rd - 1) And Me.IndexMask
                '*** Done here for L and R. IF LP and HP were used as well
                '*** they would be processed now to save speed.
            Next
            '*************************
            '*** CORE FILTERING - 500HZ
            LeftOutF = b_b0 * leftL1st + b_b1 * b_Lxmem1 + b_b2 * b_Lxmem2 - b_a1 * b_Lymem1 - b_a2 * b_Lymem2
            b_Lxmem2 = b_Lxmem1
            b_Lxmem1 = leftL1st
            b_Lymem2 = b_Lymem1
            b_Lymem1 = LeftOutF

            rightOutF = b_b0 * rightL1st + b_b1 * b_Rxmem1 + b_b2 * b_Rxmem2 - b_a1 * b_Rymem1 - b_a2 * b_Rymem2
            b_Rxmem2 = b_Rxmem1
            b_Rxmem1 = rightL1st
            b_Rymem2 = b_Rymem1
            b_Rymem1 = rightOutF

            Dim leftLowpass_2 As Single = CSng(LeftOutF)
            Dim rightLowpass_2 As Single = CSng(rightOutF)

            ' The wet signal is level 1 plus filtered level 2 plus level 3 filtered at 500 Hz.
            LeftOutF = left1stOut + leftOut + leftLowpass_2
            rightOutF = right1stOut + rightOut + rightLowpass_2

            ' Step the write index backwards
            ReverbBufferWriteI = (ReverbBufferWriteI - 1) And Me.IndexMask

            '*** Apply the mix values
            Buffer(v) = LeftOutF * Mix + InputBuffer.Buffer(v) * antiMix
            Buffer(iOutR) = rightOutF * Mix + InputBuffer.Buffer(iOutR) * antiMix
        Next
        InputBuffer = Nothing


        Return RequestDataResult.Valid
    End Function


    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        '*** This is an INTERNAL reverb vst so nothing to do here
        Return True

    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        '*** Resize the VST AudioBuffer
        Me.wBufferSize = BufferSize_Samples
        ' wSampleRate must be set before SetupHighCut and UpdateParamsToEffectFormat, since both
        ' derive values from it.
        Me.wSampleRate = EngineSampleRate

        Dim AudioBufferTotalSamples As Integer = (BufferSize_Samples * Info.numOutputs)
        ' Two channels are always reserved, because processing writes the right channel at v +
        ' RequestedSamples.
        If Me.Info.numOutputs < 2 Then
            AudioBufferTotalSamples = (BufferSize_Samples * 2)
        End If
        ReDim Me.Buffer(AudioBufferTotalSamples)


        '*** Initialize our Source object
        If Me.workMode = workMode_Enum.RequestData Then
            If InitNextChildObj Or Me.InitializeInputs Then
                If Me.InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    Me.ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        '*** Setup the Lowpass filter
        SetupHighCut()


        '*** Setup internal params
        UpdateParamsToEffectFormat(True)

        '*** Everything OK and loaded
        Return True

    End Function

    ''' <summary>
    ''' Sets up two second-order low-pass filters with Q = 1: 1000 Hz for level 2 and 500 Hz for
    ''' level 3. Until this runs, all coefficients are 0 and both filtered paths output silence.
    ''' </summary>
    Public Sub SetupHighCut()
        Dim Freq As Double = 1000
        Dim Q As Double = 1

        Dim K As Double = (2 * Math.PI * Freq) / Me.wSampleRate
        Dim KCos As Double = Math.Cos(K)
        Dim KSin As Double = Math.Sin(K)
        Dim alpha As Double = Math.Sin(K) / (2 * Q)

        ' b0 + b1 + b2 = 2(1 - cos K) = a0 + a1 + a2, so DC passes at unity gain.
        b0 = (1 - KCos) / 2
        b1 = 1 - KCos
        b2 = (1 - KCos) / 2
        a0 = 1 + alpha
        a1 = -2 * KCos
        a2 = 1 - alpha

        ' normalize for A0
        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0

        ' set all memory to 0
        Lxmem1 = 0
        Lxmem2 = 0
        Lymem1 = 0
        Lymem2 = 0
        Rxmem1 = 0
        Rxmem2 = 0
        Rymem1 = 0
        Rymem2 = 0


        '****************************************
        '*** Extra filter
        Freq = 500

        K = (2 * Math.PI * Freq) / Me.wSampleRate
        KCos = Math.Cos(K)
        KSin = Math.Sin(K)
        alpha = Math.Sin(K) / (2 * Q)

        b_b0 = (1 - KCos) / 2
        b_b1 = 1 - KCos
        b_b2 = (1 - KCos) / 2
        b_a0 = 1 + alpha
        b_a1 = -2 * KCos
        b_a2 = 1 - alpha

        ' normalize for A0
        b_b0 = b_b0 / b_a0
        b_b1 = b_b1 / b_a0
        b_b2 = b_b2 / b_a0
        b_a1 = b_a1 / b_a0
        b_a2 = b_a2 / b_a0

        ' set all memory to 0
        b_Lxmem1 = 0
        b_Lxmem2 = 0
        b_Lymem1 = 0
        b_Lymem2 = 0
        b_Rxmem1 = 0
        b_Rxmem2 = 0
        b_Rymem1 = 0
        b_Rymem2 = 0


    End Sub

    ''' <summary>
    ''' Only the filter history is cleared here. The delay buffer contents and the write index carry
    ''' over from before Stop.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        '*** Reset Filter Vars
        Lxmem1 = 0
        Lxmem2 = 0
        Lymem1 = 0
        Lymem2 = 0
        Rxmem1 = 0
        Rxmem2 = 0
        Rymem1 = 0
        Rymem2 = 0
        b_Lxmem1 = 0
        b_Lxmem2 = 0
        b_Lymem1 = 0
        b_Lymem2 = 0
        b_Rxmem1 = 0
        b_Rxmem2 = 0
        b_Rymem1 = 0
        b_Rymem2 = 0


        '*** Turn on the engine
        Me.running = True

        '*** Used for flagging
        Me.Started = True

        '*** Return Success
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        '*** Used for flagging
        Me.Started = False

        '*** Turn off the engine
        Me.running = False

        '*** Return Success
        Return True
    End Function

    ''' <summary>
    ''' Dropping ReverbBufferL makes the next UpdateParamsToEffectFormat reallocate all buffers.
    ''' With TemporaryRelease True, the editor form is kept.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        '*** Release the memory used by the reverb buffer
        Me.ReverbBufferL = Nothing
        Me.ReverbBufferR = Nothing

        '*** Destroy frmReverbOBJ IF needed
        If TemporaryRelease = False Then
            If Not Me.frmReverbOBJ Is Nothing Then
                Me.frmReverbOBJ.Close()
                Me.frmReverbOBJ = Nothing
            End If
        End If

        '*** Return Success
        Return True

    End Function


#Region "IGFControlParams"

    '***************************************************************************
    '*** Variables
    Public Shared MinValues() As Single = {1, 0, 0}
    Public Shared MaxValues() As Single = {3, 30, 1}
    '*** Internal param values
    Private CurProgramIndex As Integer = 0
    Private ParamNames() As String = {"Decay Time", "1st Reflection", "Mix"}
    Private ParamLabels() As String = {"s", "ms", "%"}
    ''' <summary>
    ''' ParamNames must be declared above this line because it sizes this array. Count 3 gives 4
    ''' slots, of which 0 to 2 are used, and the values stored here are normalized.
    ''' </summary>
    Private ParamValues(ParamNames.Count) As Single
    '*** Internal Programs - Hold preloaded params for USE in TESTS
    Private ProgramNames() As String = {"Default"}


    '*** IGFControl->VST
    '*** This being a RealTime audio engine the IGFControl->VST
    '*** part will be expected to derect-set any immediate change
    '*** BUT will NOT be notified back until the actual change
    '*** happens. Therefore ParmChanged will probably have to have
    '*** a thread specific delayed target approach depending on the
    '*** chages needed.
    Public Event evUpdateControls()

    '*** Class Info
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Me.Info.numPrograms
        End Get
    End Property

    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        '*** Calling real VST event with the new prog
        CurProgramIndex = Index

        '*** Update Control UI
        UpdateControls()
    End Sub


    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property

    '*** Params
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

    ''' <summary>
    ''' Param is the normalized value. Every call rebuilds the delay layout under SyncLockOBJ and
    ''' raises evUpdateControls.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)
        '*** SET THE PARAMETER INTERNAL VALUE
        ParamValues(Index) = Param

        '*** Notify plugin of change
        ParamChanged(Index, Param)

        '*** Update Control UI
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
        '*** Update Control UI
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        If Me.Info.HasEditor = False Then Exit Sub

        '*** Notify UI to update with current values
        RaiseEvent evUpdateControls()

    End Sub

    ''' <summary>
    ''' Index must be 0 to 2 so that it picks its range from MinValues and MaxValues.
    ''' </summary>
    Public Overloads Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        '*** BYPASSed parm update. Used by the UI internally (to the plugin)
        Me.Program_SetParameter(Index, AudioEngine.FxUtil.Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))
    End Sub

    ''' <summary>
    ''' This uses the same bounds as Program_SetDeNormalizedParameter, so values read back in
    ''' seconds, milliseconds or a 0-1 mix.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return AudioEngine.FxUtil.Functions.DeNormalizeValue(Me.Program_GetParamValue(Index), MinValues(Index), MaxValues(Index))
        End Get
    End Property


#End Region

End Class
End Namespace
