''' <summary>
''' Base of the MIDI pull chain. Callers use RequestData, which runs the subclass's
''' RequestData_Internal under this object's lock, and subclasses leave their output in RawEvents.
''' Init must be implemented, while Start, Stop and Free default to success.
''' </summary>
Public MustInherit Class MidiDataFlow_ParentClass

    Protected f As Boolean

    ''' <summary>
    ''' Results of zero or below are failures, and MidiChannel drops an input's events when it gets
    ''' one.
    ''' </summary>
    Public Enum RequestDataResult
        DataNotAvailable = -100
        StartNotCalled = -1
        [False] = 0
        Valid = 1
    End Enum

    ''' <summary>
    ''' -1 marks that no request has been served yet.
    ''' </summary>
    Public LastRequestedSample As Long = -1
    Public Shadows RawEvents As List(Of RawMidiEvent)
    Public ErrorString As String
    Public DispatchSpecialEvent As MidiEvent.MidiChannel_SpecialEvent

    Public ObjectID As Long
    Protected SyncLockOBJ As New Object
    Public MustOverride Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
    Public Overridable Function Start() As Boolean
        Return True
    End Function
    Public Overridable Function [Stop]() As Boolean
        Return True
    End Function
    Public Overridable Function Free() As Boolean
        Return True
    End Function

    Protected MustOverride Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult

    Public Function RequestData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        SyncLock SyncLockOBJ
            Return RequestData_Internal(SampleNumber, RequestedSamples)
        End SyncLock
    End Function

End Class
