''' <summary>
''' The add-video dialog used when Media Foundation is not ready: the video file is typed, browsed
''' for or dropped on the dialog, without a preview. The caller adds the file on OK.
''' </summary>
Public Class frmAddVideoFile

    ''' <summary>
    ''' Trimmed, so spaces around a typed or pasted path do not fail the existence check.
    ''' </summary>
    Public ReadOnly Property SelectedVideoFile() As String
        Get
            Return Trim(txtFile.Text)
        End Get
    End Property

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim OpenFile As New OpenFileDialog
        ' A browsed file therefore exists, and OK accepts it.
        OpenFile.CheckFileExists = True
        OpenFile.Multiselect = False
        OpenFile.Title = "Open video file..."
        OpenFile.Filter = "Video Files|*.avi;*.mp4;*.mov;*.mpeg;*.wmv;*.3gp;*.flv|All files|*.*"
        If OpenFile.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then txtFile.Text = OpenFile.FileName
    End Sub

    ''' <summary>
    ''' Shared by the form and the text box. Only file drops are accepted; any other data keeps the
    ''' default effect, so it cannot be dropped.
    ''' </summary>
    Private Sub frmAddVideoFile_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter, txtFile.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Private Sub frmAddVideoFile_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop, txtFile.DragDrop
        Dim Files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
        ' Only the first file of a multi-file drop is taken. No extension is checked here; OK
        ' checks only that the file exists.
        If Files IsNot Nothing AndAlso Files.Length > 0 Then txtFile.Text = Files(0)
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' File.Exists is False for empty text and for folders, so both are refused.
        If Not IO.File.Exists(SelectedVideoFile) Then
            MsgBox("Please choose a video file", MsgBoxStyle.Exclamation, "Add video")
            Exit Sub
        End If
        ' DialogResult is set before Close so the caller sees OK and reads SelectedVideoFile.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
