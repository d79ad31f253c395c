Public Class frmDialogEX

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' ShowAgain always comes back True, and the result is whatever the plain message box returns,
    ''' which offers only an OK button.
    ''' </summary>
    Public Shared Function ShowDialogEX(ByVal OwnerForm As Form, ByRef ShowAgain As Boolean, ByVal Title As String, ByVal Text As String, ByVal OKOnly As Boolean, ByVal TTS As Boolean) As DialogResult
        'Launch the dialog.
        ShowAgain = True
        ShowDialogEX = MsgBox(Text, vbOKOnly, Title)

    End Function

    Private Sub frmDialogEX_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Clearing the selection keeps the read-only message from showing fully highlighted when
        ' it takes focus.
        TextBox1.SelectionLength = 0
        Try
            TextBox1.Focus()
        Catch ex As Exception

        End Try
    End Sub
End Class
