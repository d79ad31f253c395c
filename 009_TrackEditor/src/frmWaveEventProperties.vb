Imports Project

''' <summary>
''' Properties of one audio clip: title, gain and mute. The caller takes the undo snapshot and
''' locks the channel's event list before ShowDialog; OK writes the values into the clip.
''' </summary>
Public Class frmWaveEventProperties
    Inherits System.Windows.Forms.Form

    Public wEvent As AudioEngine.WaveEventClass
    Public Project As ProjectClass

    Private Sub frmWaveEventProperties_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        txtTitle.Text = wEvent.Title
        numGain.Value = CDec(GlobalDefinitions.Util.FixBound(wEvent.Gain, numGain.Minimum, numGain.Maximum))
        chkMute.Checked = wEvent.Muted
        lblFile.Text = wEvent.FilePath
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        wEvent.Title = txtTitle.Text
        wEvent.Gain = numGain.Value
        wEvent.Muted = chkMute.Checked
        Project.FileChanged = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
