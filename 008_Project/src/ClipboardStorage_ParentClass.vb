''' <summary>
''' Base for clipboard storage objects, each holding one channel's copied events or one automation
''' lane, with its source channel, layout order, pastable flag and undo state. ClipboardManager
''' fills it through CopySelectedEvents, reads GetFirstEventBeatN for beat offsets and calls PasteAt
''' on the destination.
''' </summary>
Public MustInherit Class ClipboardStorage_ParentClass
    Public ChannelID As Long
    Public ChannelOrder As Integer
    Public ChannelName As String
    Public ChannelType As ChannelType_Enum
    Public Paste As Boolean

    Public Enum ClipboardType_Enum
        AudioEvents
        MidiEvents
        Automation
    End Enum

    Public Type As ClipboardType_Enum

    Public Enum ChannelType_Enum
        Audio
        Midi
    End Enum

    Public BrushCopyMode As Boolean = False 'used to paste only events inside the selection
    Public UndoState As Project.UndoState.UndoState_ParentClass


    Public MustOverride Function CopySelectedEvents(Project As ProjectClass, CutMode As Boolean) As Boolean
    Public MustOverride Function PasteAt(Project As ProjectClass, ChannelID As Long, BeatN As Double) As Boolean

    Public MustOverride Function GetFirstEventBeatN() As Double

End Class
