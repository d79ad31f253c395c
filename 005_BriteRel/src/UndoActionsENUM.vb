''' <summary>
''' What a strip control changed, passed to SaveUndoState as TypeID. Repeated changes of one kind on
''' one channel join the last undo entry; 0 always starts a new one. The numbers are the host's
''' undo kinds (volume 1, pan 2, trim 3, volume to 0 dB 7, pan to centre 8).
''' </summary>
Public Enum UndoActionsENUM
    EffectBypassChanged = 0
    FxOrderChanged = 0
    VolumeChange = 1
    PanChanged = 2
    TrimChanged = 3
    VolumeSetDefault = 7
    PanSetDefault = 8
End Enum
