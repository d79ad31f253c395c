''' <summary>
''' A tip shown under the align button while a clip is moved: it tells whether the movement snaps to
''' the grid, and closes itself after a few seconds or when clicked.
''' </summary>
Public Class frmMoveAlignInfo

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Close()
    End Sub

    Private Sub frmMoveAlignInfo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Click, Label1.Click, PictureBox1.Click
        Close()
    End Sub

End Class
