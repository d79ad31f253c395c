''' <summary>
''' Used on processed data chain for internal use
''' </summary>
''' <remarks></remarks>
Public Class ChannelMiddleOutput
    Inherits DataFlow_ParentClass
    Public Owner As AudioChannel
    Public LoopCopyBuffer() As Single


    ''' <summary>
    ''' Hands each request straight to the owning channel, so this object's own Buffer is not filled
    ''' here and every result code comes from Owner.RequestData.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        Return Owner.RequestData(SampleNumber, RequestedSamples)
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' ReDim gives an upper bound, so 512 samples for two channels yields indices 0 to 1024.
        ReDim Buffer(BufferSize_Samples * TotalChannels)
        Return True
    End Function

    Public Overrides Function [Stop]() As Boolean
    End Function

    Sub New(ByVal wOwner As AudioChannel)
        Owner = wOwner
        DataInfo = Owner.DataInfo
        TotalChannels = 2
    End Sub
End Class
