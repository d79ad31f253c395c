''' <summary>
''' Modifier keys as WinForms last saw them, so a click handler can tell a Ctrl- or Shift-click.
''' </summary>
Public Module UtilFunctions

    Public Function IsCtrlKeyPressed() As Boolean
        Return (Control.ModifierKeys And Keys.Control) = Keys.Control
    End Function

    Public Function IsShiftKeyPressed() As Boolean
        Return (Control.ModifierKeys And Keys.Shift) = Keys.Shift
    End Function

End Module
