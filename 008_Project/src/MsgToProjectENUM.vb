''' <summary>
''' Message codes for channel solo, mute, effect list and default input changes.
''' </summary>
Public Enum MsgToProjectENUM As Integer
    ChannelSoloChanged
    ChannelMuteChanged
    ChannelVSTListChanged
    ChannelAskForDefaultInput
End Enum
