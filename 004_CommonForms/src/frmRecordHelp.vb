''' <summary>
''' Shown, without blocking, when Record is pressed and no channel is set for recording. The main
''' window keeps its one instance in RuntimeSettings.frmRecordHelpObj, which is cleared here on
''' close so the next Record press opens a new one.
''' </summary>
Public Class frmRecordHelp

    Private Sub frmRecordHelp_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        GlobalDefinitions.RuntimeSettings.frmRecordHelpObj = Nothing
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
