''' <summary>
''' Kinds of state, numbered 0 to 8 in order; the channel-wide kinds start at 100.
''' </summary>
Public Enum UndoStateTypeENUM
    AuxList
    FxList
    SignalSettings
    Events
    Automation
    Track
    Video
    MidiInstrumentSettings
    ClipFX
    ChannelSettings = 100
    ChannelCopy = 101
    MultipleChannels = 102
End Enum
