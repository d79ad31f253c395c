''' <summary>
''' Panel painted through a back buffer and repainted whole on resize, so the editor's ruler and
''' the other custom-drawn panels do not flicker.
''' </summary>
Public Class DoubleBufferedPanel
    Inherits Panel

    Public Sub New()
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub
End Class
