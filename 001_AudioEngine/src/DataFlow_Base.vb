Imports System.Threading

''' <summary>
''' Format description of a data flow. Mode tells input channels from software channels; the other
''' fields describe the sample encoding.
''' </summary>
Public Structure DataInfo_Struct
    Public Mode As Channel_Mode_ENUM
    Public DataMode As DataMode_Enum
    Public SampleRate As Integer
    Public BitsPerSamples As Integer
    Public SampleDataMode As SampleDataMode_Enum

    Function SameFormat(ByVal other As DataInfo_Struct) As Boolean
        ' Mode is not compared, so an input channel and a software channel with the same encoding
        ' count as the same format.
        If DataMode <> other.DataMode Or SampleRate <> other.SampleRate Or BitsPerSamples <> other.BitsPerSamples Or SampleDataMode <> other.SampleDataMode Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Values below 10 are input channels, and isInputChannel depends on that threshold. New input
    ''' kinds must stay below 10 and new processing kinds at 10 or above.
    ''' </summary>
    Enum Channel_Mode_ENUM
        HardDisk_File = 0
        HardwareInput = 1  'less than 10 are input channels
        SoftwareChannel = 10  'greater than 10 = processing/software channel 
    End Enum
    Enum DataMode_Enum
        Interleave = 0
        Separate = 1
    End Enum
End Structure


''' <summary>
''' Base of every object in the data-flow chain. Subclasses size Buffer in Init and fill it in
''' RequestData_Internal. Callers go through RequestData so requests on one object are serialised.
''' </summary>
Public MustInherit Class DataFlow_ParentClass

    '--------------------------------------------
    '--------------- Variables ------------------
    Public Buffer() As Single 'main data channel buffer

    Protected Started As Boolean 'flag, set True by Start, False by Stop
    Public LastRequestedSample As Long = 0 'last requested sample number
    Public ValidData As Long   'last valid data sample
    Public TotalChannels As Integer  '1 for mono, 2 for stereo/interleave or 1+ for separate data
    Public DataInfo As DataInfo_Struct  'data information

    Public ErrorString As String
    Public ObjectID As Long

    Protected wObjectType As AudioDataFlow_ObjEnum = AudioDataFlow_ObjEnum.StandardAudio
    Public InitializeInputs As Boolean = False 'flag used to initialize input channels
    Protected wIsConnector As Boolean 'flag to indicate if item is connector or obj

    Protected SyncLockOBJ As New Object

    '--------------------------------------------
    '--------------- Functions ------------------
    'Abstract
    Protected MustOverride Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
    Public MustOverride Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean

    Protected wLoopCallMode As Boolean
    Protected LoopCallCounter As Integer
    Protected LoopCallRequestedSamples As Integer

    'Properties
    Public Overridable Property LoopCallMode() As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(ByVal value As Boolean)
            wLoopCallMode = value
            ' Any change of the mode, on or off, restarts the loop call count from zero.
            LoopCallCounter = 0
        End Set
    End Property

    Public Overridable Property ObjectType() As AudioDataFlow_ObjEnum
        Get
            Return wObjectType
        End Get
        Set(ByVal value As AudioDataFlow_ObjEnum)
            wObjectType = value
        End Set
    End Property

    'Is the data channel an input or software channel
    Public ReadOnly Property isInputChannel() As Boolean
        Get
            ' Compares the enum against the same threshold of 10 used in Channel_Mode_ENUM.
            Return DataInfo.Mode < 10
        End Get
    End Property


    'Returns if this object was started by the scheduler
    Public ReadOnly Property WasStarted() As Boolean
        Get
            Return Started
        End Get
    End Property

    'Used to start/restart the object playback at a certain sample number
    Public Overridable Function Start() As Boolean
        ' -1 lies below every sample number, including 0, so no sample counts as already requested
        ' after a start or restart.
        LastRequestedSample = -1
        Started = True
        Return True
    End Function

    'Used to Stop the object playback (called by disabled encapsulating channels)
    Public Overridable Function [Stop]() As Boolean
        Started = False
        Return True
    End Function

    'Used to release the object resources
    Public Overridable Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' The base version holds no resources and always reports success.
        Return True
    End Function

    'Returns if the object is an connector or Obj
    Public ReadOnly Property IsConnector() As Boolean
        Get
            Return wIsConnector
        End Get
    End Property


    ''' <summary>
    ''' Requests the buffer/data from current object
    ''' </summary>
    ''' <param name="SampleNumber">number of the sample available on the data channel</param>
    ''' <param name="RequestedSamples">number of the requested samples for the object to fill</param>
    ''' <returns>data is available or not</returns>
    ''' <remarks>Need to place a lock on the RequestData so only one thread can access the object</remarks>
    Public Function RequestData(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' Only one request at a time runs on each object. SyncLock is reentrant for the same
        ' thread, so an override that calls back into RequestData on this object does not
        ' deadlock. Chained objects take their own locks nested inside this one.
        SyncLock SyncLockOBJ
            Return RequestData_Internal(SampleNumber, RequestedSamples)
        End SyncLock
    End Function

    ''' <summary>
    ''' Negative values are failure states, 0 is a plain false and 1 means valid data.
    ''' </summary>
    Public Enum RequestDataResult
        DataNotAvailable = -100
        InitNotCalled = -4
        EndReached = -3
        ChannelDisabled = -2
        StartNotCalled = -1
        [False] = 0
        Valid = 1
    End Enum
End Class
