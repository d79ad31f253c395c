''' <summary>
''' Panel painted through a back buffer, so the preview frame does not flicker when redrawn.
''' </summary>
Public Class DoubleBufferedPanel
    Inherits Panel

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub
End Class
