''' <summary>
''' Lets the user choose a video file by loading it into the player control, either through LoadFile
''' or the player's FileDragDropped event, which share one handler. On success playback starts and
''' the player's path is kept for SelectedFile; on failure an error box shows the player's last HR
''' value and the kept path is cleared.
''' </summary>
Public Class frmAddVideoFileWMF
    Dim wSelectedFile As String
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Public Function LoadFile(ByVal filePath As String) As Boolean
        ' Reuses the event handler so loads from code and from the event behave the same.
        Return WmfPlayer1_FileDragDropped(filePath)
    End Function
    Private Function WmfPlayer1_FileDragDropped(ByVal filePath As String) As Boolean Handles WmfPlayer1.FileDragDropped
        If Not WmfPlayer1.LoadFile(filePath) Then
            MsgBox("Error loading file: " & WmfPlayer1.GetLastHR.ToString & vbCrLf & filePath, MsgBoxStyle.Critical, "EasyAudioMixer")
            wSelectedFile = ""
            Return False
        End If
        WmfPlayer1.Play()
        ' Keeps the path reported by the player rather than the filePath argument.
        wSelectedFile = WmfPlayer1.VideoFilePath
        Return True
    End Function
    Public ReadOnly Property SelectedFile() As String
        Get
            Return wSelectedFile
        End Get
    End Property
    Private Sub WmfPlayer1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WmfPlayer1.Load

    End Sub
End Class
