Public Class FastConnector
    Inherits DataFlow_ParentClass
    ''' <summary>
    ''' Parallel to InputChannels. The same source may appear more than once, each time with a
    ''' different channel.
    ''' </summary>
    Public InputObjs As New List(Of DataFlow_ParentClass)
    Public InputChannels As New List(Of Integer)
    Private wBufferSize As Integer
    Public OutputDeviceID As Long

    ''' <summary>
    ''' The add is skipped when an entry already has the same ObjectID and the same channel, so
    ''' plugging a pairing twice does not double its level. The same source on another channel is
    ''' added as a new entry.
    ''' </summary>
    Public Sub PlugChannel(ByVal Chn As DataFlow_ParentClass, ByVal InputChannel As Integer)
        Dim I As Integer
        For I = 0 To InputObjs.Count - 1
            Dim ChnObj As DataFlow_ParentClass = InputObjs.Item(I)
            If ChnObj.ObjectID = Chn.ObjectID Then
                If InputChannels.Item(I) = InputChannel Then
                    Exit Sub
                End If
            End If
        Next
        InputObjs.Add(Chn)
        InputChannels.Add(InputChannel)
    End Sub
    ''' <summary>
    ''' Matches by reference rather than by ObjectID and removes only the first matching entry, so a
    ''' source plugged on two channels needs two calls. Returns False when the source is not found.
    ''' </summary>
    Public Function RemoveChannel(ByVal Chn As DataFlow_ParentClass) As Boolean
        Dim I As Integer
        For I = 0 To InputObjs.Count - 1
            If InputObjs.Item(I) Is Chn Then
                InputObjs.RemoveAt(I)
                InputChannels.RemoveAt(I)
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' The first source that returns Valid is copied into Buffer, and each later Valid source is
    ''' added onto it sample by sample. Sources that fail are skipped. A source's channel starts at
    ''' wBufferSize times the channel index: with 512-sample blocks, channel 1 is read from index
    ''' 512 to 1023.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        Dim IsDataReceived As Boolean = False
        Dim I As Integer

        Dim RequestResult As DataFlow_ParentClass.RequestDataResult
        For I = 0 To InputObjs.Count - 1
            Dim Obj As DataFlow_ParentClass = InputObjs.Item(I)
            RequestResult = Obj.RequestData(SampleNumber, RequestedSamples)
            If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then
                If IsDataReceived = False Then
                    Array.Copy(Obj.Buffer, wBufferSize * InputChannels.Item(I), Buffer, 0, RequestedSamples)
                    IsDataReceived = True
                Else
                    Dim Offset As Integer = wBufferSize * InputChannels.Item(I)
                    Dim Sample As Integer
                    For Sample = 0 To RequestedSamples - 1
                        Buffer(Sample) += Obj.Buffer(Sample + Offset)
                    Next
                End If
            End If
        Next
        LastRequestedSample = SampleNumber
        ' Valid if any source delivered data; otherwise the result from the last source that was
        ' asked.
        If IsDataReceived Then Return DataFlow_ParentClass.RequestDataResult.Valid
        Return RequestResult
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        If InputObjs.Count > 0 Then
            Dim c As DataFlow_ParentClass
            Dim Res As Boolean
            For Each c In InputObjs
                ' Inputs are initialized only when either flag asks for it; otherwise they are
                ' taken as ready and count as success.
                If InitializeInputs = True Or InitNextChildObj Then
                    Res = c.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
                Else
                    Res = True
                End If
                'USE THIS FOR CHECKING THE INCONSISTENCY OF DATA FLOW OBJS WIRED TOGETHER
                With DirectCast(c, DataFlow_ParentClass)
                    ' The format check runs before the result check, so a source that failed Init
                    ' and also differs in format raises an exception instead of returning False.
                    If .DataInfo.DataMode <> DataInfo.DataMode OrElse .DataInfo.SampleDataMode <> DataInfo.SampleDataMode OrElse .DataInfo.SampleRate <> DataInfo.SampleRate Then
                        Throw New Exception("InternalConnector::Init" & vbCrLf & _
                        "InternalConnector used to link channels with" & _
                        "different data format" & vbCrLf & _
                        "ID: " & c.ObjectID)
                    End If
                End With
                If Res = False Then
                    Me.ErrorString = c.ErrorString
                    Return Res
                End If
            Next
            ' Sized from TotalChannels, which the constructor sets to 1, so Buffer holds a single
            ' mono block.
            ReDim Buffer(0 To BufferSize_Samples * TotalChannels - 1)
            Return True
        Else
            Throw New Exception("InternalConnector::Init - Set InputOBJ")
        End If
    End Function
    Public Overrides Function Start() As Boolean
        Dim c As DataFlow_ParentClass
        For Each c In InputObjs
            c.Start()
        Next
        ' Set to -1 so that after a restart it matches no real sample position.
        LastRequestedSample = -1
        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        Dim c As DataFlow_ParentClass
        For Each c In InputObjs
            c.Stop()
        Next
        Return True
    End Function
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        Dim c As DataFlow_ParentClass
        For Each c In InputObjs
            c.Free(TemporaryRelease)
        Next
        ' Only a permanent release drops Buffer; a temporary release keeps it allocated.
        If TemporaryRelease = False Then
            Buffer = Nothing
        End If
        Return True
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
        TotalChannels = 1
    End Sub
    Public Sub New(ByVal SampleRate As Integer, ByVal InputObj As DataFlow_ParentClass)
        Me.New(SampleRate)
        InputObjs.Add(InputObj)
    End Sub
End Class
