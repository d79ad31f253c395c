' A popup form that sets playback volume from a slider and closes itself once focus leaves, once
' the pointer leaves it after the slider has moved, or when its timer fires first. Each slider
' change stores the scaled value in the audio engine and in the settings, then has the main form
' refresh its volume button.
Imports GlobalDefinitions

Partial Public Class frmMainVolume
    Public frmMainObj As TrackEditor.iMainForm
    ''' <summary>
    ''' Shared across instances and set to the tick count when any instance closes.
    ''' </summary>
    Public Shared ClosedTime As Integer

    Private Sub frmMainVolume_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ClosedTime = System.Environment.TickCount
    End Sub
    ''' <summary>
    ''' Closing destroys the slider, which then loses the focus: that second close is skipped, as
    ''' under Mono it would close the form again inside its own disposal, without end.
    ''' </summary>
    Private Sub frmMainVolume_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        If Not Me.Disposing Then Me.Close()
    End Sub

    Private Sub TrackBar1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.LostFocus
        If Not Me.Disposing Then Me.Close()
    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        tmrAutoClose.Enabled = False

        ' Integer division by 100 gives a Double, so a slider value of 75 becomes a factor of
        ' 0.75.
        AudioEngine.AE_WDM.WDM_VolumeFactor = TrackBar1.Value / 100
        GlobalSettings.Engine.WDM.Volume = AudioEngine.AE_WDM.WDM_VolumeFactor

        frmMainObj.UpdateVolumeButton()
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged
        tmrAutoClose.Enabled = False

        AudioEngine.AE_WDM.WDM_VolumeFactor = TrackBar1.Value / 100
        GlobalSettings.Engine.WDM.Volume = AudioEngine.AE_WDM.WDM_VolumeFactor

        frmMainObj.UpdateVolumeButton()
    End Sub

    Private Sub frmMainVolume_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, TrackBar1.MouseLeave
        ' Bounds and MousePosition are both in screen coordinates, so moving between the form and
        ' its slider does not close it.
        If Not tmrAutoClose.Enabled AndAlso Not Me.Bounds.Contains(Control.MousePosition) Then
            Try
                Me.Close()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Private Sub frmMainVolume_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Width and height minus one keep the border's right and bottom edges inside the client
        ' area.
        e.Graphics.DrawRectangle(Pens.DimGray, 0, 0, Me.ClientRectangle.Width - 1, Me.ClientRectangle.Height - 1)
    End Sub

    Private Sub tmrAutoClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAutoClose.Tick
        Try
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmMainVolume_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        tmrAutoClose.Enabled = True
    End Sub
End Class
