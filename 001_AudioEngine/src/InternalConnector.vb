''' <summary>
''' A channel strip between one source and its destination. It applies mute, trim gain and pan,
''' optionally driven sample by sample by automation objects, and mixes mono or stereo input into
''' its own output channels. The Trim and Pan setters convert dB and pan positions into linear
''' factors once, so the audio path only multiplies. Init prepares the automation objects and the
''' per-block automation arrays and must run before RequestData. LockChannel and UnlockChannel let
''' callers hold the shared lock across several changes.
''' </summary>
Public Class InternalConnector
    Inherits DataFlow_ParentClass
    Public AutomationObjs As New List(Of AutomationClass)
    Private TrimAttenuationF As Double

    Private PanAttenuationLeftF As Double
    Private PanAttenuationRightF As Double
    Private curPanValue As Double
    Public InputObj As DataFlow_ParentClass
    Private TrimAuto(), PanAuto() As Double
    Public Muted As Boolean
    ''' <summary>
    ''' Stores the position, then turns the attenuations from dB_Functions into factors. The sign is
    ''' flipped because the helper returns attenuation. Pan 0 gives 1.0 on both sides.
    ''' </summary>
    Property Pan() As Double
        Get
            Pan = curPanValue
        End Get
        Set(ByVal Value As Double)
            curPanValue = Value
            dB_Functions.Get_dBAttenuation_From_Pan(Value, PanAttenuationLeftF, PanAttenuationRightF)
            PanAttenuationLeftF = dB_Functions.Get_Factor_from_dB(-PanAttenuationLeftF)
            PanAttenuationRightF = dB_Functions.Get_Factor_from_dB(-PanAttenuationRightF)
        End Set
    End Property
    ''' <summary>
    ''' Stored as a linear factor. The getter converts it back to dB using the same rule of 6 dB per
    ''' doubling.
    ''' </summary>
    Property Trim() As Double
        Get
            Return dB_Functions.Get_dB_from_Factor(TrimAttenuationF)
        End Get
        Set(ByVal Value As Double)
            TrimAttenuationF = dB_Functions.Get_Factor_from_dB(Value)
        End Set
    End Property

    ''' <summary>
    ''' Each call must be matched by UnlockChannel on the same thread, as Monitor requires.
    ''' </summary>
    Public Sub LockChannel()
        Threading.Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub UnlockChannel()
        Threading.Monitor.Exit(SyncLockOBJ)
    End Sub
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' Muting zeroes the whole buffer and reports Valid without asking the source for data.
        If Muted Then
            Array.Clear(Buffer, 0, Buffer.Count)
            LastRequestedSample = SampleNumber
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If
        Dim RequestResult As DataFlow_ParentClass.RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
        If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then
            Me.LastRequestedSample = SampleNumber
        Else
            Return RequestResult
        End If


        ' Each automation array holds a start value at index 0, followed by per-sample increments.
        ' The arrays are first reset from EmptyValueArray (8 bytes per Double) and then seeded
        ' with the static trim and pan factors. The right pan channel starts at index
        ' RequestedSamples.
        System.Buffer.BlockCopy(AutomationClass.EmptyValueArray, 0, Me.TrimAuto, 0, RequestedSamples * 8)
        TrimAuto(0) = Me.TrimAttenuationF
        If Me.TotalChannels > 1 Then
            Array.Copy(AutomationClass.EmptyValueArray, Me.PanAuto, RequestedSamples * 2)
            PanAuto(0) = Me.PanAttenuationLeftF
            PanAuto(RequestedSamples) = Me.PanAttenuationRightF
        End If
        Dim A As AutomationClass
        ' A matching automation object replaces the whole array with its own Runtime_AddValues, so
        ' the static value above is discarded. With several objects of one kind, the last one
        ' wins. Zeroing index 0 below then writes into that object's own array.
        For Each A In AutomationObjs
            If A.AutomationType = AutomationClass.AutomationType_ENUM.Pan Or A.AutomationType = AutomationClass.AutomationType_ENUM.SendPan Then
                A.GenerateAudioRuntimeValues(SampleNumber, RequestedSamples)
                PanAuto = A.Runtime_AddValues
            ElseIf A.AutomationType = AutomationClass.AutomationType_ENUM.Trim Or A.AutomationType = AutomationClass.AutomationType_ENUM.SendLevel Then
                A.GenerateAudioRuntimeValues(SampleNumber, RequestedSamples)
                TrimAuto = A.Runtime_AddValues
            End If
        Next
        Dim InputBuffer() As Single = InputObj.Buffer
        Dim TistereoC As Double, DistereoC As Double, ChannelFact As Double
        If TotalChannels = 1 Then
            Dim idx2 As Integer = RequestedSamples
            Dim idx As Integer, Amp As Double
            ' Running gain: sample 0 uses the start value, and each later sample adds its
            ' increment. For example, [1.0, 0.01, 0.01] gives gains of 1.0, 1.01 and 1.02.
            Amp = TrimAuto(0)
            TrimAuto(0) = 0
            ' Stereo to mono sums both input blocks before the gain is applied.
            If InputObj.TotalChannels = 2 Then
                For idx = 0 To RequestedSamples - 1
                    Amp += TrimAuto(idx)
                    Buffer(idx) = CSng((InputBuffer(idx) + InputBuffer(idx + idx2)) * Amp)
                Next
            Else
                For idx = 0 To RequestedSamples - 1
                    Amp += TrimAuto(idx)
                    Buffer(idx) = CSng(InputBuffer(idx) * Amp)
                Next
            End If
        ElseIf TotalChannels = 2 Then
            Dim idx2 As Integer = RequestedSamples
            Dim idx3 As Integer = RequestedSamples
            ' For mono input, both output channels read the same block, so idx3 is 0.
            If InputObj.TotalChannels = 1 Then idx3 = 0
            Dim idx As Integer, Amp As Double
            Amp = TrimAuto(0)
            TistereoC = PanAuto(0)
            DistereoC = PanAuto(idx2)
            TrimAuto(0) = 0
            PanAuto(0) = 0
            PanAuto(idx2) = 0
            For idx = 0 To RequestedSamples - 1
                Amp += TrimAuto(idx)
                TistereoC += PanAuto(idx)
                DistereoC += PanAuto(idx + idx2)
                ' Left and right each multiply the running trim by their own running pan factor.
                Buffer(idx) = CSng(InputBuffer(idx) * Amp * TistereoC)
                Buffer(idx + idx2) = CSng(InputBuffer(idx + idx3) * Amp * DistereoC)
            Next
        End If
        Return RequestResult
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If InputObj IsNot Nothing Then
            Dim A As AutomationClass
            For Each A In AutomationObjs
                A.Init(StartSampleN)
            Next
            ' One element beyond the block. The reset in RequestData fills RequestedSamples
            ' values, so a request may not exceed BufferSize_Samples.
            ReDim Me.TrimAuto(0 To BufferSize_Samples)
            ReDim Me.PanAuto(0 To BufferSize_Samples * Me.TotalChannels)
            Dim Res As Boolean
            If InitializeInputs = True Or InitNextChildObj Then
                Res = InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
            Else
                Res = True
            End If
            'USE THIS FOR CHECKING THE INCONSISTENCY OF DATA FLOW OBJS WIRED TOGETHER
            With DirectCast(InputObj, DataFlow_ParentClass)
                ' Throws when the source differs in data mode, sample format or rate; channel
                ' counts are allowed to differ.
                If .DataInfo.DataMode <> DataInfo.DataMode OrElse .DataInfo.SampleDataMode <> DataInfo.SampleDataMode OrElse .DataInfo.SampleRate <> DataInfo.SampleRate Then
                    Throw New Exception("InternalConnector::Init" & vbCrLf & _
                    "InternalConnector used to link channels with" & _
                    "different data format")
                End If
            End With
            ReDim Buffer(0 To BufferSize_Samples * TotalChannels - 1)
            ErrorString = InputObj.ErrorString
            Return Res
        Else
            Throw New Exception("InternalConnector::Init - Set InputOBJ")
        End If
    End Function
    Public Overrides Function Start() As Boolean
        If InputObj IsNot Nothing Then
            InputObj.Start()
        End If
        LastRequestedSample = -1
        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        If InputObj IsNot Nothing Then
            Return InputObj.Stop()
        End If
    End Function
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Dim Res As Boolean
        If InputObj IsNot Nothing Then
            Res = InputObj.Free(TemporaryRelease)
        End If
        If TemporaryRelease = False Then
            Buffer = Nothing
        End If
        Return Res
    End Function

    Public Sub New(ByVal SampleRate As Integer)
        MyBase.New()
        wIsConnector = True
        ObjectID = AE.IDCounter
        With DataInfo
            .BitsPerSamples = 32
            .DataMode = DataInfo_Struct.DataMode_Enum.Separate
            .Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
            .SampleDataMode = SampleDataMode_Enum.Float
            .SampleRate = SampleRate
        End With
        TotalChannels = 2
        ' Pan 0 and Trim 0 dB both give factors of 1.0, so a new strip passes audio at unity gain.
        Me.Pan = 0
        Me.Trim = 0
    End Sub
    Public Sub New(ByVal SampleRate As Integer, ByVal InputObj As DataFlow_ParentClass)
        Me.New(SampleRate)
        Me.InputObj = InputObj
    End Sub
End Class
