''' <summary>
''' What the editor's ShowDebugInfo event hands to the main window: the error it caught.
''' </summary>
Public Class DebugInfo
    Public Ex As Exception
End Class
