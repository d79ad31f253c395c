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
    ''' Shows Text in a dialog sized to fit it, with OK (and Cancel unless OKOnly), and speaks it when
    ''' TTS is set. ShowAgain comes back False when "Don't show this again" was ticked.
    ''' </summary>
    Public Shared Function ShowDialogEX(ByVal OwnerForm As Form, ByRef ShowAgain As Boolean, ByVal Title As String, ByVal Text As String, ByVal OKOnly As Boolean, ByVal TTS As Boolean) As DialogResult
        'Launch the dialog.
        Using Dlg As New frmDialogEX
            Dlg.Text = Title
            Dlg.TextBox1.Text = Text
            ' The buttons and the check box are anchored to the bottom, so they follow the form as
            ' it grows around the text.
            Using g As Graphics = Dlg.TextBox1.CreateGraphics()
                Dlg.TextBox1.Size = Size.Ceiling(g.MeasureString(Text, Dlg.TextBox1.Font)) + New Size(12, 8)
            End Using
            Dlg.ClientSize = New Size(Math.Max(Dlg.ClientSize.Width, Dlg.TextBox1.Right + 5), Dlg.TextBox1.Bottom + 37)
            Dlg.Cancel_Button.Visible = Not OKOnly
            If TTS Then TTS_Class.NotifyAsync(Text)
            ShowDialogEX = Dlg.ShowDialog(OwnerForm)
            ShowAgain = Not Dlg.CheckBox1.Checked
        End Using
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
