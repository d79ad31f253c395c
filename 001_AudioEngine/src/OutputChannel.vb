''' <summary>
''' Takes a mono or stereo block from InputObj (a main channel or a fast connector) and writes each of
''' its channels to one device output, in the sample format of that device.
''' </summary>
Public Class OutputChannel
    Inherits DataFlow_ParentClass

    ''' <summary>
    ''' Device output for each channel, by channel index. Nothing leaves that channel unrouted.
    ''' </summary>
    Public DeviceIDs(1) As DeviceID
    Public InputObj As DataFlow_ParentClass
    ''' <summary>
    ''' Makes Request and Release happen once per claim, so calling Init again does not request the
    ''' outputs twice.
    ''' </summary>
    Private DevicesRequested As Boolean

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
    End Sub

    ''' <summary>
    ''' Claims the device outputs, so the driver opens them. A fast connector is prepared here; a
    ''' channel is prepared by the engine.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' Channels lie one after another in the buffer. With 256 samples it holds 512 floats: left
        ' at 0..255, right at 256..511.
        ReDim Buffer(BufferSize_Samples * TotalChannels - 1)
        ' An AudioChannel is skipped here because the engine prepares it; any other input is
        ' prepared, and its error is passed on if that fails.
        If Not TypeOf InputObj Is AudioChannel AndAlso Not InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj) Then
            ErrorString = InputObj.ErrorString
            Return False
        End If
        If Not DevicesRequested Then
            For c As Integer = 0 To TotalChannels - 1
                If DeviceIDs(c) IsNot Nothing Then DeviceIDs(c).AsioOutputOBJ.Request()
            Next
            DevicesRequested = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' Releases the claimed outputs and clears the flag, so a later Init claims them again.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If DevicesRequested Then
            For c As Integer = 0 To TotalChannels - 1
                If DeviceIDs(c) IsNot Nothing Then DeviceIDs(c).AsioOutputOBJ.Release()
            Next
            DevicesRequested = False
        End If
        Return True
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        Dim Result As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
        If Result = RequestDataResult.Valid Then
            ' Copies RequestedSamples times the smaller channel count: both channels from a stereo
            ' input, or one channel from a mono input.
            Array.Copy(InputObj.Buffer, Buffer, RequestedSamples * Math.Min(TotalChannels, InputObj.TotalChannels))
            ' For a mono input, its single channel is copied again at offset RequestedSamples, so
            ' both outputs carry the same signal. Example: with 256 samples, source 0..255 goes to
            ' 256..511.
            If TotalChannels > InputObj.TotalChannels Then Array.Copy(InputObj.Buffer, 0, Buffer, RequestedSamples, RequestedSamples)
        Else
            ' When the input fails, silence is written so the devices do not repeat the old block.
            Array.Clear(Buffer, 0, Buffer.Length)
        End If
        LastRequestedSample = SampleNumber
        Return Result
    End Function

    ''' <summary>Writes the last block into half DoubleBufferIndex of each device buffer.</summary>
    Friend Sub WriteToDevices(ByVal DoubleBufferIndex As Integer, ByVal n As Integer)
        ' Channel c is read from offset c*n, so n must equal the RequestedSamples of the last
        ' block.
        For c As Integer = 0 To TotalChannels - 1
            Dim Dev As DeviceID = DeviceIDs(c)
            ' Skips a channel with no device or with no buffer in this half.
            If Dev Is Nothing OrElse Dev.ASIO_Buffer(DoubleBufferIndex) = IntPtr.Zero Then Continue For
            Dim Dest As IntPtr = Dev.ASIO_Buffer(DoubleBufferIndex)
            Select Case Dev.ASIO_SampleType
                Case ASIO.ASIOSampleType.ASIOSTInt16LSB
                    AudioDataConversion.Convert_Float_to_ASIOSTInt16LSB(n, Buffer, Dest, c * n)
                Case ASIO.ASIOSampleType.ASIOSTInt24LSB
                    AudioDataConversion.Convert_Float_to_ASIOSTInt24LSB(n, Buffer, Dest, c * n)
                Case ASIO.ASIOSampleType.ASIOSTInt32LSB
                    AudioDataConversion.Convert_Float_to_ASIOSTInt32LSB(n, Buffer, Dest, c * n)
                Case Else
                    ' Any other sample type gets the floats copied unconverted.
                    Runtime.InteropServices.Marshal.Copy(Buffer, c * n, Dest, n)
            End Select
        Next
    End Sub
End Class
