''' <summary>
''' Declares enums for sample data format, channel mode and kind of audio data flow. Also declares
''' an interface through which event containers are looked up by ID, report lengths, lock and unlock
''' their event list, and manage selection.
''' </summary>
Public Enum SampleDataMode_Enum As Integer
    SignedInteger
    Float
    UnsignedInteger
End Enum

Public Interface iEventsCommonFunctions

    Function GetEvent(ID As Long) As Object
    ReadOnly Property ChannelLength As Double
    ReadOnly Property MaxEventLength As Double


    Sub LockEventList()
    Sub UnLockEventList()

    Function GetSelectedEventsIDs() As List(Of Long)
    Function GetSelectedEventsIDs_Sorted() As List(Of Long)
    Sub ClearSelection()

End Interface

Public Enum AudioChannelMode_Enum As Integer
    PlaybackOrRecording = 0
    Idle = 1
End Enum

Public Enum AudioDataFlow_ObjEnum As Integer
    StandardAudio = 0
    HardwareInput = 1
    AudioPreview = 2
    DiskReader = 3
    Bus = 4
End Enum
