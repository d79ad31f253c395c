''' <summary>
''' Sits between a clip's audio source and its plugin chain. For each block it pulls stereo float
''' samples from InputObj and, when EQ is active, runs them through six biquad filters in its own
''' array. It then drives the clip's VSTFx effects in list order and exposes the last one's output
''' as Buffer. The EQ values and effect IDs live in an AudioClipFX_Settings object, whose
''' EQPropertyChanged event makes the connector rebuild one band under SyncLockOBJ. InputObj and
''' FXSettingsOBJ must both be set before Init, and RequestData_Internal returns StartNotCalled
''' until both Init and Start have run.
''' </summary>
Public Class AudioClipFXConnector
    Inherits DataFlow_ParentClass


    Public InputObj As DataFlow_ParentClass


    Private wBufferSize As Integer
    ''' <summary>
    ''' Array allocated by Init, kept so Buffer can be pointed back at it after a block left Buffer
    ''' aliasing another object's array.
    ''' </summary>
    Private EQBuffer() As Single
    ''' <summary>
    ''' Set by Init and cleared by Free; the change handler and RequestData_Internal check it before
    ''' touching the filters.
    ''' </summary>
    Private Initialized As Boolean
    ''' <summary>
    ''' Sample rate from the last Init, reused when the change handler recalculates a single band.
    ''' </summary>
    Private wSampleRate As Integer
    ' EQ
    Private b0(5) As Double
    ''' <summary>
    ''' With b0 above, these hold the coefficients of six biquads: index 0 is the low cut and 1 to 5
    ''' are the EQ bands. VB's (5) bound gives six elements, and SetupEQ fills them.
    ''' </summary>
    Private b1(5) As Double
    Private b2(5) As Double
    Private a0(5) As Double
    Private a1(5) As Double
    Private a2(5) As Double
    ''' <summary>
    ''' Left-channel filter history per band, holding the last two inputs (x) and outputs (y). It
    ''' persists across blocks so each filter runs continuously.
    ''' </summary>
    Private Lxmem1(5) As Double
    Private Lxmem2(5) As Double
    Private Lymem1(5) As Double
    Private Lymem2(5) As Double

    ''' <summary>
    ''' Separate right-channel history, so the two channels never share filter state.
    ''' </summary>
    Private Rxmem1(5) As Double
    Private Rxmem2(5) As Double
    Private Rymem1(5) As Double
    Private Rymem2(5) As Double


    Private wFXSettings As AudioClipFX_Settings
    ''' <summary>
    ''' The setter moves the EQ-change subscription from the old settings object to the new one, so
    ''' only the current settings trigger recalculation; assigning Nothing leaves the connector
    ''' unsubscribed.
    ''' </summary>
    Public Property FXSettingsOBJ() As AudioClipFX_Settings
        Get
            Return wFXSettings
        End Get
        Set
            If wFXSettings IsNot Nothing Then
                RemoveHandler wFXSettings.EQPropertyChanged, AddressOf EQPropertyChanged_Handler
            End If
            wFXSettings = Value
            If Value IsNot Nothing Then
                AddHandler wFXSettings.EQPropertyChanged, AddressOf EQPropertyChanged_Handler
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recalculates only the changed band and clears its history, serialised on the inherited
    ''' SyncLockOBJ. Before Init there is no sample rate, so the change is picked up by Init's full
    ''' setup instead.
    ''' </summary>
    Private Sub EQPropertyChanged_Handler(BandIndex As Integer, NewValue As Double)
        SyncLock SyncLockOBJ
            If Initialized = True Then
                SetupEQ(wSampleRate, BandIndex)
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Initialises the input when asked, sizes the output array, builds every EQ band, then links
    ''' and initialises the effects. Returns the input's Init result, or True when the input was not
    ''' re-initialised.
    ''' </summary>
    Public Overrides Function Init(StartSampleN As Long, BufferSize_Samples As Integer, EngineSampleRate As Integer, InitNextChildObj As Boolean) As Boolean
        'InputOBJ MUST be set before calling INIT
        Me.Initialized = True
        If InputObj Is Nothing Then Throw New Exception("AudioClipFXConnector::Init - Set InputOBJ")

        ' init returns TRUE if "New Sync Codes" detected (file format change)

        Dim NewSyncCodesDetected As Boolean

        ' The input is re-initialised when either this object's InitializeInputs or the caller's
        ' InitNextChildObj is True.
        If Me.InitializeInputs = True Or InitNextChildObj = True Then
            NewSyncCodesDetected = InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
        Else
            NewSyncCodesDetected = True
        End If

        ' Both channels in one array, left half then right half; with BufferSize_Samples 512 and
        ' TotalChannels 2 this gives 1024 floats.
        Me.Buffer = New Single((BufferSize_Samples * TotalChannels) - 1) {}
        Me.EQBuffer = Me.Buffer
        Me.wSampleRate = EngineSampleRate
        ' Passing -1 selects every band, so all six coefficient sets are built and all histories
        ' zeroed.
        SetupEQ(EngineSampleRate, -1)
        Me.ErrorString = Me.InputObj.ErrorString
        ' The clip's effects are initialised here, each after it gets the link before it as
        ' RequestData_Internal wires the chain (an effect may take its input at Init).
        Dim Prev As DataFlow_ParentClass = If(wFXSettings.DoEQ, Me, InputObj)
        For I = 0 To wFXSettings.FXCount - 1
            wFXSettings.FXList(I).InputObj = Prev
            wFXSettings.FXList(I).Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
            Prev = wFXSettings.FXList(I)
        Next


        Return NewSyncCodesDetected
    End Function

    ''' <summary>
    ''' Clears Initialized first. When an input exists, its Free result is returned and Buffer is
    ''' kept; otherwise Buffer is dropped unless the release is temporary, and the function returns
    ''' False.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Me.Initialized = False
        If Not Me.InputObj Is Nothing Then
            Return Me.InputObj.Free(TemporaryRelease)
        Else
            If TemporaryRelease = False Then
                Me.Buffer = Nothing
            End If

        End If
    End Function


    ''' <summary>
    ''' Starts only effects not already started, so a second call does not restart a plugin.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        For I = 0 To wFXSettings.FXCount - 1
            Dim vst As VSTFx = wFXSettings.FXList(I)

            If vst.WasStarted = False Then
                vst.Start()
            End If
        Next

        Me.Started = True
        Return True

    End Function

    ''' <summary>
    ''' Stops only effects that report being started.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        For I = 0 To wFXSettings.FXCount - 1
            Dim vst As VSTFx = wFXSettings.FXList(I)
            If vst.WasStarted = True Then
                vst.Stop()
            End If
        Next

        Me.Started = False
        Return True
    End Function

    ''' <summary>
    ''' Input data is fetched first, and its result is what this method returns; results from the
    ''' effects are not checked. Samples for the left channel are at 0 to RequestedSamples-1 and the
    ''' right follows, so with 256 requested the right channel starts at index 256.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If Me.Started = False OrElse Me.Initialized = False Then Return RequestDataResult.StartNotCalled

        ' ==== get the original clipdata from source data
        Dim er As RequestDataResult = Me.InputObj.RequestData(SampleNumber, RequestedSamples)

        Dim DoEQ As Boolean = False

        If wFXSettings.DoEQ = True Then
            DoEQ = True
            ' The first plugin reads from this connector only while EQ is active. Otherwise it
            ' reads straight from InputObj.
            ' The previous block may have left Buffer pointing at the last plugin's array.
            Me.Buffer = Me.EQBuffer
            ' The EQ works on the connector's own copy of both channels and leaves the input's
            ' array untouched.
            Array.Copy(Me.InputObj.Buffer, Me.Buffer, RequestedSamples * TotalChannels)
            ' Each active band runs as a biquad on both channels, low cut first.
            For B As Integer = 0 To 5
                ' A zero gain skips the band, and BandGain(0) is 12 only while the low cut is
                ' enabled. For example, with only Band2Gain at 3, just B = 2 runs. A skipped
                ' band's history is not advanced.
                If wFXSettings.BandGain(B) = 0 Then Continue For
                For i As Integer = 0 To RequestedSamples - 1
                    Dim X As Double = Me.Buffer(i)
                    ' This is the biquad difference equation: the new output comes from the
                    ' current input, the two previous inputs and the two previous outputs.
                    Dim Y As Double = b0(B) * X + b1(B) * Lxmem1(B) + b2(B) * Lxmem2(B) - a1(B) * Lymem1(B) - a2(B) * Lymem2(B)
                    Lxmem2(B) = Lxmem1(B) : Lxmem1(B) = X
                    Lymem2(B) = Lymem1(B) : Lymem1(B) = Y
                    ' The output is written back in place, so the next band filters this band's
                    ' result.
                    Me.Buffer(i) = CSng(Y)
                    X = Me.Buffer(i + RequestedSamples)
                    Y = b0(B) * X + b1(B) * Rxmem1(B) + b2(B) * Rxmem2(B) - a1(B) * Rymem1(B) - a2(B) * Rymem2(B)
                    Rxmem2(B) = Rxmem1(B) : Rxmem1(B) = X
                    Rymem2(B) = Rymem1(B) : Rymem1(B) = Y
                    Me.Buffer(i + RequestedSamples) = CSng(Y)
                Next
            Next
        End If



        ' NOW HANDLE FX SIGNAL PATH OBJECTS
        If wFXSettings.FXCount > 0 Then


            Dim vstFinalOutput As VSTFx = Nothing


            ' INIT FX SIGNAL PATH

            If wFXSettings.ChangeFXPathOrderFLAG = True Then
                ' The links are rewired only when the flag is raised, then the flag is cleared so
                ' later blocks keep them.
                For I = 0 To wFXSettings.FXCount - 1
                    Dim vstObj As VSTFx = wFXSettings.FXList(I)
                    ' Each later plugin reads the output of the one before it. The first one's input
                    ' is set below on every block, because DoEQ can change while playing.
                    If I > 0 Then vstObj.InputObj = vstFinalOutput

                    vstFinalOutput = vstObj
                Next

                wFXSettings.ChangeFXPathOrderFLAG = False
            End If

            ' FXCount > 0 guarantees that index 0 exists.
            Dim firstVst As VSTFx = wFXSettings.FXList(0)
            Dim firstInput As DataFlow_ParentClass = If(DoEQ, Me, Me.InputObj)
            ' Checked on every block, so toggling the EQ reroutes the first plugin without a full
            ' rewire.
            If firstVst.InputObj IsNot firstInput Then firstVst.InputObj = firstInput

            For I = 0 To wFXSettings.FXCount - 1

                Dim vstObj As VSTFx = wFXSettings.FXList(I)
                ' The lazy start covers effects added after Start.
                If vstObj.WasStarted = False Then vstObj.Start()

                ' Plugins are called in list order, the same order as their input links.
                vstObj.RequestData(SampleNumber, RequestedSamples)
                vstFinalOutput = vstObj

            Next

            ' Buffer now aliases the last plugin's array instead of holding a copy.
            Me.Buffer = vstFinalOutput.Buffer
        Else
            If DoEQ = False Then
                ' With no EQ and no effects, the input's array is passed through by reference;
                ' with EQ on, Buffer already holds the filtered data.
                Me.Buffer = Me.InputObj.Buffer
            End If

        End If

        Return er
    End Function

    
    ''' <summary>
    ''' Describes the output as 32-bit float stereo in separate-channel layout at the given rate,
    ''' and takes its ObjectID from AE.IDCounter.
    ''' </summary>
    Sub New(ByVal SampleRate As Integer)

        ' NOTE - this object SHOULD be called by the ClipFX_Class and ClipFX_Class contains CLIPFXSETTINGS
        ' So - the defualt CLOP FX EQ is that of the CLIPOBJ (NOT the project EQ)

        Me.wIsConnector = True
        Me.ObjectID = AE.IDCounter

        Me.DataInfo.BitsPerSamples = 32
        Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        Me.DataInfo.SampleRate = SampleRate
        Me.TotalChannels = 2

    End Sub

   

    ' real-time operations

    Private Sub SetupEQ(ByVal SampleRate As Integer, InitSingleBand As Integer)
        Dim B As Integer

        With FXSettingsOBJ
            ' LOW CUT
            B = 0
            ' The low cut is recomputed on every call, whatever InitSingleBand is, from the fixed
            ' LowCutFreq of 100 and the sample rate. Its history is cleared only for 0 or -1.
            EQUtil.Init_HighPassVars(AudioClipFX_Settings.LowCutFreq, 1, SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))

            ' 40Hz Shelving
            B = 1
            If InitSingleBand = B OrElse InitSingleBand = -1 Then
                ' Frequencies come from the shared table (40, 125, 500, 2000 and 6000 for bands 1
                ' to 5) and gains from the settings object. The shelves pass 0.5 as their second
                ' argument and the peak bands pass 1.
                EQUtil.Init_LowShelfVars(AudioClipFX_Settings.BandFreq(B), 0.5, .BandGain(B), SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))
            End If

            ' 125Hz parametric
            B = 2
            If InitSingleBand = B OrElse InitSingleBand = -1 Then
                EQUtil.Init_PeakDipEQVars(AudioClipFX_Settings.BandFreq(B), 1, .BandGain(B), SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))
            End If
            ' 500Hz parametric
            B = 3
            If InitSingleBand = B OrElse InitSingleBand = -1 Then
                EQUtil.Init_PeakDipEQVars(AudioClipFX_Settings.BandFreq(B), 1, .BandGain(B), SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))
            End If
            ' 2000Hz parametric
            B = 4
            If InitSingleBand = B OrElse InitSingleBand = -1 Then
                EQUtil.Init_PeakDipEQVars(AudioClipFX_Settings.BandFreq(B), 1, .BandGain(B), SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))
            End If

            ' 6000Hz Shelving

            B = 5
            If InitSingleBand = B OrElse InitSingleBand = -1 Then
                EQUtil.Init_HighShelfVars(AudioClipFX_Settings.BandFreq(B), 0.5, .BandGain(B), SampleRate, b0(B), b1(B), b2(B), a0(B), a1(B), a2(B))
            End If
        End With

        ' Zeroing a recomputed band's history stops samples filtered with the old coefficients
        ' from feeding the new ones; bands that were not recomputed keep running.
        For B = 0 To 5
            If InitSingleBand = B OrElse InitSingleBand = -1 Then

                Lxmem1(B) = 0
                Lxmem2(B) = 0
                Lymem1(B) = 0
                Lymem2(B) = 0

                Rxmem1(B) = 0
                Rxmem2(B) = 0
                Rymem1(B) = 0
                Rymem2(B) = 0
            End If
        Next

    End Sub

End Class
