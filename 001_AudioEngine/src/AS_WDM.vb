' Drives audio through BASS: one stereo push stream for output, and any number of stereo recording
' devices, each shown as separate left and right DeviceID entries in AE.ASIOOutputs and
' AE.ASIOInputs. The calls must run in this order: LoadDeviceList, Global_Init, then Init, Start
' and Stop, with Free before a later Init and Global_Free at the end. Init pins each device's
' sample array and places its addresses in ASIO_Buffer, and Start primes the output and launches a
' worker thread. Each worker round reads and splits recorded audio, calls
' AudioEngine.bufferSwitch, interleaves the two Int16 output arrays with the volume factor and
' pushes the block to the stream, then waits while too much is queued. ThreadStatus is a separate
' small holder that accepts one task at a time.
Imports AudioEngine.ASIO
Imports AudioEngine.Bass.BassModule

Public Class AE_WDM
    ''' <summary>
    ''' Must be set before Start, because Start and the worker thread call its bufferSwitch and
    ''' toggle its ASYNCMode.
    ''' </summary>
    Public AudioEngine As AE
    ''' <summary>
    ''' Init sets this to the latency BASS reports for the device plus the playback buffer length in
    ''' milliseconds.
    ''' </summary>
    Public LatencyMS As Int32
#Region "Config"
    Public Shared WDM_SampleFreq As Int32 = 44100
    ''' <summary>
    ''' Number of ASIO_BufferSize blocks in the playback buffer. Init may raise it to cover BASS's
    ''' minimum buffer, and Start and the worker push this many blocks per round.
    ''' </summary>
    Public Shared WDM_BufferMul As Int32 = 4

    Public Shared WDMSettings As New WDM.WDMSettings
    ''' <summary>
    ''' Every output sample is multiplied by this in InterleaveOutArray and converted back to Int16,
    ''' so a factor above 1.0 can push loud samples past the Int16 range, where the conversion
    ''' raises an overflow.
    ''' </summary>
    Public Shared WDM_VolumeFactor As Double = 1.0
    ''' <summary>List of wdm output devices.</summary>
    Public Shared WDM_OutputDeviceList As List(Of String)
