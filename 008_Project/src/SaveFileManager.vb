Imports Project.ProjectInterfaces

''' <summary>
''' Saves and loads projects through the EAMFormat1 save file.
''' </summary>
Public Module SaveFileManager
    ''' <summary>
    ''' The track editor whose settings a save reads and a load writes; the main form sets it.
    ''' </summary>
    Public TrackEditor As iTrackEditorForm

    ''' <summary>
    ''' Saves to MainPath\FileName. A backup goes to the same name with ".backup" added and keeps
    ''' FileChanged as it was.
    ''' </summary>
    Public Function SaveProject(ByVal p As ProjectClass, ByVal Backup As Boolean) As Boolean
        Dim FilePath As String = p.MainPath & "\" & p.FileName
        If Backup Then FilePath &= ".backup"
        Dim Changed As Boolean = p.FileChanged
        Dim SaveObj As New SaveFiles.EAMFormat1
        SaveObj.TrackEditor = TrackEditor
        Dim Saved As Boolean = SaveObj.SaveToFile(FilePath, p)
        If Backup Then p.FileChanged = Changed
        Return Saved
    End Function

    ''' <summary>
    ''' Returns the loaded project, or Nothing when the file can't be read. The caller sets its
    ''' path and file name.
    ''' </summary>
    Public Function LoadProject(ByVal File As String, ByVal Owner As Form) As ProjectClass
        Dim SaveObj As SaveFiles.EAMFormat1 = Nothing
        Return pvLoad(File, Owner, SaveObj, False)
    End Function

    ''' <summary>
    ''' Loads another project's channels and clips, without effects and automation, for an import;
    ''' SaveObj then loads those for the channels chosen.
    ''' </summary>
    Public Function LoadProjectInspect(ByVal File As String, ByVal Owner As Form, ByRef SaveObj As SaveFiles.EAMFormat1) As ProjectClass
        Return pvLoad(File, Owner, SaveObj, True)
    End Function

    Private Function pvLoad(ByVal File As String, ByVal Owner As Form, ByRef SaveObj As SaveFiles.EAMFormat1, ByVal InspectMode As Boolean) As ProjectClass
        SaveObj = SaveFiles.EAMFormat1.LoadFromFile(File)
        If SaveObj Is Nothing Then Return Nothing
        Dim p As New ProjectClass
        SaveObj.TrackEditor = TrackEditor
        If SaveObj.LoadDataToProject(p, Owner, InspectMode) = False Then Return Nothing
        p.Undo.ClearAllUndo()
        p.FileChanged = False
        Return p
    End Function

    ''' <summary>
    ''' Asks whether to save a changed project, and saves on Yes. Returns No when nothing changed,
    ''' and Cancel when the save fails.
    ''' </summary>
    Public Function ShowSaveChangesDialog(ByVal p As ProjectClass, ByVal AllowCancel As Boolean) As MsgBoxResult
        If p Is Nothing OrElse p.FileChanged = False Then Return MsgBoxResult.No
        Dim Style As MsgBoxStyle = If(AllowCancel, MsgBoxStyle.YesNoCancel, MsgBoxStyle.YesNo)
        Dim Res As MsgBoxResult = MsgBox("Save changes to " & p.DisplayName & "?", Style Or MsgBoxStyle.Question, "Easy audio mixer")
        If Res = MsgBoxResult.Yes AndAlso SaveProject(p, False) = False Then
            MsgBox("Error saving project", MsgBoxStyle.Critical, "Error")
            Return MsgBoxResult.Cancel
        End If
        Return Res
    End Function
End Module
