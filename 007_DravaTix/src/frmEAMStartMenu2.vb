Imports GlobalDefinitions

''' <summary>
''' The start page: makes a new project, named by the user, in its own folder under
''' GlobalSettings.NewProjectsPath (with the audio file given at start-up, if any, on its music
''' channel), or opens a project, or one of the recent ones.
''' </summary>
Public Class frmEAMStartMenu2

    Public frmMainObj As frmMain
    Private NewProjectAudioFile As String = ""

    Public Sub SetNewProjectAudioFile(ByVal AudioFile As String)
        NewProjectAudioFile = AudioFile
        lblAudioFile.Text = "With: " & IO.Path.GetFileName(AudioFile)
        lblAudioFile.Visible = True
        If txtProjectName.Text = "" Then txtProjectName.Text = IO.Path.GetFileNameWithoutExtension(AudioFile)
    End Sub

    Private Sub frmEAMStartMenu2_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        lstRecent.Items.Clear()
        For Each wFile As String In GlobalSettings.MRUList.Files
            lstRecent.Items.Add(wFile)
        Next
        chkShowAtStartUp.Checked = GlobalSettings.MainWindow.ShowNewPageAtStartUp
    End Sub

    Private Sub chkShowAtStartUp_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowAtStartUp.CheckedChanged
        GlobalSettings.MainWindow.ShowNewPageAtStartUp = chkShowAtStartUp.Checked
    End Sub

    Private Sub btnNewProject_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNewProject.Click
        Dim wName As String = Trim(txtProjectName.Text)
        If Not Util.CheckProjectName(wName, "New project") Then Exit Sub

        Dim wFolder As String = Util.GetNewProjectFolder(Util.GetAbsolutePath(GlobalSettings.NewProjectsPath, False), wName, "New project")
        If wFolder = "" Then Exit Sub

        Dim wFileName As String = wFolder & "\" & IO.Path.GetFileName(wFolder) & ".dravatix"
        RunAfterClose(Sub() CreateProject(wFileName))
    End Sub

    Private Sub CreateProject(ByVal wFileName As String)
        If Not frmMainObj.CreateNewProject(wFileName, True) Then
            MsgBox("Error creating the project folder " & IO.Path.GetDirectoryName(wFileName), MsgBoxStyle.Critical, "New project")
            Exit Sub
        End If

        If NewProjectAudioFile <> "" Then
            Dim wFile As New AudioEngine.AudioFileInfo(NewProjectAudioFile)
            If wFile.Valid Then
                For Each wChn As Project.AudioChannel In frmMainObj.TrackEditor.Project.AudioChannels
                    If wChn.IsMusicChannel Then
                        frmMainObj.pvAddAudioFile(wFile, wChn, 0, False)
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub btnOpen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpen.Click
        RunAfterClose(Sub() frmMainObj.mnuOpen_Click(frmMainObj, EventArgs.Empty))
    End Sub

    Private Sub btnOpenRecent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOpenRecent.Click, lstRecent.DoubleClick
        If lstRecent.SelectedItem Is Nothing Then Exit Sub
        Dim wFile As String = CStr(lstRecent.SelectedItem)
        If Not IO.File.Exists(wFile) Then
            MsgBox("File not found: " & wFile, MsgBoxStyle.Exclamation, "Open project")
            Exit Sub
        End If
        If frmMainObj.TrackEditor IsNot Nothing AndAlso Project.SaveFileManager.ShowSaveChangesDialog(frmMainObj.TrackEditor.Project, True) = MsgBoxResult.Cancel Then Exit Sub
        RunAfterClose(Sub() frmMainObj.LoadProject(wFile))
    End Sub

    ''' <summary>
    ''' The page closes first and the main window then makes or opens the project: under Mono a
    ''' track editor that the main window closes while this dialog is still open stays open.
    ''' </summary>
    Private Sub RunAfterClose(ByVal Action As MethodInvoker)
        Me.DialogResult = DialogResult.OK
        Me.Close()
        frmMainObj.BeginInvoke(Action)
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClose.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
