' Implements a stereo feedback delay as a built-in effect. Each channel writes its input plus a
' feedback carry into its own power-of-two ring buffer, and mixes the sample from a fixed number
' of samples back with the dry signal. Parameters are stored in normalized form in ParamValues.
' Each change passes through Program_SetParameter and ParamChanged into
' UpdateParamsToEffectFormat, which converts milliseconds to sample offsets, copies left into
' right when Link is on, and resizes the buffers under SyncLockOBJ. Init sizes the output buffer
' and rebuilds the delay state at the engine rate, and Start clears the feedback carry.
Imports AudioEngine.FxUtil
Imports AudioEngine.DrateRix
Namespace DrateRix

Public Class FxDelay : Inherits VSTFx

    ''' <summary>
    ''' Ring buffers for the left and right channels. While allocated, their upper bound equals
    ''' IndexMask, a power of two minus one, so index arithmetic wraps with And instead of a modulo.
    ''' </summary>
    Private DelayBufferL() As Single
    Private DelayBufferR() As Single

    ''' <summary>
    ''' Delay length in samples, derived from the delay in milliseconds. Read positions sit this far
    ''' ahead of the write index.
    ''' </summary>
    Private DelayAddPosition_L As Integer ' hide 1 -----------------------------------------------------------
    Private DelayAddPosition_R As Integer ' hide 1 -----------------------------------------------------------
    ''' <summary>
    ''' Wet share of the output: 0.3 gives 30 % delayed signal and 70 % dry signal.
    ''' </summary>
    Private DelayAttenuationFactor_L As Double ' hide 1 ------------------------------------------------------
    Private DelayAttenuationFactor_R As Double ' hide 1 ------------------------------------------------------
    ''' <summary>
    ''' Delayed sample times the feedback factor, added to the next input written to the buffer. It
    ''' carries across blocks and is cleared in Start.
    ''' </summary>
    Private FeedbackSample_L As Single ' hide 1 --------------------------------------------------------------
    Private FeedbackSample_R As Single ' hide 1 --------------------------------------------------------------
    ''' <summary>
    ''' Fraction of the delayed sample fed back into the buffer; MaxValues caps it at 0.9.
    ''' </summary>
    Private FeedbackFactor_L As Double ' hide 1 --------------------------------------------------------------
    Private FeedbackFactor_R As Double ' hide 1 --------------------------------------------------------------


    ''' <summary>
    ''' Typed reference to the same form held in wEditorForm, kept so Free can close it.
    ''' </summary>
    Dim frmDelayOBJ As frmDelay

    ''' <summary>
    ''' One write index shared by both channels. It moves down by one per sample and is reset to 0
    ''' whenever the buffers are reallocated.
    ''' </summary>
    Private DelayBufferWriteI As Integer
    Private running As Boolean

    ''' <summary>
    ''' Equals the buffers' upper bound (2^n - 1). And-ing with it wraps indices, so -1 becomes the
    ''' last element.
    ''' </summary>
    Dim IndexMask As Integer

    ' Begin Programs

    Dim CurProgramIndex As Integer = 0

    ''' <summary>
    ''' The order fixes the indices used everywhere: 0-2 are left delay, feedback and mix, 3-5 are
    ''' the same for the right channel, and 6 is Link. ParamChanged relies on left and right being
    ''' three apart.
    ''' </summary>
    Dim ParamNames As String()
    Dim ParamLabels As String()
    Dim ParamValues() As Single
    ''' <summary>
    ''' Real-world ranges per parameter index, used to convert between stored normalized values and
    ''' milliseconds or fractions.
    ''' </summary>
    Public Shared MinValues(), MaxValues() As Single
    ' end Programs

    Sub New(ByVal SampleRate As Integer, ByVal MidiClock As MidiClock)
        MyBase.New(SampleRate, MidiClock)

        ParamNames = {"Left Delay", "Left Delay Feedback", "Left Mix", "Right Delay", "Right Delay Feedback", "Right Mix", "Link"}
        ParamLabels = {"MS", "%", "%", "MS", "%", "%", ""}

        ' ReDim takes an upper bound, so seven names give eight slots. Index 6 (Link) keeps its
        ' default of 0, which leaves the channels unlinked.
        ReDim ParamValues(ParamNames.Count)

        Dim ProgNames() As String = {"Default"}

        ProgramNames = ProgNames

        EffectType = VST_FX_Type.Delay
        wSampleRate = SampleRate
        InternalEffect = True
        Me.MidiClock = MidiClock
        ObjectID = AE.IDCounter
        Info = New VST_INFO_Class

        Info.CanDO_midiProgramNames = False
        Info.CanDO_receiveVstEvents = False
        Info.CanDO_receiveVstMidiEvent = False

        Info.CanReplacingProcess = True
        Info.dllPath = "gf:delay"
        Info.effectName = "Delay"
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
        Info.productName = "Example Audio Delay"
        Info.vendorName = "Example Audio Works"
        Info.usesProgramChunks = False


        DisplayName = Info.effectName

        ' Defaults are stored already normalized: 120 ms left, 250 ms right, and 0.2 feedback and
        ' 0.3 mix on both sides.
        ParamValues(0) = Functions.NormalizeValue(120, MinValues(0), MaxValues(0))
        ParamValues(1) = Functions.NormalizeValue(0.2, MinValues(1), MaxValues(1))
        ParamValues(2) = Functions.NormalizeValue(0.3, MinValues(2), MaxValues(2))
        ParamValues(3) = Functions.NormalizeValue(250, MinValues(3), MaxValues(3))
        ParamValues(4) = Functions.NormalizeValue(0.2, MinValues(4), MaxValues(4))
        ' The last default goes through the full setter path. ParamChanged therefore runs
        ' UpdateParamsToEffectFormat once, deriving sample offsets at the constructor's sample
        ' rate and allocating the delay buffers before Init.
        Program_SetDeNormalizedParameter(5, 0.3)

    End Sub

    Public Overrides Sub ShowEditor(ByVal Owner As System.Windows.Forms.IWin32Window, ByVal OwnerForm As System.Windows.Forms.Form)
        If DisplayName = "" Then
        End If

        Dim showParams As Boolean = False

        ' The editor form is created once and reused; later calls only show it and bring it to the
        ' front.
        If wEditorForm Is Nothing Then
            frmDelayOBJ = New frmDelay
            wEditorForm = frmDelayOBJ
            wEditorForm.VST = Me

            frmDelayOBJ.VSTDelay = Me

            wEditorForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle
            wEditorForm.MaximizeBox = False

            ' The constructor sets HasEditor, so the frmDelay form stays. A generic frmVSTHolder
            ' with a generated GUI replaces it only when HasEditor is False.
            If Info.HasEditor Then
                ' load external editor dll
            Else
                wEditorForm = New frmVSTHolder
                wEditorForm.VST = Me
                wEditorForm.CreateGUI(Me)
            End If

            If OwnerForm IsNot Nothing Then
                ' Centres the editor over the owner form. For example, an owner at Left 100 and
                ' Width 800 with a 300-wide editor gives 100 + 400 - 150 = 350.
                wEditorForm.Left = OwnerForm.Left + (OwnerForm.Width / 2) - (wEditorForm.Width / 2)
                wEditorForm.Top = OwnerForm.Top + (OwnerForm.Height / 2) - (wEditorForm.Height / 2)
            End If

            wEditorForm.Text = DisplayName

            If Bypass Then
                wEditorForm.btnBypass.Checked = True
            End If

            showParams = True

        End If

        If Not wEditorForm.Visible Then
            If Owner IsNot Nothing Then
                wEditorForm.Show(Owner)
            Else
                wEditorForm.Show()
            End If
        End If

        wEditorForm.BringToFront()

        ' Only a newly created form needs a first push of parameter values through
        ' evUpdateControls.
        If showParams Then
            UpdateControls()
        End If


    End Sub

    ''' <summary>
    ''' With Link on (stored value above 0.5), a change to any non-Link parameter is copied to its
    ''' partner three indices away, for example 1 (left feedback) to 4. The copy is skipped while a
    ''' program is being loaded, so loaded values stay as given. The derived settings are recomputed
    ''' in every case.
    ''' </summary>
    Private Sub ParamChanged(ByVal Index As Integer, ByVal newValue As Single)

        If Index <> 6 And ParamValues(6) > 0.5 Then
            If Not SettingProgram Then
                Dim Other As Integer
                If Index < 3 Then
                    Other = Index + 3
                Else
                    Other = Index - 3
                End If
                ParamValues(Other) = newValue

            End If
        End If

        UpdateParamsToEffectFormat(False)

    End Sub

    ''' <summary>
    ''' Converts the delays to samples as ms * sample rate / 1000 and sets the buffer upper bound to
    ''' 2^CInt(log2(longest delay) + 1) - 1. At 44100 Hz, 120 ms becomes 5292 samples and 250 ms
    ''' becomes 11025. log2(11025) + 1 = 14.43 rounds to 14, so the bound is 16383 and 16384
    ''' elements hold the longer delay.
    ''' </summary>
    Private Sub UpdateParamsToEffectFormat(ByVal ResetReadIndexes As Boolean)
        ' critical stuff - this should set all the internal variables
        ' the act/process method should use

        SyncLock SyncLockOBJ

            DelayAddPosition_L = CInt(Program_GetDeNormalizedParamValue(0) * wSampleRate / 1000.0F)
            DelayAddPosition_R = CInt(Program_GetDeNormalizedParamValue(3) * wSampleRate / 1000.0F)

            DelayAttenuationFactor_L = Program_GetDeNormalizedParamValue(2)
            DelayAttenuationFactor_R = Program_GetDeNormalizedParamValue(5)

            FeedbackFactor_L = Program_GetDeNormalizedParamValue(1)
            FeedbackFactor_R = Program_GetDeNormalizedParamValue(4)

            'determine the delay buffer size to hold the greater of the delayAddPosition
            ' calculate the buffer size needed

            ' if link is on, replicate left channel parameters into the right
            If ParamValues(6) > 0.5 Then
                ' With Link on, the right channel's own stored values 3-5 are overridden here, so
                ' linked output ignores them even when they differ.
                DelayAddPosition_R = DelayAddPosition_L
                DelayAttenuationFactor_R = DelayAttenuationFactor_L
                FeedbackFactor_R = FeedbackFactor_L
            End If

            Dim delayBufferSize As Integer = IIf(DelayAddPosition_L > DelayAddPosition_R, DelayAddPosition_L, DelayAddPosition_R)

            Dim req As Integer = delayBufferSize

            ' CInt rounds to nearest, so the bound lands between about 1.4 and 2.8 times the
            ' longest delay, which keeps every read position inside the buffer.
            Dim bits As Integer = CInt(Math.Log(req, 2) + 1)
            req = CInt(Math.Pow(2, bits) - 1)

            Dim CurSize As Integer
            ' After Free the buffers are Nothing, and -1 never matches req, which forces
            ' reallocation.
            If DelayBufferL Is Nothing Then
                CurSize = -1
            Else
                CurSize = DelayBufferL.GetUpperBound(0)
            End If

            ' ReDim without Preserve yields zeroed buffers, so pending echoes are dropped and the
            ' write index restarts.
            If req <> CurSize Then
                ReDim DelayBufferL(req)
                ReDim DelayBufferR(req)
                IndexMask = req
                ResetReadIndexes = True
            End If


            'buffer was reallocated, reset the read/write indexes
            If ResetReadIndexes Then
                DelayBufferWriteI = 0
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Processes one block with planar buffers: left samples occupy 0 to N-1 and right samples N to
    ''' 2N-1, where N = RequestedSamples. Each step writes input plus carried feedback at the write
    ''' index, moves that index down by one, then reads at write index + delay. Because both indices
    ''' fall together, the slot read was written exactly delay samples earlier. Output = delayed *
    ''' mix + dry * (1 - mix).
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        ' In pull mode the input's block must be produced first; any result other than Valid stops
        ' this block.
        If workMode = workMode_Enum.RequestData Then
            If InputObj.RequestData(SampleNumber, RequestedSamples) <> DataFlow_ParentClass.RequestDataResult.Valid Then
                Return DataFlow_ParentClass.RequestDataResult.False
            End If


        End If

        ' Bypass passes the input block through unchanged for all channels.
        If wByPass Then
            System.Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * TotalChannels)
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If

        Dim last As Integer = RequestedSamples - 1

        Dim minusDelayAttFactor_L As Double = 1 - DelayAttenuationFactor_L
        Dim minusDelayAttFactor_R As Double = 1 - DelayAttenuationFactor_R

        ' Read positions are recomputed from the persistent write index each call, which restores
        ' the offset the previous block ended with. For example, with write 0 and delay 5292 the
        ' read starts at 5292; after one sample, write is 16383 and read is 5291.
        Dim DelayReadPosition_L As Integer = (DelayBufferWriteI + DelayAddPosition_L) And IndexMask
        Dim DelayReadPosition_R As Integer = (DelayBufferWriteI + DelayAddPosition_R) And IndexMask
        With InputObj
            Dim i, iR As Integer
            For i = 0 To last
                iR = i + RequestedSamples ' offset for right channel data

                DelayBufferL(DelayBufferWriteI) = .Buffer(i) + FeedbackSample_L
                DelayBufferR(DelayBufferWriteI) = .Buffer(iR) + FeedbackSample_R

                ' Moving down from 0 wraps to IndexMask, for example 16383.
                DelayBufferWriteI = (DelayBufferWriteI - 1) And IndexMask

                ' The feedback value is taken from the delayed sample before mixing, so each
                ' repeat is the previous one times the factor: 1, 0.2, 0.04 for 0.2.
                FeedbackSample_L = DelayBufferL(DelayReadPosition_L) * FeedbackFactor_L

                Buffer(i) = CSng(DelayBufferL(DelayReadPosition_L) * DelayAttenuationFactor_L + .Buffer(i) * minusDelayAttFactor_L)

                FeedbackSample_R = DelayBufferR(DelayReadPosition_R) * FeedbackFactor_R

                Buffer(iR) = CSng(DelayBufferR(DelayReadPosition_R) * DelayAttenuationFactor_R + .Buffer(iR) * minusDelayAttFactor_R)

                DelayReadPosition_L = (DelayReadPosition_L - 1) And IndexMask
                DelayReadPosition_R = (DelayReadPosition_R - 1) And IndexMask

            Next i

        End With

        Return RequestDataResult.Valid
    End Function

    ''' <summary>
    ''' There is no DLL to load for this effect, so loading reports success.
    ''' </summary>
    Protected Overrides Function LoadVSTinternal(ByVal dllPath As String) As Boolean
        Return True
    End Function

    ' override the VSTFX init function to set the output for delay to a stereo signal
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        wSampleRate = EngineSampleRate

        ' Sized for at least two planar channels: 512 samples gives an upper bound of 1024, and
        ' ReDim's upper-bound rule adds one spare slot.
        Dim newSize As Integer = BufferSize_Samples * Info.numOutputs
        If Info.numOutputs < 2 Then
            newSize = BufferSize_Samples * 2
        End If
        ReDim Buffer(newSize)

        If workMode = workMode_Enum.RequestData Then
            ' The input chain is initialised only when asked to, and a failure there returns False
            ' with ErrorString set.
            If InitNextChildObj Or InitializeInputs Then
                If InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False Then
                    ErrorString = "Error starting InputObj"
                    Return False
                End If
            End If
        End If

        ' True restarts the write index even when the buffer size is unchanged. Offsets are
        ' recomputed at the engine sample rate, which can differ from the rate given to the
        ' constructor.
        UpdateParamsToEffectFormat(True)

        Return True
    End Function

    Public Overrides Function Start() As Boolean
        ' critical stuff 
        ' reset states for objects that need to hold a state beetween samples
        FeedbackSample_L = 0
        ' Clearing both carries keeps a repeat left from the last run out of the first block.
        FeedbackSample_R = 0

        running = True

        Started = True
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
        Started = False
        running = False
        Return True
    End Function

    ''' <summary>
    ''' Dropping the buffers is undone by the next UpdateParamsToEffectFormat, for example from
    ''' Init, which sees Nothing and reallocates. The editor form is closed only on a permanent
    ''' release.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean

        DelayBufferL = Nothing
        DelayBufferR = Nothing

        If TemporaryRelease = False Then
            If frmDelayOBJ IsNot Nothing Then
                frmDelayOBJ.Close()
                frmDelayOBJ = Nothing
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Ranges per index are: delays 10 to 3000 ms, feedback 0 to 0.9, and mix and Link 0 to 1. This
    ''' runs before the first instance is built, and the instance constructor needs these arrays.
    ''' </summary>
    Shared Sub New()
        MinValues = New Single() {10, 0, 0, 10, 0, 0, 0}
        MaxValues = New Single() {3000, 0.9, 1, 3000, 0.9, 1, 1}

    End Sub

    Public Event evUpdateControls()

    ' begin: Program    
    Public Overrides ReadOnly Property Program_Count() As Integer
        Get
            Return Info.numPrograms
        End Get
    End Property

    ''' <summary>
    ''' Stores only the index and refreshes controls; parameter values are left unchanged.
    ''' </summary>
    Public Overrides Sub Program_SetProgram(ByVal Index As Integer)
        CurProgramIndex = Index
        UpdateControls()
    End Sub

    Public Overrides ReadOnly Property Program_CurrentProgramIndex() As Integer
        Get
            Return CurProgramIndex
        End Get
    End Property


    ' Per program parameters

    Public Overrides ReadOnly Property Program_TotalParams() As Integer
        Get
            Return Info.numParams
        End Get
    End Property

    ''' <summary>
    ''' Default property returning the stored normalized value, so Me(Index) elsewhere reads
    ''' ParamValues directly.
    ''' </summary>
    Default Public Overrides ReadOnly Property Program_GetParamValue(ByVal Index As Integer) As Single
        Get
            Return ParamValues(Index)
        End Get
    End Property


    Dim ProgramNames As String()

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

    Dim SettingProgram As Boolean = False

    ''' <summary>
    ''' Expects a normalized value, which is stored, linked and applied through ParamChanged before
    ''' the editor is notified.
    ''' </summary>
    Public Overrides Sub Program_SetParameter(ByVal Index As Integer, ByVal Param As Double)

        ParamValues(Index) = CSng(Param)

        ParamChanged(Index, CSng(Param))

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


    ''' <summary>
    ''' Marks a batch load; while it is set, ParamChanged does not copy values between linked
    ''' channels.
    ''' </summary>
    Public Overrides Function Program_BeginSetProgram() As Boolean
        SettingProgram = True

        Return True
    End Function

    ''' <summary>
    ''' Ends the batch, reapplies all settings and refreshes the editor once.
    ''' </summary>
    Public Overrides Sub Program_EndSetProgram()
        SettingProgram = False
        UpdateParamsToEffectFormat(False)
        UpdateControls()


    End Sub

    ''' <summary>
    ''' The event is raised only when HasEditor is set, and handlers read values back through the
    ''' getters.
    ''' </summary>
    Private Sub UpdateControls()

        If Info.HasEditor Then
            RaiseEvent evUpdateControls()
        End If

    End Sub

    ''' <summary>
    ''' Converts a real-world value (ms or fraction) to stored form with this index's MinValues and
    ''' MaxValues, then goes through the normal setter.
    ''' </summary>
    Public Sub Program_SetDeNormalizedParameter(ByVal Index As Integer, ByVal Param As Double)
        Program_SetParameter(Index, Functions.NormalizeValue(Param, MinValues(Index), MaxValues(Index)))

    End Sub

    ''' <summary>
    ''' Reads the stored value through the default property and maps it back into the index's range.
    ''' UpdateParamsToEffectFormat uses it for every derived setting.
    ''' </summary>
    Public ReadOnly Property Program_GetDeNormalizedParamValue(ByVal Index As Integer) As Single
        Get
            Return Functions.DeNormalizeValue(Me(Index), MinValues(Index), MaxValues(Index))

        End Get
    End Property

    ' end - Program

End Class

End Namespace
