''' <summary>
''' Asks for the registration name and key when the full version finds no valid key. The typed key
''' is checked with CheckRegistrationClass and kept only if it is valid; Cancel leaves the caller to
''' end the program.
''' </summary>
Public Class frmKeyDialog

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Dim wRegCheck As New CheckRegistrationClass
        If wRegCheck.ValidKey(Trim(txtName.Text), Trim(txtKey.Text)) AndAlso wRegCheck.WriteKey(Trim(txtName.Text), Trim(txtKey.Text)) Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MsgBox("The name or the key is not valid", MsgBoxStyle.Exclamation, "Registration")
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