#End Region


    ''' <summary>Load the Device List.</summary>
    Public Shared Sub LoadDeviceList()

        ' The list is rebuilt on every call. Entry n corresponds to BASS device n+1 because
        ' enumeration starts at 1, and Global_Init relies on that mapping.
        WDM_OutputDeviceList = New List(Of String)
        WDM_OutputDeviceList.Clear()

        Dim devN As Integer
        Dim deviceInfo As BASS_DEVICEINFO
        devN = 1
        Do While BASS_GetDeviceInfo(devN, deviceInfo) <> 0
            Dim s As String = Runtime.InteropServices.Marshal.PtrToStringAnsi((deviceInfo.name))
            WDM_OutputDeviceList.Add(s)
            devN += 1
        Loop

    End Sub

    ''' <summary>
    ''' -1000 means Global_Init has not run yet. Global_Init refuses to run twice, and Global_Free
    ''' does nothing while DeviceN holds this value.
    ''' </summary>
    Private DeviceN As Int32 = -1000
    ''' <summary>Initialize BASS devices.</summary>
    ''' <param name="hWnd">Handle of the control/form.</param>
    Public Function Global_Init(ByVal hWnd As Integer) As Boolean
        If DeviceN <> -1000 Then Throw New Exception("Global_Init::WDM already initialized")
        If WDM_OutputDeviceList Is Nothing Then Throw New Exception("Call LoadDeviceList First")

        ' Names are compared case-insensitively. With no match DeviceN stays -1, which BASS_Init
        ' takes as the default output device; a setting of "speakers" matching list entry 0
        ' "Speakers" gives device 1.
        DeviceN = -1
        For n As Int32 = 0 To WDM_OutputDeviceList.Count - 1
            If LCase(WDM_OutputDeviceList(n)) = LCase(WDMSettings.DeviceName) Then
                DeviceN = n + 1
                Exit For
            End If
        Next

        If BASS_Init(DeviceN, WDM_SampleFreq, 0, hWnd, 0) = False Then Return False
        BASS_SetConfig(66, 1)

        'Cambio para que considere el device 0
        DeviceN = BASS_GetDevice()


        ' DeviceN now holds the device BASS actually opened, read back with BASS_GetDevice, so
        ' later calls can select it by number even when -1 was requested. InterleaveOutArray reads
        ' output item 0 as left and item 1 as right, and each array holds 22051 samples.
        Dim L As New DeviceID
        L.WDM_DeviceIndex = DeviceN
        L.WDM_ChannelNumber = 0
        L.DisplayName = "Output L"
        L.ASIO_SampleType = ASIOSampleType.ASIOSTInt16LSB
        L.AsioOutputOBJ = New ASIOReferenceCounter()
        L.WDM_BufferArrayINT16 = New Int16(22050) {}
        AE.ASIOOutputs.Add(L)

        ' Clone copies the left entry's settings, then the counter and the array are replaced so
        ' the two channels share neither.
        L = CType(L.Clone, DeviceID)
        L.WDM_ChannelNumber = 1
        L.DisplayName = "Output R"
        L.AsioOutputOBJ = New ASIOReferenceCounter()
        L.WDM_BufferArrayINT16 = New Int16(22050) {}
        AE.ASIOOutputs.Add(L)

        '******************************************************************************
        'para encontrar el numero de dispositivos de entrada 
        '******************************************************************************
        Dim total_channels As Int32
        Dim inputLatency As Int32
        Dim chCount As Int32
        Dim ir As BASS_DEVICEINFO
        Dim dev As DeviceID
        Dim DeviceName As String
        Dim recordDeviceN As Int32
        recordDeviceN = 0
        ' Recording device numbers are probed from 0 until BASS reports no device; only enabled
        ' devices produce entries.
        While BASS_RecordGetDeviceInfo(recordDeviceN, ir)
            If (ir.flags And BASS_DEVICE_ENABLED) <> 0 Then
                ' total_channels is fixed at 2, so every accepted device yields a LEFT and a RIGHT
                ' entry with the same WDM_DeviceIndex.
                total_channels = 2
                Dim isPnaPDevice As Boolean = False
                ' When flag bit 8 is set, the latency probe is skipped and 0 is used. Otherwise a
                ' probe result of -1 (the device could not be opened or its capture start threw)
                ' drops the device.
                If (ir.flags And 8) <> 0 Then
                    inputLatency = 0
                    isPnaPDevice = True
                Else
                    inputLatency = util_GetDeviceLatency(recordDeviceN, chCount)
                End If
                If inputLatency <> -1 Then
                    DeviceName = Runtime.InteropServices.Marshal.PtrToStringAnsi((ir.name))
                    dev = New DeviceID
                    dev.WDM_RecordLatencyMS = inputLatency
                    dev.isInput = True
                    dev.DeviceName = DeviceName
                    dev.DisplayName = DeviceName & CStr(IIf(total_channels > 1, " LEFT", ""))
                    dev.WDM_DeviceIndex = recordDeviceN
                    dev.WDM_ChannelNumber = 0
                    dev.WDM_DeviceInfo.Info = ir
                    ' Inputs are captured as 32-bit floats; stereo frames land interleaved in
                    ' WDM_BufferArrayFLOAT before GetInputDevicesData splits them.
                    dev.ASIO_SampleType = ASIOSampleType.ASIOSTFloat32LSB
                    dev.AsioInputOBJ = New ASIOReferenceCounter()
                    dev.WDM_BufferArrayFLOAT = New Single(22050) {}
                    AE.ASIOInputs.Add(dev)
                    If total_channels > 1 Then
                        dev = CType(dev.Clone, DeviceID)
                        dev.WDM_RecordLatencyMS = inputLatency
                        dev.DisplayName = DeviceName & " RIGHT"
                        dev.WDM_ChannelNumber = 1
                        dev.AsioInputOBJ = New ASIOReferenceCounter()
                        dev.WDM_BufferArrayFLOAT = New Single(22050) {}
                        AE.ASIOInputs.Add(dev)
                    End If
                End If
            End If
            recordDeviceN += 1
            ir = Nothing
        End While
        ' This counts every probed device number, including disabled and dropped ones, so Start
        ' and GetInputDevicesData can size arrays indexed by WDM_DeviceIndex from it.
        Me.totalInputDevices = recordDeviceN
        util_RenameDuplicate_AsioInputs()
        ' Leaves BASS's current device at 0; Init switches back to DeviceN before it creates the
        ' stream.
        BASS_SetDevice(0)
        Return True
    End Function
    Private totalInputDevices As Int32
    '******************************************************************************
    '; Rename duplicate displayname
    '******************************************************************************
    Private Sub util_RenameDuplicate_AsioInputs()
        ' Each entry keeps its own name and later duplicates get numbered suffixes. Three entries
        ' named "Mic LEFT" become "Mic LEFT", "Mic LEFT (1)" and "Mic LEFT (2)" on the pass with n
        ' = 0, and later passes find no more matches.
        For n As Int32 = 0 To AE.ASIOInputs.Count - 1
            Dim s As String = AE.ASIOInputs(n).DisplayName
            Dim cont As Int32 = 1
            For n2 As Int32 = 0 To AE.ASIOInputs.Count - 1
                If n <> n2 Then
                    If AE.ASIOInputs(n2).DisplayName = s Then
                        AE.ASIOInputs(n2).DisplayName = AE.ASIOInputs(n2).DisplayName & " (" & CStr(cont) & ")"
                        cont += 1
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Opens the recording device, starts a 2-channel capture at WDM_SampleFreq and polls until the
    ''' channel first reports data; the elapsed TickCount milliseconds are the latency. It returns
    ''' -1 when the device cannot be initialized or selected, or when the start throws, and frees
    ''' the recording device once it was selected.
    ''' </summary>
    Private Function util_GetDeviceLatency(ByVal DeviceIndex As Integer, ByRef ChannelCount As Integer) As Integer
        Dim info As BASS_RECORDINFO
        Dim inputLatency As Integer = -1
        Dim recordHandle As Integer
        If BASS_RecordInit(DeviceIndex) Then
            If BASS_RecordSetDevice(DeviceIndex) = 1 Then

                ChannelCount = 2
                If BASS_RecordGetInfo(info) Then
                    ' ChannelCount takes the top byte of formats, and stays 2 if
                    ' BASS_RecordGetInfo fails.
                    ChannelCount = CInt(CType(((info.formats >> 24) And 255), UInt32))
                End If
                recordHandle = 0
                Try
                    recordHandle = BASS_RecordStart(WDM_SampleFreq, 2, 256, Nothing, 0)
                Catch excep As Exception
                    BASS_RecordFree()
                    Return -1
                End Try

                If recordHandle Then
                    BASS_ChannelPlay(recordHandle, False)
                    System.Threading.Thread.Sleep(2)
                    Dim sampleCount As Int32
                    ' Timing starts after the 2 ms sleep: data first seen 15 ms after ti gives a
                    ' latency of 15.
                    Dim ti As Int32 = Environment.TickCount
                    Do
                        sampleCount = BASS_ChannelGetData(recordHandle, IntPtr.Zero, 0)
                    Loop While sampleCount = 0
                    inputLatency = Environment.TickCount - ti
                    BASS_ChannelStop(recordHandle)
                End If
                BASS_RecordFree()
            End If
            Return inputLatency
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Frees the BASS output device chosen in Global_Init, and only after Global_Init has run.
    ''' </summary>
    Public Sub Global_Free()
        If DeviceN = -1000 Then Exit Sub
        BASS_SetDevice(DeviceN)
        BASS_Free()
    End Sub

    ''' <summary>
    ''' Block index passed to bufferSwitch, InterleaveOutArray and PutDataToStream. This class only
    ''' ever sets it to 0, so the first ASIO_BufferSize samples of each output array are the ones
    ''' played.
    ''' </summary>
    Private CurBuffer As Int32 = 0
    Public Function Init(ByVal RunMode As AE.EngineRunMode_ENUM, ByVal SamplePosition As Int32) As Boolean
        Dim number_of_devices As Int32

        CurBuffer = 0

        ' A stream left from an earlier Init is released first. Init returns False if DeviceN
        ' cannot be selected or the push stream cannot be created.
        If outStream <> 0 Then BASS_StreamFree(outStream)
        outStream = 0

        If BASS_SetDevice(DeviceN) <> 0 Then
            outStream = BASS_StreamCreate(WDM_SampleFreq, 2, 0, STREAMPROC_PUSH, 0)
        End If
        If outStream = 0 Then Return False

        Dim inf As BASS_INFO
        BASS_GetInfo(inf)
        LatencyMS = inf.latency

        Dim bufferLenMs As Int32 'milliseconds
        Dim bufferLenSamples As Int32 'number of samples
        Dim latency As Int32
        ' Example: with ASIO_BufferSize 256, multiplier 4 and minbuf 40 ms at 44100 Hz, 1024
        ' samples is less than 1764, so the multiplier becomes 1764 \ 256 + 1 = 7 and the buffer
        ' 1792 samples.
        bufferLenSamples = AE.ASIO_BufferSize * WDM_BufferMul
        ' minbuf is in milliseconds; the multiplier grows to the first whole number of blocks above it.
        If bufferLenSamples < CLng(inf.minbuf) * WDM_SampleFreq \ 1000 Then
            WDM_BufferMul = (CLng(inf.minbuf) * WDM_SampleFreq \ 1000) \ AE.ASIO_BufferSize + 1
            bufferLenSamples = AE.ASIO_BufferSize * WDM_BufferMul
        End If

        ' Continuing the example, 1792 samples are about 40.6 ms, rounded to 41 ms for the BASS
        ' buffer and added to LatencyMS.
        bufferLenMs = CInt((bufferLenSamples * (1000.0 / WDM_SampleFreq)))
        BASS_SetConfig(BassConfig.BASS_CONFIG_BUFFER, bufferLenMs)
        LatencyMS += bufferLenMs

        latency = CInt((bufferLenSamples * (1000.0 / WDM_SampleFreq))) \ 5

        ' The update period is a quarter of the buffer length, 41 \ 4 = 10 ms in the example.
        BASS_SetConfig(BassConfig.BASS_CONFIG_UPDATEPERIOD, CInt((bufferLenSamples * (1000.0 / WDM_SampleFreq))) \ 4)

        BASS_SetDevice(0)
        GC.Collect(2, GCCollectionMode.Forced)

        ' Pins each array and publishes two addresses, element 0 and element ASIO_BufferSize, as
        ' the two halves in ASIO_Buffer. The pins stay until Free, which means Free must run
        ' before the next Init.
        For n As Int32 = 1 To 2
            Dim tDev As List(Of DeviceID)
            If n = 1 Then tDev = AE.ASIOInputs Else tDev = AE.ASIOOutputs
            For Each dev As DeviceID In tDev
                If dev.isInput = False Then
                    dev.WDM_GCHandle = Runtime.InteropServices.GCHandle.Alloc(dev.WDM_BufferArrayINT16, Runtime.InteropServices.GCHandleType.Pinned)
                    dev.ASIO_Buffer(0) = Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, 0)
                    dev.ASIO_Buffer(1) = Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, AE.ASIO_BufferSize)
                Else
                    ' An input array still pinned from an earlier Init is treated as an error
                    ' rather than pinned twice.
                    If dev.WDM_GCHandle.IsAllocated Then Throw New Exception("Input dev.WDM_GCHandle Already allocated")
                    dev.WDM_GCHandle = Runtime.InteropServices.GCHandle.Alloc(dev.WDM_BufferArrayFLOAT, Runtime.InteropServices.GCHandleType.Pinned)
                    dev.ASIO_Buffer(0) = Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, 0)
                    dev.ASIO_Buffer(1) = Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, AE.ASIO_BufferSize)
                    dev.AsioInputOBJ.Init(AE.ASIO_BufferSize)
                End If
            Next
        Next

        ' Any worker from a previous run is joined before a new thread object is created. Start
        ' creates a thread again if this one is no longer in the Unstarted state.
        pvEndThread()

        wThread = New Threading.Thread(AddressOf ThreadProc)
        ' Only inputs with a reference count above zero are opened. BASS_ERROR_ALREADY is accepted
        ' because a device's LEFT and RIGHT entries open the same device number; any other failure
        ' shows a message box and returns False.
        For Each dev As DeviceID In AE.ASIOInputs
            dev.WDM_RecordHandle = 0
            If dev.AsioInputOBJ.ReferenceCounter > 0 Then
                dev.Initialized = False
                If BASS_RecordInit(dev.WDM_DeviceIndex) = 0 Then
                    If BASS_ErrorGetCode() <> Errors.BASS_ERROR_ALREADY Then
                        MsgBox("Error opening Input device")
                        Return False
                    End If
                End If
                dev.Initialized = True
                number_of_devices += 1
            End If
        Next
        For Each dev As DeviceID In AE.ASIOOutputs
            If dev.AsioOutputOBJ.ReferenceCounter > 0 Then
                dev.Initialized = True
                number_of_devices += 1
            End If
        Next

        ' The result is -1 only when nothing was counted, so Init returns True when at least one
        ' input or output has a reference.
        number_of_devices -= 1
        ' ReDim gives ASIO_BufferSize*2+1 elements, enough for one interleaved stereo block (513
        ' for 256 frames).
        ReDim outArray(AE.ASIO_BufferSize * 2)
        Return number_of_devices <> -1
    End Function

    ''' <summary>
    ''' Sets the stop flag and waits for the worker to finish its current round. The flag stays True
    ''' until Start clears it.
    ''' </summary>
    Private Sub pvEndThread()
        endThread = True
        If wThread IsNot Nothing Then
            If wThread.IsAlive Then
                wThread.Join()
                wThread = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stops the worker, releases every pinned array so that a later Init can pin them again, and
    ''' frees the recording devices of the input entries.
    ''' </summary>
    Public Function Free() As Boolean
        pvEndThread()

        For n As Int32 = 1 To 2
            Dim tDev As List(Of DeviceID)
            If n = 1 Then tDev = AE.ASIOInputs Else tDev = AE.ASIOOutputs
            For Each dev As DeviceID In tDev
                If dev.WDM_GCHandle.IsAllocated Then dev.WDM_GCHandle.Free()
                If dev.isInput Then
                    If BASS_RecordSetDevice(dev.WDM_DeviceIndex) = 1 Then
                        BASS_RecordFree()
                    End If
                End If
            Next
        Next
        Return True
    End Function
    Public Function Start() As Boolean
        Dim bfed As Int32
        endThread = False

        ' WDM_BufferMul blocks are generated and queued before playback begins, which fills the
        ' buffer length Init configured. ASYNCMode is False only during this priming.
        AudioEngine.ASYNCMode = False

        CurBuffer = 0
        With AudioEngine
            For n As Int32 = 1 To WDM_BufferMul
                .bufferSwitch(CurBuffer, 1)
                InterleaveOutArray(CurBuffer)
                PutDataToStream(CurBuffer)
            Next
        End With
        AudioEngine.ASYNCMode = True

        ' Indexed by WDM_DeviceIndex. A device's first entry starts the capture and stores its
        ' handle here, and its other channel entry reuses that handle, so each device is recorded
        ' once. Any failed start makes Start return False.
        Dim RecordchHandleBuffer(totalInputDevices + 1) As Int32
        For Each dev As DeviceID In AE.ASIOInputs
            If dev.Initialized And dev.WDM_RecordHandle = 0 Then
                If RecordchHandleBuffer(dev.WDM_DeviceIndex) = 0 Then
                    'nuevo device
                    BASS_RecordSetDevice(dev.WDM_DeviceIndex)
                    Try
                        dev.WDM_RecordHandle = BASS_RecordStart(WDM_SampleFreq, 2, 256, Nothing, 0)
                    Catch ex As Exception
                        dev.WDM_RecordHandle = 0
                    End Try
                    RecordchHandleBuffer(dev.WDM_DeviceIndex) = dev.WDM_RecordHandle
                Else
                    'el device ya fue inicializado uar su responsabilidad
                    dev.WDM_RecordHandle = RecordchHandleBuffer(dev.WDM_DeviceIndex)
                End If
                If dev.WDM_RecordHandle = 0 Then Return False
            End If
        Next
        ' The current recording device is restored after the loops below, which switch between
        ' devices.
        Dim currentDevice As Int32 = BASS_RecordGetDevice()


        Dim ready As Boolean
        Dim sampleCount As Int32
        Dim tickStart As Int32

        Dim RecordChHandleL(RecordchHandleBuffer.Count - 1) As Int32
        Dim firstInputL As Int32 = -1
        tickStart = Environment.TickCount


        ' Polls every started capture until each has data, recording the milliseconds from
        ' tickStart to its first data. For example, device 1 ready at 12 ms and device 3 at 30 ms
        ' give bfed = 2 and firstInputL = 12.
        Do
            ready = True
            For n As Int32 = 0 To RecordchHandleBuffer.Count - 1
                If RecordchHandleBuffer(n) <> 0 And RecordChHandleL(n) = 0 Then

                    sampleCount = BASS_ChannelGetData(RecordchHandleBuffer(n), IntPtr.Zero, 0)
                    If sampleCount Then
                        Dim inputLatencyMS As Int32 = Environment.TickCount - tickStart
                        RecordChHandleL(n) = inputLatencyMS
                        bfed += 1
                        If firstInputL = -1 Then firstInputL = inputLatencyMS
                    Else
                        ready = False
                    End If

                End If
            Next
        Loop While Not ready

        'si el numero buffers ready is 1 sets latency zero
        If bfed < 2 Then firstInputL = 0

        ' Latencies become relative to the first device that was ready: in the example, device 1
        ' gets 0 and device 3 gets 18. With a single device firstInputL is 0, so that device keeps
        ' its raw time. Both channel entries of a device receive its value.
        For n As Int32 = 0 To RecordChHandleL.Count - 1
            If RecordChHandleL(n) <> 0 Then
                RecordChHandleL(n) -= firstInputL

                For Each dev As DeviceID In AE.ASIOInputs
                    If dev.WDM_DeviceIndex = n Then
                        dev.WDM_RecordLatencyMS = RecordChHandleL(n)
                    End If
                Next
            End If
        Next

        BASS_RecordSetDevice(currentDevice)
        BASS_ChannelPlay(outStream, 0)
        ' After a Stop the worker is gone or has ended, so a new one is made.
        If wThread Is Nothing OrElse wThread.ThreadState <> Threading.ThreadState.Unstarted Then wThread = New Threading.Thread(AddressOf ThreadProc)
        ' The worker runs above normal priority so that refilling the stream keeps up with
        ' playback.
        wThread.Priority = Threading.ThreadPriority.AboveNormal
        wThread.Start()
        Return True
    End Function
    ''' <summary>
    ''' Output stops first, then the worker is joined, then each capture stops. Clearing
    ''' WDM_RecordHandle makes GetInputDevicesData skip the entry and lets Start open a new capture.
    ''' </summary>
    Public Function [Stop]() As Boolean
        BASS_ChannelStop(outStream)
        pvEndThread()

        For Each dev As DeviceID In AE.ASIOInputs
            If dev.WDM_RecordHandle <> 0 Then
                BASS_RecordSetDevice(dev.WDM_DeviceIndex)
                BASS_ChannelStop(dev.WDM_RecordHandle)
                dev.WDM_RecordHandle = 0
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Each round produces WDM_BufferMul blocks (read input, bufferSwitch, interleave, push), then
    ''' sleeps in 1 ms steps until the queued bytes drop to the threshold. If that takes over 2000
    ''' ms the thread ends by itself, with endThread still False.
    ''' </summary>
    Private Sub ThreadProc()
        Dim bufferLenBytes As Int32
        Dim bufferLenSamples As Int32

        ' Despite its name, bufferLenSamples counts blocks per round, not samples.
        bufferLenSamples = WDM_BufferMul
        bufferLenBytes = BASS_GetConfig(BassConfig.BASS_CONFIG_BUFFER)

        ' The threshold is two rounds of 4-byte stereo Int16 frames: 256 × 7 frames gives 14336
        ' bytes, so the next round is pushed once no more than that is queued.
        bufferLenBytes = (AE.ASIO_BufferSize * WDM_BufferMul * 2 * 2 * 2)

        Do While Not endThread
            For n As Int32 = 1 To bufferLenSamples
                GetInputDevicesData(AE.ASIO_BufferSize)
                AudioEngine.bufferSwitch(CurBuffer, 1)
                InterleaveOutArray(CurBuffer)
                PutDataToStream(CurBuffer)
            Next

            Dim ti As Int32 = Environment.TickCount
            Do While pvGetBassFilledBufferBytes(outStream) > bufferLenBytes
                Threading.Thread.Sleep(1)
                If Environment.TickCount - ti > 2000 Then
                    Exit Sub
                End If
            Loop
        Loop
    End Sub

