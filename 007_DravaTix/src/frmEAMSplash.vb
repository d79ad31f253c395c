''' <summary>
''' The start-up window: the program's name and one line telling what start-up is doing.
''' </summary>
Public Class frmEAMSplash
    Implements splashInterface

    Public Sub ChangeStatus(ByVal NewStatus As String) Implements splashInterface.ChangeStatus
        lblStatus.Text = NewStatus
        lblStatus.Refresh()
    End Sub

End Class
