''' <summary>
''' Presents one output pair of a VST instrument as a two-channel buffer, reading channel blocks of
''' wBufferSize samples from the instrument's Buffer. VSTOutputChannel picks the first channel of
''' the pair; when it is the instrument's last output, that channel is copied to both sides. This
''' connector only reads the instrument's Buffer and never asks it to process. Init only sizes the
''' connector's own storage.
''' </summary>
Public Class VSTInstrumentConnector
    Inherits DataFlow_ParentClass
    Public VSTInputObj As VSTFx
    Private wBufferSize As Integer

    Public VSTOutputChannel As Integer
    ''' <summary>
    ''' Buffer gets 2 * BufferSize_Samples + 1 elements; the instrument is not initialized here.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wBufferSize = BufferSize_Samples
        ReDim Buffer(0 To BufferSize_Samples * 2)
        Return True
    End Function
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        ' A channel beyond the instrument's outputs yields False and leaves Buffer untouched.
        If Me.VSTOutputChannel >= VSTInputObj.Info.numOutputs Then Return DataFlow_ParentClass.RequestDataResult.[False]
        If wLoopCallMode = False Then
            If VSTOutputChannel = 0 Then
                ' Channel 0 shares the instrument's array instead of copying it, because the first
                ' two blocks already form the left and right channels.
                Me.Buffer = VSTInputObj.Buffer
            ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, 0, wBufferSize)
                Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, wBufferSize, wBufferSize)
            Else
                Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, 0, wBufferSize * 2)
            End If
            Return DataFlow_ParentClass.RequestDataResult.Valid
        Else
            ' Loop mode splits one block across two calls. Call 0 copies the first
            ' RequestedSamples of each channel and remembers the count; call 1 continues from that
            ' offset. For example, 512-sample blocks split as 300 + 212 read indices 0 to 299,
            ' then 300 to 511. Output channels are packed RequestedSamples apart.
            If Me.LoopCallCounter = 0 Then
                LoopCallRequestedSamples = RequestedSamples
                If VSTOutputChannel = 0 Then
                    ' A new array is needed because the non-loop path may have left Buffer
                    ' pointing at the instrument's array, which these copies would otherwise
                    ' overwrite.
                    ReDim Buffer(0 To wBufferSize * 2)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize, Buffer, RequestedSamples, RequestedSamples)
                ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, RequestedSamples, RequestedSamples)
                Else
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize, Buffer, RequestedSamples, RequestedSamples)
                End If
                Return DataFlow_ParentClass.RequestDataResult.Valid
            ElseIf Me.LoopCallCounter = 1 Then
                If VSTOutputChannel = 0 Then
                    ReDim Buffer(0 To wBufferSize * 2)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)
                ElseIf VSTOutputChannel + 1 >= VSTInputObj.Info.numOutputs Then
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)
                Else
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel) * wBufferSize + LoopCallRequestedSamples, Buffer, 0, RequestedSamples)
                    Array.Copy(VSTInputObj.Buffer, (VSTOutputChannel + 1) * wBufferSize + LoopCallRequestedSamples, Buffer, RequestedSamples, RequestedSamples)
                End If
                Return DataFlow_ParentClass.RequestDataResult.Valid
            Else
                ' Only counters 0 and 1 are handled.
                Throw New Exception("VSTInstrumentConnector::RequestData" & vbCrLf & _
                "Invalid LoopCallCounter")
            End If
        End If
    End Function

    Public Sub New()
        MyBase.New()
        ObjectID = AE.IDCounter
        wIsConnector = True
        With DataInfo
            .BitsPerSamples = 32
            .DataMode = DataInfo_Struct.DataMode_Enum.Separate
            .Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
            .SampleDataMode = SampleDataMode_Enum.Float
            .SampleRate = AE.SampleRate
        End With
        TotalChannels = 2
    End Sub
End Class