#Region "Access to the mixer stream"
    Dim outArray() As Int16
    ''' <summary>
    ''' Locking the channel makes both counts come from the same moment. Their sum is the number of
    ''' bytes waiting to play, which ThreadProc compares with its threshold.
    ''' </summary>
    Private Function pvGetBassFilledBufferBytes(ByVal handle As Int32) As Int32
        Static nul As IntPtr
        BASS_ChannelLock(handle, 1)
        pvGetBassFilledBufferBytes = CInt((BASS_ChannelGetData(handle, IntPtr.Zero, 0) + BASS_StreamPutData(handle, nul, 0)))
        BASS_ChannelLock(handle, 0)
    End Function
#End Region

    Private wThread As Threading.Thread
    Private outStream As Int32
    Private endThread As Boolean

    ''' <summary>
    ''' Reads one block per recording device into its pinned float array and splits it into the
    ''' AsioInputOBJ.Buffer arrays of the LEFT and RIGHT entries. processedDevice, indexed by
    ''' WDM_DeviceIndex, stops a device's second entry from reading the device again.
    ''' </summary>
    Private Sub GetInputDevicesData(ByVal RequestedSamples As Int32)
        Dim processedDevice(totalInputDevices + 1) As Boolean

        For Each dev As DeviceID In AE.ASIOInputs
            If dev.Initialized And dev.WDM_RecordHandle <> 0 Then
                If processedDevice(dev.WDM_DeviceIndex) = False Then

                    BASS_RecordSetDevice(dev.WDM_DeviceIndex)

                    Dim count As Int32
                    Dim leftBuffer() As Single
                    Dim rightBuffer() As Single

                    ' Reads straight into the pinned array through ASIO_Buffer(0). The request is
                    ' RequestedSamples stereo float frames of 8 bytes each.
                    count = BASS_ChannelGetData(dev.WDM_RecordHandle, dev.ASIO_Buffer(0), RequestedSamples * 4 * 2)
                    ' When the device has less than a block yet, the rest of the block is silence,
                    ' not the previous block's samples.
                    count = Math.Max(0, count) \ 4
                    ' Example: 256 requested frames ask for 2048 bytes. If 1000 bytes come back,
                    ' that is 250 floats and floats 250 to 511 are cleared; a -1 error result
                    ' counts as 0.
                    If count < RequestedSamples * 2 Then Array.Clear(dev.WDM_BufferArrayFLOAT, count, RequestedSamples * 2 - count)

                    Dim destChannel As Int32
                    ' Whichever entry of the device comes first supplies one side. The loop below
                    ' finds the entry with the same device index and the other channel number for
                    ' the other side.
                    If dev.WDM_ChannelNumber = 0 Then
                        leftBuffer = dev.AsioInputOBJ.Buffer
                        destChannel = 1
                    Else
                        rightBuffer = dev.AsioInputOBJ.Buffer
                        destChannel = 0
                    End If
                    For Each dev2 As DeviceID In AE.ASIOInputs
                        If dev2.WDM_DeviceIndex = dev.WDM_DeviceIndex And dev2.WDM_ChannelNumber = destChannel Then
                            If destChannel = 0 Then
                                leftBuffer = dev2.AsioInputOBJ.Buffer
                            Else
                                rightBuffer = dev2.AsioInputOBJ.Buffer
                            End If
                            Exit For
                        End If
                    Next
                    With dev
                        Dim searchSample As Int32 = 0
                        ' Floats 2n and 2n+1 form frame n, so even floats go left and odd floats
                        ' go right.
                        For n As Int32 = 0 To RequestedSamples - 1
                            leftBuffer(n) = .WDM_BufferArrayFLOAT(searchSample)
                            rightBuffer(n) = .WDM_BufferArrayFLOAT(searchSample + 1)
                            searchSample += 2
                        Next
                    End With

                    processedDevice(dev.WDM_DeviceIndex) = True
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Builds one interleaved stereo Int16 block in outArray, with output entry 0 in the even slots
    ''' and entry 1 in the odd slots, each sample scaled by WDM_VolumeFactor. With ASIO_BufferSize
    ''' 256 and BufferIndex 0, samples 0 to 255 land at 0, 2, ..., 510 and 1, 3, ..., 511.
    ''' </summary>
    Private Sub InterleaveOutArray(ByVal BufferIndex As Int32)
        Dim oL As DeviceID
        Dim [oR] As DeviceID
        Dim endP As Int32 = AE.ASIO_BufferSize * (BufferIndex + 1) - 1

        oL = AE.ASIOOutputs.Item(0)
        Dim aindex As Int32 = 0
        For n As Int32 = AE.ASIO_BufferSize * BufferIndex To endP
            outArray(aindex) = CType(oL.WDM_BufferArrayINT16(n) * WDM_VolumeFactor, Int16)
            aindex += 2
        Next
        oL = Nothing

        [oR] = AE.ASIOOutputs.Item(1)
        aindex = 1
        For n As Int32 = AE.ASIO_BufferSize * BufferIndex To endP
            outArray(aindex) = CType([oR].WDM_BufferArrayINT16(n) * WDM_VolumeFactor, Int16)
            aindex += 2
        Next
        [oR] = Nothing
    End Sub

    ''' <summary>
    ''' Pins outArray only for the call and pushes ASIO_BufferSize*4 bytes, one block of 2-byte
    ''' stereo frames. BASS_StreamPutData copies the data into the stream's queue, so the pin can be
    ''' released right away.
    ''' </summary>
    Private Sub PutDataToStream(ByVal BufferIndex As Int32)
        Dim gchandle As Runtime.InteropServices.GCHandle
        gchandle = Runtime.InteropServices.GCHandle.Alloc(outArray, Runtime.InteropServices.GCHandleType.Pinned)
        BASS_StreamPutData(outStream, Runtime.InteropServices.Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), AE.ASIO_BufferSize * 4 * 1)
        gchandle.Free()
    End Sub


End Class

''' <summary>
''' Holds one pending task and its object. SetTask accepts a new one only while no task is running
''' and returns False otherwise, and EndTask clears the running flag so the next SetTask can
''' succeed.
''' </summary>
Public Class ThreadStatus
    Public Shared ThreadID_Counter As Int32
    Public Enum TaskEnum
        Request_MidiData
        Request_InputAudioData
    End Enum
    Public Task As TaskEnum
    Public wObj As Object
    Private lock As New Object
    Public EndThread As Boolean = False
    Public ReadOnly ThreadID As Int32
    Private wIsRunningTask As Boolean = False
    Public Sub EndTask()
        wIsRunningTask = False
    End Sub
    Public ReadOnly Property IsRunningTask As Boolean
        Get
            Return wIsRunningTask
        End Get
    End Property
    Public Function SetTask(ByVal newTask As TaskEnum, ByVal wObj As Object) As Boolean
        If wIsRunningTask Then Return False
        Me.wObj = wObj
        Me.Task = newTask
        wIsRunningTask = True
        Return True
    End Function

    ''' <summary>
    ''' Each instance takes the next value of the shared ThreadID_Counter, so IDs count up from 0 in
    ''' creation order.
    ''' </summary>
    Public Sub New()
        Me.ThreadID = ThreadID_Counter
        ThreadID_Counter += 1
    End Sub

    Public Task_SampleN As Int32
    Public Task_RequestedSamples As Int32
End Class
