Imports System.Threading
Imports AudioEngine.ASIO

''' <summary>
''' The engine. Shared members hold the audio system (driver mode, device lists, sample rate, block
''' size); an instance runs one graph of channels: each block, bufferSwitch pulls every channel and
''' output, hands the result to the devices and lets the recorder write the armed inputs.
''' </summary>
Public Class AE

#Region "Shared: audio system"
    ''' <summary>
    ''' Play, Rec and FastBounce move the timeline in bufferSwitch. Idle and Test keep it still and
    ''' put the channels in idle mode through SetChannelsMode. Only Rec makes bufferSwitch hand the
    ''' block to RecorderOBJ.
    ''' </summary>
    Public Enum EngineRunMode_ENUM
        Idle
        Play
        Rec
        FastBounce
        Test
    End Enum

    ''' <summary>DirectShow is the name the settings dialog saves for the WDM devices.</summary>
    Public Enum DriverMode_Enum
        ASIO = 0
        WDM = 1
        ''' <summary>
        ''' DirectShow has the same value as WDM, so it matches every WDM check. Any DriverMode
        ''' other than ASIO takes the WDM branches in Global_Init, Init, Start, Stop and Free.
        ''' </summary>
        DirectShow = WDM
    End Enum

    Public Enum MessageToHostENUM
        IsPlaying
        CanEnableInput
        ASIODriverRequestReset
    End Enum

    Public Delegate Function Delegate_MessageToHost(ByVal Message As MessageToHostENUM) As Integer

    ''' <summary>Defaults hold until Global_Init reads the device; effects and clocks built before it use them.</summary>
    Public Shared SampleRate As Integer = 44100
    ''' <summary>
    ''' Used as the block length n of every bufferSwitch call, in WDM and bounce mode as well.
    ''' Channels and input buffers are sized from it at Init, so a change only takes effect after
    ''' the next Init.
    ''' </summary>
    Public Shared ASIO_BufferSize As Integer = 512
    ''' <summary>
    ''' Filled only by the ASIO branch of Global_Init and emptied by Global_Free. In WDM mode both
    ''' lists stay empty.
    ''' </summary>
    Public Shared ASIOInputs As New List(Of DeviceID)
    Public Shared ASIOOutputs As New List(Of DeviceID)
    Public Shared DriverMode As DriverMode_Enum = DriverMode_Enum.ASIO
    Public Shared DLLPath As String = ""
    Public Shared ASIOSettings As New ASIO.ASIOSettings
    Public Shared Global_Init_ERRORMSG As String = ""
    ''' <summary>Beat of the block being played, for the automation captions of the channels.</summary>
    Public Shared PlaybackBeatPos As Double

    Private Shared wIDCounter As Long
    ''' <summary>Each read returns a new ID, unique in this process.</summary>
    Public Shared ReadOnly Property IDCounter As Long
        Get
            ' The counter starts at 0, so the first ID handed out is 1. The increment is atomic,
            ' so objects created on different threads still get distinct IDs.
            Return Interlocked.Increment(wIDCounter)
        End Get
    End Property

    Public Shared ReadOnly Property ASIODriversList As IEnumerable(Of String)
        Get
            Return AsioDrivers.AsioDriverList.DriverNames()
        End Get
    End Property

    Private Shared WDM As AE_WDM
    Private Shared AsioDriver As AsioDrivers.AsioDriver
    ''' <summary>
    ''' Set by a successful Init and cleared by that engine's Free. Global_Free uses it to release
    ''' the running graph before the driver underneath it is closed.
    ''' </summary>
    Private Shared RunningEngine As AE

    ''' <summary>
    ''' Opens the driver of DriverMode and lists its channels in ASIOInputs/ASIOOutputs. On failure
    ''' Global_Init_ERRORMSG tells why.
    ''' </summary>
    Public Shared Function Global_Init(ByVal hWnd As IntPtr) As Boolean
        ' Freeing first stops any running engine and empties the device lists, so calling
        ' Global_Init again does not add every device twice.
        Global_Free()
        Global_Init_ERRORMSG = ""
        If DriverMode = DriverMode_Enum.ASIO Then
            AsioDriver = AsioDrivers.AsioDriverList.Open(ASIOSettings.DriverName)
            If AsioDriver Is Nothing Then
                Global_Init_ERRORMSG = "ASIO driver not found: " & ASIOSettings.DriverName
                Return False
            End If
            SampleRate = CInt(AsioDriver.GetSampleRate())
            ASIO_BufferSize = AsioDriver.GetPreferredBufferSize()
            ' BASS still decodes the files; its "no sound" device serves for that.
            Bass.BassModule.BASS_Init(0, SampleRate, 0, hWnd, IntPtr.Zero)
            Dim NumIn, NumOut As Integer
            AsioDriver.GetChannels(NumIn, NumOut)
            ' Inputs come first, then outputs. For example, with NumIn = 2 and NumOut = 4, n = 0
            ' and 1 become input channels 0 and 1, and n = 2 to 5 become output channels 0 to 3.
            For n As Integer = 0 To NumIn + NumOut - 1
                Dim IsInput As Boolean = n < NumIn
                Dim Dev As New DeviceID
                Dim SampleType As Integer
                Dev.isInput = IsInput
                Dev.ASIO_ChannelNumber = If(IsInput, n, n - NumIn)
                AsioDriver.GetChannelInfo(Dev.ASIO_ChannelNumber, IsInput, Dev.DisplayName, SampleType)
                Dev.DeviceName = ASIOSettings.DriverName
                Dev.ASIO_SampleType = CType(SampleType, ASIOSampleType)
                If IsInput Then
                    ' Only inputs get a buffer of ASIO_BufferSize floats. bufferSwitch fills it
                    ' while the counter's ReferenceCounter is above zero.
                    Dev.AsioInputOBJ = New ASIOReferenceCounter
                    Dev.AsioInputOBJ.Init(ASIO_BufferSize)
                    ASIOInputs.Add(Dev)
                Else
                    Dev.AsioOutputOBJ = New ASIOReferenceCounter
                    ASIOOutputs.Add(Dev)
                End If
            Next
            Return True
        Else
            AE_WDM.LoadDeviceList()
            WDM = New AE_WDM
            ' On failure WDM is left Nothing, so a later Init fails with "Error initializing the
            ' audio device".
            If WDM.Global_Init(hWnd.ToInt32) = False Then
                Global_Init_ERRORMSG = "Error opening the audio device: " & AE_WDM.WDMSettings.DeviceName
                WDM = Nothing
                Return False
            End If
            ' Only the sample rate comes from the WDM device; ASIO_BufferSize keeps its current
            ' value.
            SampleRate = AE_WDM.WDM_SampleFreq
            Return True
        End If
    End Function

    Public Shared Sub Global_Free()
        If RunningEngine IsNot Nothing Then RunningEngine.Free(False, True)
        If AsioDriver IsNot Nothing Then
            ' BASS was initialised only in the ASIO branch, so it is freed only there. Device 0 is
            ' selected first so that BASS_Free releases the "no sound" device set up in
            ' Global_Init.
            AsioDriver.DisposeBuffers()
            Bass.BassModule.BASS_SetDevice(0)
            Bass.BassModule.BASS_Free()
        End If
        AsioDriver = Nothing
        If WDM IsNot Nothing Then WDM.Global_Free()
        WDM = Nothing
        ASIOInputs.Clear()
        ASIOOutputs.Clear()
    End Sub
#End Region

#Region "Instance: one running graph"
    Public MidiClock As MidiClock
    Private ClockLock As New Object
    Public FastBounceObj As New AE_FastBounce
    Public RecorderOBJ As Recorder
    Public InputChannels As New List(Of AudioChannel)
    Public SubGroupsChannels As New List(Of AudioChannel)
    Public AuxiliarChannels As New List(Of AudioChannel)
    Public MainChannels As New List(Of AudioChannel)
    Public OutputChannels As New List(Of OutputChannel)
    Public VSTInstruments As New List(Of VSTFx)
    ''' <summary>
    ''' Starts at the position given to Init and grows by ASIO_BufferSize after each block of a
    ''' moving run mode.
    ''' </summary>
    Public PlaybackSamplePos As Long
    Public ErrorString As String = ""
    ''' <summary>False while a driver prefills or a bounce renders, True while the driver thread runs.</summary>
    Public ASYNCMode As Boolean
    Public Event evMessageToHost(ByVal Message As MessageToHostENUM, ByRef ReturnValue As Integer)

    Private wIsRunning As Boolean
    Private wInitialized As Boolean
    Private wCurrentRunMode As EngineRunMode_ENUM = EngineRunMode_ENUM.Idle
    Private TempoMapIndex As Integer
    ''' <summary>
    ''' Counts the blocks processed while the timeline stands still. Its lowest bit is added to the
    ''' sample position in bufferSwitch.
    ''' </summary>
    Private IdleBlock As Long
    ''' <summary>
    ''' Held for the whole of bufferSwitch and by Stop and ChangeMode, so a channel is never stopped
    ''' or switched to another mode in the middle of a block.
    ''' </summary>
    Private ProcessLock As New Object
    Private SavedChannelsStatus As New List(Of AE_Util.ChannelStatusSnapshot)

    Public Sub New()
        MidiClock = New MidiClock(ClockLock)
        FastBounceObj.AudioEngine = Me
    End Sub

    Public ReadOnly Property IsRunning As Boolean
        Get
            Return wIsRunning
        End Get
    End Property
    Public ReadOnly Property Initialized As Boolean
        Get
            Return wInitialized
        End Get
    End Property
    Public ReadOnly Property CurrentRunMode As EngineRunMode_ENUM
        Get
            Return wCurrentRunMode
        End Get
    End Property

    Private Iterator Function AllChannels() As IEnumerable(Of AudioChannel)
        For Each List In {InputChannels, SubGroupsChannels, AuxiliarChannels, MainChannels}
            For Each Chn In List
                Yield Chn
            Next
        Next
    End Function

    ''' <summary>
    ''' Prepares every channel, instrument and output for RunMode from SamplePosition and opens the
    ''' driver side (device buffers, bounce encoder). Returns False with ErrorString set on failure.
    ''' </summary>
    Public Function Init(ByVal RunMode As EngineRunMode_ENUM, ByVal SamplePosition As Long) As Boolean
        ' Any previous run is stopped and freed with TemporaryRelease, so what it keeps can be
        ' reused by the channels of this run.
        If wIsRunning Then [Stop]()
        If wInitialized Then Free(True, False)
        ErrorString = ""
        wCurrentRunMode = RunMode
        PlaybackSamplePos = SamplePosition
        MidiClock.SampleRate = SampleRate
        MidiClock.Init(SamplePosition)
        ' The clock is shared by all automation lanes, so they turn samples into beats with this
        ' engine's tempo map. The engine that called Init last wins.
        AutomationClass.Clock = MidiClock
        TempoMapIndex = 0
        PlaybackBeatPos = MidiClock.GetBeatN_From_Sample(SamplePosition, TempoMapIndex)
        IdleBlock = 0

        For Each Chn In AllChannels()
            If Chn.Init(SamplePosition, ASIO_BufferSize, SampleRate, False) = False Then
                ErrorString = Chn.ErrorString
                Return False
            End If
        Next
        For Each Vsti In VSTInstruments
            Vsti.Init(SamplePosition, ASIO_BufferSize, SampleRate, False)
            For Each Mc In Vsti.MidiInputs
                Mc.Init(SamplePosition, ASIO_BufferSize, SampleRate)
            Next
        Next
        For Each OutChn In OutputChannels
            If OutChn.Init(SamplePosition, ASIO_BufferSize, SampleRate, False) = False Then
                ErrorString = OutChn.ErrorString
                Return False
            End If
        Next
        ' Runs after every channel and MIDI input has been prepared, so the Mode chosen here is
        ' the one they start with.
        SetChannelsMode()

        Dim Ok As Boolean
        If RunMode = EngineRunMode_ENUM.FastBounce Then
            ' The position is converted with CInt, so beyond 2,147,483,647 samples (about 13.5
            ' hours at 44100 Hz) this line throws OverflowException.
            Ok = FastBounceObj.Init(CInt(SamplePosition))
            If Not Ok Then ErrorString = FastBounceObj.ErrorStr
        ElseIf DriverMode = DriverMode_Enum.ASIO Then
            ' CreateBuffers registers bufferSwitch as the driver's block callback. AndAlso skips
            ' the call when Global_Init did not open a driver.
            Ok = AsioDriver IsNot Nothing AndAlso AsioDriver.CreateBuffers(ASIO_BufferSize, AddressOf bufferSwitch)
            If Ok Then
                For Each Dev In ASIOInputs.Concat(ASIOOutputs)
                    ' Each device keeps the pointers to both halves of the driver's double buffer.
                    ' The DoubleBufferIndex passed to bufferSwitch (0 or 1) picks one of them.
                    Dev.ASIO_Buffer(0) = AsioDriver.GetBuffer(Dev.ASIO_ChannelNumber, Dev.isInput, 0)
                    Dev.ASIO_Buffer(1) = AsioDriver.GetBuffer(Dev.ASIO_ChannelNumber, Dev.isInput, 1)
                Next
            Else
                ErrorString = "ASIO driver not initialized"
            End If
        Else
            Ok = WDM IsNot Nothing
            If Ok Then
                WDM.AudioEngine = Me
                Ok = WDM.Init(RunMode, CInt(SamplePosition))
            End If
            If Not Ok Then ErrorString = "Error initializing the audio device"
        End If
        If Not Ok Then
            ' Only the graph is released. wInitialized stays False, so a later Free returns
            ' without touching the driver.
            FreeGraph(False)
            Return False
        End If
        wInitialized = True
        RunningEngine = Me
        Return True
    End Function

    ''' <summary>
    ''' Starts the graph and the driver. A bounce runs here to its end (the export dialog calls Start).
    ''' </summary>
    Public Function Start() As Boolean
        If Not wInitialized Then Return False
        For Each Chn In AllChannels()
            Chn.Start()
        Next
        For Each Vsti In VSTInstruments
            Vsti.Start()
            For Each Mc In Vsti.MidiInputs
                Mc.Start()
            Next
        Next
        For Each OutChn In OutputChannels
            OutChn.Start()
        Next
        wIsRunning = True
        ' A bounce starts no driver and the method reports True whatever the bounce does.
        If wCurrentRunMode = EngineRunMode_ENUM.FastBounce Then
            FastBounceObj.Start()
            Return True
        ElseIf DriverMode = DriverMode_Enum.ASIO Then
            ASYNCMode = True
            ' IsRunning follows the driver's answer, after the channels have already been started.
            wIsRunning = AsioDriver.Start()
        Else
            wIsRunning = WDM.Start()
        End If
        Return wIsRunning
    End Function

    Public Sub [Stop]()
        ' The driver is stopped before ProcessLock is taken. Taking the lock then waits for a
        ' block still in progress to finish before the recorder and channels are stopped.
        If wCurrentRunMode = EngineRunMode_ENUM.FastBounce Then
            If wInitialized Then FastBounceObj.Stop()
        ElseIf DriverMode = DriverMode_Enum.ASIO Then
            If AsioDriver IsNot Nothing Then AsioDriver.Stop()
        ElseIf WDM IsNot Nothing AndAlso wInitialized Then
            WDM.Stop()
        End If
        SyncLock ProcessLock
            wIsRunning = False
            If RecorderOBJ IsNot Nothing Then RecorderOBJ.StopRecording()
            For Each Chn In AllChannels()
                Chn.Stop()
            Next
            For Each Vsti In VSTInstruments
                ' Each instrument's MIDI inputs are stopped before the instrument, the reverse of
                ' the order used in Start.
                For Each Mc In Vsti.MidiInputs
                    Mc.Stop()
                Next
                Vsti.Stop()
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Releases what Init took. TemporaryRelease keeps what a following Init can reuse (open files);
    ''' FreeDriver also releases the driver's buffers.
    ''' </summary>
    Public Sub Free(ByVal TemporaryRelease As Boolean, ByVal FreeDriver As Boolean)
        ' Stopping comes first, so Free on a running engine also stops it. On an engine that was
        ' never initialised, Free does nothing after that.
        If wIsRunning Then [Stop]()
        If Not wInitialized Then Return
        If wCurrentRunMode = EngineRunMode_ENUM.FastBounce Then
            FastBounceObj.Free()
        ElseIf DriverMode = DriverMode_Enum.ASIO Then
            ' When FreeDriver is False, as in the call from Init, the ASIO buffers stay allocated.
            If FreeDriver AndAlso AsioDriver IsNot Nothing Then AsioDriver.DisposeBuffers()
        ElseIf WDM IsNot Nothing Then
            WDM.Free()
        End If
        FreeGraph(TemporaryRelease)
        wInitialized = False
        If RunningEngine Is Me Then RunningEngine = Nothing
    End Sub

    Private Sub FreeGraph(ByVal TemporaryRelease As Boolean)
        ' Outputs are released before the channels they read from.
        For Each OutChn In OutputChannels
            OutChn.Free(TemporaryRelease)
        Next
        For Each Chn In AllChannels()
            Chn.Free(TemporaryRelease)
        Next
    End Sub

    ''' <summary>Switches between play and record while running (punch in/out).</summary>
    Public Sub ChangeMode(ByVal NewMode As EngineRunMode_ENUM)
        ' Because the lock is held, the new mode takes effect between two blocks. Switching to Rec
        ' makes the next block reach the recorder.
        SyncLock ProcessLock
            wCurrentRunMode = NewMode
            SetChannelsMode()
        End SyncLock
    End Sub

    Private Sub SetChannelsMode()
        ' Test counts as idle: channels get Idle mode, in which AudioChannel skips its disk
        ' readers, and MIDI inputs get IdleMode.
        Dim Idle As Boolean = wCurrentRunMode = EngineRunMode_ENUM.Idle OrElse wCurrentRunMode = EngineRunMode_ENUM.Test
        For Each Chn In AllChannels()
            Chn.Mode = If(Idle, AudioChannelMode_Enum.Idle, AudioChannelMode_Enum.PlaybackOrRecording)
        Next
        For Each Vsti In VSTInstruments
            For Each Mc In Vsti.MidiInputs
                Mc.IdleMode = Idle
            Next
        Next
    End Sub

    ''' <summary>
    ''' Processes one block into half DoubleBufferIndex of the device buffers. Called by the driver
    ''' thread, by a driver's prefill and by the bounce loop.
    ''' </summary>
    Public Sub bufferSwitch(ByVal DoubleBufferIndex As Integer, ByVal DirectProcess As Integer)
        SyncLock ProcessLock
            ' The block length is always the engine's ASIO_BufferSize, whoever calls.
            Dim n As Integer = ASIO_BufferSize
            Dim Moving As Boolean = wCurrentRunMode = EngineRunMode_ENUM.Play OrElse wCurrentRunMode = EngineRunMode_ENUM.Rec OrElse wCurrentRunMode = EngineRunMode_ENUM.FastBounce
            ' While idle the timeline stands still, but each block must still count as new for the
            ' objects that keep the last block they were asked for (live inputs, instruments), so the
            ' sample number alternates between the position and the next sample.
            Dim Pos As Long = PlaybackSamplePos
            If Not Moving Then
                ' For example, at PlaybackSamplePos 1000 the idle blocks are requested at 1000,
                ' 1001, 1000, 1001 and so on. AudioChannel returns its stored block when asked for
                ' the same sample number twice, so this alternation makes it recompute each block.
                Pos += IdleBlock And 1
                IdleBlock += 1
            End If

            ' In a bounce no driver fills the device buffers, so the live inputs are not read.
            ' Inputs that no channel references are skipped.
            If DriverMode = DriverMode_Enum.ASIO AndAlso wCurrentRunMode <> EngineRunMode_ENUM.FastBounce Then
                For Each Dev In ASIOInputs
                    If Dev.AsioInputOBJ.ReferenceCounter > 0 Then ReadAsioInput(Dev, DoubleBufferIndex, n)
                Next
            End If
            ' Instruments are pulled first, then the channels, then the outputs. Each output
            ' writes its block to its devices as soon as it has pulled it.
            For Each Vsti In VSTInstruments
                Vsti.RequestData(Pos, n)
            Next
            For Each Chn In AllChannels()
                Chn.RequestData(Pos, n)
            Next
            For Each OutChn In OutputChannels
                OutChn.RequestData(Pos, n)
                OutChn.WriteToDevices(DoubleBufferIndex, n)
            Next
            ' The recorder runs after the outputs and gets the same Pos the channels were asked
            ' for.
            If wCurrentRunMode = EngineRunMode_ENUM.Rec AndAlso RecorderOBJ IsNot Nothing Then
                RecorderOBJ.Process(Pos, n)
            End If
            If Moving Then
                ' For example, a 512-sample block at 0 moves the position to 512. The beat is then
                ' recomputed for the automation captions.
                PlaybackSamplePos += n
                PlaybackBeatPos = MidiClock.GetBeatN_From_Sample(PlaybackSamplePos, TempoMapIndex)
            End If
        End SyncLock
    End Sub

    Private Shared Sub ReadAsioInput(ByVal Dev As DeviceID, ByVal Index As Integer, ByVal n As Integer)
        Dim Src As IntPtr = Dev.ASIO_Buffer(Index)
        ' The three integer formats are converted to floats. Any other sample type is copied as
        ' raw 32-bit floats, n of them.
        Select Case Dev.ASIO_SampleType
            Case ASIOSampleType.ASIOSTInt16LSB
                AudioDataConversion.Convert_ASIOSTInt16LSB_to_Float(n, Src, Dev.AsioInputOBJ.Buffer)
            Case ASIOSampleType.ASIOSTInt24LSB
                AudioDataConversion.Convert_ASIOSTInt24LSB_to_Float(n, Src, Dev.AsioInputOBJ.Buffer)
            Case ASIOSampleType.ASIOSTInt32LSB
                AudioDataConversion.Convert_ASIOSTInt32LSB_to_Float(n, Src, Dev.AsioInputOBJ.Buffer)
            Case Else
                Runtime.InteropServices.Marshal.Copy(Src, Dev.AsioInputOBJ.Buffer, 0, n)
        End Select
    End Sub

    Public Sub Util_AddOutputChannel(ByVal OutChn As OutputChannel)
        ' No duplicate check is made. The output is prepared only by the next Init.
        OutputChannels.Add(OutChn)
    End Sub

    ''' <summary>Remembers which input channels are enabled and disables them, until Util_RestoreChannelsStatus.</summary>
    Public Sub Util_SaveChannelsStatus()
        ' A second call before Util_RestoreChannelsStatus replaces the snapshot and records every
        ' input channel as disabled.
        SavedChannelsStatus.Clear()
        For Each Chn In InputChannels
            SavedChannelsStatus.Add(New AE_Util.ChannelStatusSnapshot(Chn.Enabled, Chn.ObjectID))
            Chn.Enabled = False
        Next
    End Sub

    Public Sub Util_RestoreChannelsStatus()
        For Each Saved In SavedChannelsStatus
            For Each Chn In InputChannels
                ' Channels are matched by ObjectID, so channels removed in between are skipped and
                ' channels added in between keep their current state.
                If Chn.ObjectID = Saved.ChannelID Then Chn.Enabled = Saved.Enabled
            Next
        Next
        SavedChannelsStatus.Clear()
    End Sub

#End Region

End Class
