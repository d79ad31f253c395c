''' <summary>
''' The clip tab's effect list: a ListView drawn through a back buffer, so the list does not flicker
''' while effects are dragged to a new place. A right click is handled by the form's MouseUp.
''' </summary>
Public Class ListViewEX
    Inherits ListView

    Public Sub New()
        DoubleBuffered = True
    End Sub

End Class
