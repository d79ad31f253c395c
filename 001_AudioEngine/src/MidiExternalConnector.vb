''' <summary>
''' Passes the engine's init, start, stop and data requests through to InputObj and returns its
''' results. After a Valid data request it takes InputObj's RawEvents as its own, so readers
''' downstream see the input's events for that buffer. Without an input, every call reports failure.
''' </summary>
Public Class MidiExternalConnector
    Inherits MidiDataFlow_ParentClass

    Public InputObj As MidiDataFlow_ParentClass

    Private PrevStatusByte As Integer = 0

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Only a Valid result takes over the input's events; any other result is returned unchanged.
    ''' With no input, StartNotCalled is returned.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult

        If InputObj IsNot Nothing Then
            Dim Result As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
            Select Case Result
                Case RequestDataResult.Valid
                    FormatData()
                    RawEvents = InputObj.RawEvents
            End Select
            Return Result
        Else
            Return RequestDataResult.StartNotCalled
        End If

    End Function

    Private Sub FormatData()

    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean

        ' Without an input, Init, Start and Stop each return False.
        If InputObj Is Nothing Then Return False
        Return InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate)

    End Function
    Public Overrides Function Start() As Boolean
        PrevStatusByte = 0
        If InputObj Is Nothing Then Return False
        Return InputObj.Start()
    End Function

    Public Overrides Function [Stop]() As Boolean
        If InputObj Is Nothing Then Return False
        Return InputObj.Stop()
    End Function
End Class
