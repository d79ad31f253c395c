' Feeds hardware input into the data flow as a two-channel, separate-layout float buffer taken
' from one or two device input objects. Setting Enabled asks the host for permission and then
' calls Request on each device's input object; disabling, which Free also does, calls Release.
' Init sizes the output Buffer and each device buffer, and data is copied only in ASIO or WDM
' driver modes.
Imports System
Public Class DeviceInput
    Inherits DataFlow_ParentClass

    ''' <summary>
    ''' Two slots; only the first TotalDevices entries are used.
    ''' </summary>
    Public DeviceIDs(1) As DeviceID
    Private wTotalDevices As Integer = 1

    Public MessageToHost As AE.Delegate_MessageToHost

    Private wEnabled As Boolean = False
    ''' <summary>
    ''' Lets a disabled channel clear its Buffer once instead of on every request.
    ''' </summary>
    Private bufferIsEmpty As Boolean

    Dim wBufferSize As Integer

    Private wInputLatency As Integer

    Property Enabled() As Boolean
        Get
            Return wEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Value = wEnabled Then Exit Property

            If Value Then
                ' Enabling silently fails, leaving Enabled False, when there is no host callback
                ' or the host answers 0 to CanEnableInput.
                If MessageToHost Is Nothing Then Exit Property
                If MessageToHost(AE.MessageToHostENUM.CanEnableInput) = 0 Then Exit Property

                For i As Integer = 0 To wTotalDevices - 1
                    DeviceIDs(i).AsioInputOBJ.Request()
                Next

                wEnabled = Value
            Else
                For i As Integer = 0 To wTotalDevices - 1
                    DeviceIDs(i).AsioInputOBJ.Release()
                Next

                wEnabled = Value

            End If
        End Set
    End Property

    Property TotalDevices() As Integer
        Get
            Return wTotalDevices
        End Get
        Set(ByVal Value As Integer)
            ' Fixed once started, because Enabled and RequestData walk the device list by this
            ' count.
            If Started Then Throw New Exception("DeviceInput::TotalDevices - Device already started")
            wTotalDevices = Value
        End Set
    End Property

    ReadOnly Property InputLatency() As Integer
        Get
            Return wInputLatency
        End Get
    End Property

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If wEnabled Then
            Enabled = False
        End If
        Return True
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

        ' Room for both channels in separate layout: left in the first BufferSize_Samples floats,
        ' right after them.
        ReDim Buffer(BufferSize_Samples * TotalChannels)
        bufferIsEmpty = True
        wBufferSize = BufferSize_Samples
        LastRequestedSample = -1

        ' Outside ASIO and WDM modes the function falls through and returns False.
        If AE.DriverMode = AE.DriverMode_Enum.ASIO OrElse AE.DriverMode = AE.DriverMode_Enum.WDM Then
            For i As Integer = 0 To wTotalDevices - 1
                DeviceIDs(i).AsioInputOBJ.Init(wBufferSize)
            Next
            Return True
        End If

    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        If wEnabled = False Then
            If bufferIsEmpty Then Return RequestDataResult.ChannelDisabled
            Array.Clear(Buffer, 0, Buffer.Count)
            bufferIsEmpty = True
            Return RequestDataResult.ChannelDisabled
        End If

        ' Copies only once per sample position, so repeated pulls for the same SampleNumber reuse
        ' Buffer.
        If (AE.DriverMode = AE.DriverMode_Enum.ASIO Or AE.DriverMode = AE.DriverMode_Enum.WDM) AndAlso LastRequestedSample <> SampleNumber Then
            If wTotalDevices = 1 Then
                ' One device: its samples fill the left half and, for stereo, are duplicated into
                ' the right half.
                Array.Copy(DeviceIDs(0).AsioInputOBJ.Buffer, Buffer, RequestedSamples)
                If TotalChannels = 2 Then
                    Array.Copy(DeviceIDs(0).AsioInputOBJ.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
                End If
            ElseIf wTotalDevices = 2 Then
                ' Two devices: device 0 gives the left half and device 1 the right half.
                Array.Copy(DeviceIDs(0).AsioInputOBJ.Buffer, Buffer, RequestedSamples)
                Array.Copy(DeviceIDs(1).AsioInputOBJ.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
            End If
            LastRequestedSample = SampleNumber
        End If

        bufferIsEmpty = False
        Return RequestDataResult.Valid

    End Function

    Sub New(ByVal SampleRate As Integer)
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.HardwareInput
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate

        TotalChannels = 2
        ObjectType = AudioDataFlow_ObjEnum.HardwareInput
    End Sub

End Class
