''' <summary>
''' Groups the editor's enums for edit mode and for which edge of an event is being resized.
''' </summary>
Public Class Definitions

    Public Enum EditModeENUM
        All
        Events
        Auto
        Locked
    End Enum

    Public Enum ResizeModeENUM
        None
        Left
        Right
    End Enum

End Class
