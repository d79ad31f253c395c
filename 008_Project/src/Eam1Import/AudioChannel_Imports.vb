' Enumerations for channel modes and import event types.
Namespace Eam1Import
    Public Enum ChannelMode_Values
        Music
        Voice
    End Enum
    Friend Enum EventType_Enum As Integer
        waveEvent
    End Enum
End Namespace
