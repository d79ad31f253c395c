''' <summary>
''' A mixer channel: sums its inputs (clips, live inputs, instruments, sends, child channels) into a
''' stereo block, runs its inserts, then applies phase, voice removal, trim, volume, pan and mute with
''' their automation. Each block is computed once; further requests for the same sample number get
''' the stored block. The block before the fader is also given to Out_PreFader for pre-fader sends.
''' </summary>
Public Class AudioChannel
    Inherits DataFlow_ParentClass

    Public Inputs As New List(Of DataFlow_ParentClass)
    Public FXList As New List(Of VSTFx)
    Public AutomationObjs As New List(Of AutomationClass)
    Public Out_PreFader As ChannelMiddleOutput
    Public RecordingSnapshot As New WaveSnapshot
    Public Mode As AudioChannelMode_Enum = AudioChannelMode_Enum.PlaybackOrRecording

    Public Muted As Boolean
    ''' <summary>dB.</summary>
    Public Volume As Double
    ''' <summary>-1 left .. +1 right.</summary>
    Public Pan As Double
    ''' <summary>dB.</summary>
    Public Trim As Double
    Public PhaseInvert As Boolean
    ''' <summary>0 .. 1: how much of the centre (what both sides share) is taken out.</summary>
    Public VoiceRemoval As Double
    ''' <summary>Whether live inputs are heard; they are metered and recorded either way.</summary>
    Public MonitorInput As Boolean
    Public Enabled As Boolean = True

    Public AverageLevel_Left As Double
    Public AverageLevel_Right As Double
    Public REC_AverageLevel_Left As Double
    Public REC_AverageLevel_Right As Double

    Private BufferSize As Integer
    Private PanAuto() As Double

    Public Sub New(ByVal SampleRate As Integer)
        MyBase.New()
        ObjectID = AE.IDCounter
        With DataInfo
            .BitsPerSamples = 32
            .DataMode = DataInfo_Struct.DataMode_Enum.Separate
            .Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
            .SampleDataMode = SampleDataMode_Enum.Float
            .SampleRate = SampleRate
        End With
        TotalChannels = 2
        ObjectType = AudioDataFlow_ObjEnum.Bus
        Out_PreFader = New ChannelMiddleOutput(Me)
    End Sub

    ''' <summary>Adds an input once.</summary>
    Public Sub PlugChannel(ByVal Input As DataFlow_ParentClass)
        SyncLock SyncLockOBJ
            If Not Inputs.Contains(Input) Then Inputs.Add(Input)
        End SyncLock
    End Sub

    ''' <summary>Holds the channel between blocks; pair with UnlockChannel on the same thread.</summary>
    Public Sub LockChannel()
        Threading.Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub UnlockChannel()
        Threading.Monitor.Exit(SyncLockOBJ)
    End Sub

    Public Sub Automation_Add(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Add(AutomationOBJ)
            If BufferSize > 0 Then AutomationOBJ.Init(LastRequestedSample)
        End SyncLock
    End Sub
    Public Sub Automation_Remove(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Remove(AutomationOBJ)
        End SyncLock
    End Sub
    Public Sub Automation_LockChannel()
        Threading.Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub Automation_UnLockChannel()
        Threading.Monitor.Exit(SyncLockOBJ)
    End Sub

    Public Sub Clear_AverageLevel()
        AverageLevel_Left = 0
        AverageLevel_Right = 0
    End Sub
    Public Sub Clear_RecAverageLevel()
        REC_AverageLevel_Left = 0
        REC_AverageLevel_Right = 0
    End Sub

    ''' <summary>Child channels and sends are prepared by the engine itself, the other inputs and the inserts here.</summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        BufferSize = BufferSize_Samples
        ReDim Buffer(BufferSize_Samples * 2 - 1)
        ReDim PanAuto(BufferSize_Samples * 2)
        Out_PreFader.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
        LastRequestedSample = -1
        ' Each run's takes draw from an empty snapshot (the track editor hands data left in it to
        ' the run's previous take).
        RecordingSnapshot.ResetDataCounter(StartSampleN)
        For Each A In AutomationObjs
            A.Init(StartSampleN)
        Next
        For Each Inp In Inputs
            If TypeOf Inp Is AudioChannel OrElse TypeOf Inp Is ChannelMiddleOutput Then Continue For
            If Inp.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) = False AndAlso TypeOf Inp Is AudioEventsData Then
                ErrorString = Inp.ErrorString
                Return False
            End If
        Next
        ' Each insert reads the link before it, as RequestData_Internal hands it on, from its Init on.
        Dim Prev As DataFlow_ParentClass = Me
        For Each Fx In FXList
            If Fx.workMode = VSTFx.workMode_Enum.None Then Fx.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
            Fx.InputObj = Prev
            Fx.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, False)
            Prev = Fx
        Next
        Return True
    End Function

    Public Overrides Function Start() As Boolean
        For Each Inp In Inputs
            If TypeOf Inp Is AudioChannel OrElse TypeOf Inp Is ChannelMiddleOutput Then Continue For
            Inp.Start()
        Next
        For Each Fx In FXList
            If Not Fx.WasStarted Then Fx.Start()
        Next
        Return MyBase.Start()
    End Function

    Public Overrides Function [Stop]() As Boolean
        For Each Inp In Inputs
            If TypeOf Inp Is AudioChannel OrElse TypeOf Inp Is ChannelMiddleOutput Then Continue For
            Inp.Stop()
        Next
        For Each Fx In FXList
            If Fx.WasStarted Then Fx.Stop()
        Next
        Return MyBase.Stop()
    End Function

    ''' <summary>Live inputs stay enabled: whoever plugged them frees them when the channel's input changes.</summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        For Each Inp In Inputs
            If TypeOf Inp Is AudioChannel OrElse TypeOf Inp Is ChannelMiddleOutput OrElse Inp.ObjectType = AudioDataFlow_ObjEnum.HardwareInput Then Continue For
            Inp.Free(TemporaryRelease)
        Next
        Return True
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If SampleNumber = LastRequestedSample Then Return RequestDataResult.Valid
        Dim n As Integer = RequestedSamples
        If Not Enabled Then
            Array.Clear(Buffer, 0, Buffer.Length)
            Return RequestDataResult.ChannelDisabled
        End If
        ' Set first, so an insert that pulls this channel again gets the block as it stands.
        LastRequestedSample = SampleNumber
        Array.Clear(Buffer, 0, n * 2)

        For Each Inp In Inputs
            If Inp.ObjectType = AudioDataFlow_ObjEnum.DiskReader AndAlso Mode = AudioChannelMode_Enum.Idle Then Continue For
            If Inp.RequestData(SampleNumber, n) <> RequestDataResult.Valid Then Continue For
            Dim Src() As Single = Inp.Buffer
            Dim R As Integer = If(Inp.TotalChannels > 1, n, 0)
            If Inp.ObjectType = AudioDataFlow_ObjEnum.HardwareInput Then
                REC_AverageLevel_Left = Math.Max(REC_AverageLevel_Left, AverageOf(Src, 0, n))
                REC_AverageLevel_Right = Math.Max(REC_AverageLevel_Right, AverageOf(Src, R, n))
                If RecordingSnapshot.Enabled Then RecordingSnapshot.AddBlock(Src, R, n, DataInfo.SampleRate)
                If Not MonitorInput Then Continue For
            End If
            For i As Integer = 0 To n - 1
                Buffer(i) += Src(i)
                Buffer(i + n) += Src(i + R)
            Next
        Next

        ' Inserts run in list order, each on the block the previous one left.
        Dim Prev As DataFlow_ParentClass = Me
        For Each Fx In FXList
            Fx.InputObj = Prev
            If Not Fx.WasStarted Then Fx.Start()
            If Fx.RequestData(SampleNumber, n) = RequestDataResult.Valid Then Prev = Fx
        Next
        If Prev IsNot Me Then Array.Copy(Prev.Buffer, Buffer, n * 2)
        Array.Copy(Buffer, Out_PreFader.Buffer, n * 2)

        If PhaseInvert Then
            For i As Integer = 0 To n * 2 - 1
                Buffer(i) = -Buffer(i)
            Next
        End If
        If VoiceRemoval > 0 Then
            For i As Integer = 0 To n - 1
                Dim L As Single = Buffer(i), Rs As Single = Buffer(i + n)
                Buffer(i) = CSng(L - VoiceRemoval * Rs)
                Buffer(i + n) = CSng(Rs - VoiceRemoval * L)
            Next
        End If

        ApplyFader(SampleNumber, n)

        AverageLevel_Left = Math.Max(AverageLevel_Left, AverageOf(Buffer, 0, n))
        AverageLevel_Right = Math.Max(AverageLevel_Right, AverageOf(Buffer, n, n))
        Return RequestDataResult.Valid
    End Function

    ''' <summary>
    ''' Trim, volume and pan become factors; an automation of a kind takes the place of the fixed
    ''' value, ramped across the block as InternalConnector does.
    ''' </summary>
    Private Sub ApplyFader(ByVal SampleNumber As Long, ByVal n As Integer)
        Dim IsMuted As Boolean = Muted
        Dim PanL As Double = 0, PanR As Double = 0
        dB_Functions.Get_dBAttenuation_From_Pan(Pan, PanL, PanR)
        Array.Clear(PanAuto, 0, n * 2 + 1)
        PanAuto(0) = dB_Functions.Get_Factor_from_dB(-PanL)
        PanAuto(n) = dB_Functions.Get_Factor_from_dB(-PanR)
        Dim VolumeAuto() As Double = Nothing, TrimAuto() As Double = Nothing
        For Each A In AutomationObjs
            Select Case A.AutomationType
                Case AutomationClass.AutomationType_ENUM.Volume
                    A.GenerateAudioRuntimeValues(SampleNumber, n)
                    VolumeAuto = A.Runtime_AddValues
                Case AutomationClass.AutomationType_ENUM.Trim
                    A.GenerateAudioRuntimeValues(SampleNumber, n)
                    TrimAuto = A.Runtime_AddValues
                Case AutomationClass.AutomationType_ENUM.Pan
                    A.GenerateAudioRuntimeValues(SampleNumber, n)
                    Array.Copy(A.Runtime_AddValues, PanAuto, n * 2)
                Case AutomationClass.AutomationType_ENUM.MuteOnOff
                    IsMuted = A.GetValueAtPosition(A.BeatAt(SampleNumber)) >= 0.5
            End Select
        Next
        If IsMuted Then
            Array.Clear(Buffer, 0, n * 2)
            Return
        End If
        Dim Vol As Double = If(VolumeAuto Is Nothing, dB_Functions.Get_Factor_from_dB(Volume), VolumeAuto(0))
        Dim Trm As Double = If(TrimAuto Is Nothing, dB_Functions.Get_Factor_from_dB(Trim), TrimAuto(0))
        Dim L As Double = PanAuto(0), R As Double = PanAuto(n)
        For i As Integer = 0 To n - 1
            If i > 0 Then
                If VolumeAuto IsNot Nothing Then Vol += VolumeAuto(i)
                If TrimAuto IsNot Nothing Then Trm += TrimAuto(i)
                L += PanAuto(i)
                R += PanAuto(i + n)
            End If
            Dim G As Double = Vol * Trm
            Buffer(i) = CSng(Buffer(i) * G * L)
            Buffer(i + n) = CSng(Buffer(i + n) * G * R)
        Next
    End Sub

    Private Shared Function AverageOf(ByVal Src() As Single, ByVal Start As Integer, ByVal n As Integer) As Double
        Dim Sum As Double = 0
        For i As Integer = Start To Start + n - 1
            Sum += Math.Abs(Src(i))
        Next
        Return Sum / n
    End Function

    ''' <summary>
    ''' Waveform levels of a channel's live input while it records, for the take drawn on the track:
    ''' one level per RatioMS milliseconds and side, left/right pairs one after another, on the scale
    ''' of the file waveforms (0 .. 65535).
    ''' </summary>
    Public Class WaveSnapshot
        Implements ICloneable

        Public Enabled As Boolean
        Public SnapshotData() As UShort = New UShort(1023) {}
        Public RatioMS As Double = 2
        Private wTotalData As Integer
        Private SumL, SumR As Double
        Private Counted As Integer

        ''' <summary>Values held (left/right interleaved).</summary>
        Public ReadOnly Property TotalData As Integer
            Get
                Return wTotalData
            End Get
        End Property

        Public Sub ResetDataCounter(ByVal SamplePos As Long)
            SyncLock Me
                wTotalData = 0
                SumL = 0 : SumR = 0 : Counted = 0
            End SyncLock
        End Sub

        Friend Sub AddBlock(ByVal Src() As Single, ByVal RightStart As Integer, ByVal n As Integer, ByVal SampleRate As Integer)
            Dim PerValue As Integer = Math.Max(1, CInt(SampleRate * RatioMS / 1000))
            SyncLock Me
                For i As Integer = 0 To n - 1
                    SumL += Math.Abs(Src(i))
                    SumR += Math.Abs(Src(i + RightStart))
                    Counted += 1
                    If Counted = PerValue Then
                        ' One slot beyond TotalData stays in the array: RecWavesnapshot.SafeData reads index TotalData.
                        If wTotalData + 2 >= SnapshotData.Length Then ReDim Preserve SnapshotData(SnapshotData.Length * 2 - 1)
                        SnapshotData(wTotalData) = ToLevel(SumL / Counted)
                        SnapshotData(wTotalData + 1) = ToLevel(SumR / Counted)
                        wTotalData += 2
                        SumL = 0 : SumR = 0 : Counted = 0
                    End If
                Next
            End SyncLock
        End Sub

        Private Shared Function ToLevel(ByVal Average As Double) As UShort
            Return CUShort(Math.Min(65535, Int(Average * 65535 * 2.5)))
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            SyncLock Me
                Dim C As WaveSnapshot = DirectCast(MemberwiseClone(), WaveSnapshot)
                C.SnapshotData = DirectCast(SnapshotData.Clone, UShort())
                Return C
            End SyncLock
        End Function
    End Class
End Class
