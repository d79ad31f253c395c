''' <summary>
''' Saves the project under a new name and place: a new project folder named after it (as a new
''' project gets one) with the audio files and video snapshots of the old folder copied in, the
''' clips pointed at the copies, and the project file saved through SaveFileManager.
''' </summary>
Public Class frmSaveAs
    Public Project As Global.Project.ProjectClass

    Private Sub frmSaveAs_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtName.Text = Project.DisplayName
        txtFolder.Text = IO.Path.GetDirectoryName(Project.MainPath)
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim Dlg As New FolderBrowserDialog
        Dlg.SelectedPath = txtFolder.Text
        If Dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then txtFolder.Text = Dlg.SelectedPath
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim wName As String = Trim(txtName.Text)
        If Not GlobalDefinitions.Util.CheckProjectName(wName, "Save as") Then Exit Sub
        If Not IO.Directory.Exists(txtFolder.Text) Then
            MsgBox(txtFolder.Text & " doesn't exist", MsgBoxStyle.Exclamation, "Save as")
            Exit Sub
        End If
        ' An existing folder of that name is never reused: "name (1)" and so on is taken instead.
        Dim wFolder As String = GlobalDefinitions.Util.GetNewProjectFolder(txtFolder.Text, wName, "Save as")
        If wFolder = "" Then Exit Sub

        Dim OldAudioPath As String = IO.Path.GetFullPath(Project.Paths.AudioPath)
        Dim OldSnapshotsPath As String = Project.Paths.VideoSnapshotsPath
        If Not Project.SetProjectPath(wFolder, True) Then Exit Sub
        Project.FileName = IO.Path.GetFileName(wFolder) & ".dravatix"

        CopyFolderFiles(OldAudioPath, Project.Paths.AudioPath)
        CopyFolderFiles(OldSnapshotsPath, Project.Paths.VideoSnapshotsPath)
        ' Clips on files of the old audio folder now use the copies, so a clean-up of the new
        ' folder keeps them and recordings of both sit in one place.
        For Each Chn As Global.Project.AudioChannel In Project.AudioChannels
            For Each Clip As AudioEngine.WaveEventClass In Chn.AudioEngineEvents.EventsList
                If StrComp(IO.Path.GetFullPath(IO.Path.GetDirectoryName(Clip.FilePath)), OldAudioPath, CompareMethod.Text) = 0 Then
                    Clip.FilePath = Project.Paths.AudioPath & "\" & IO.Path.GetFileName(Clip.FilePath)
                End If
            Next
        Next

        If Not Global.Project.SaveFileManager.SaveProject(Project, False) Then
            MsgBox("Error saving project", MsgBoxStyle.Exclamation, "Error")
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Shared Sub CopyFolderFiles(ByVal SrcFolder As String, ByVal DestFolder As String)
        If Not IO.Directory.Exists(SrcFolder) Then Exit Sub
        For Each wFile As String In IO.Directory.GetFiles(SrcFolder)
            IO.File.Copy(wFile, DestFolder & "\" & IO.Path.GetFileName(wFile), True)
        Next
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
