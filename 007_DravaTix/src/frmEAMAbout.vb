' Fills the about box on load with the version, registration status, process bitness and audio
' library version, and closes it on OK.
Option Compare Text

Imports AudioEngine


Public NotInheritable Class frmEAMAbout

    Private Sub frmEAMAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LabelVersion.Text = "Version: " + "2.4"
        If CheckRegistrationClass.IsFullVersion Then
            Me.LabelUserName.Text = "Registered to: " + CheckRegistrationClass.UserName
        Else
            Me.LabelUserName.Text = "Shareware version"
        End If
        ' IntPtr.Size is the pointer width of the running process, 4 or 8 bytes; any other size
        ' leaves the product name unchanged.
        If IntPtr.Size = 4 Then
            Me.LabelProductName.Text = Me.LabelProductName.Text + " (32 bit)"
        ElseIf IntPtr.Size = 8 Then
            Me.LabelProductName.Text = Me.LabelProductName.Text + " (64 bit)"
        End If
        ' The {bassver} placeholder becomes the audio library's version number written in
        ' hexadecimal.
        Me.TextBoxDescription.Text = Replace(Me.TextBoxDescription.Text, "{bassver}", Hex(Bass.BassModule.BASS_GetVersion()))

    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
