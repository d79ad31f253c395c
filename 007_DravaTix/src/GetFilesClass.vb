''' <summary>
''' Collects every file that matches a pattern anywhere under a folder into FilesResult. GetFolders
''' first walks all subfolders depth-first into DirList, then the root is added and each folder's
''' top-level files are listed. Folders that cannot be read are skipped without error. Both lists
''' are cleared on each call.
''' </summary>
Public Class GetFilesClass

  Public FilesResult As New List(Of String)
  Private DirList As New List(Of String)

  Public Sub GetFiles(ByVal DirPath As String, ByVal Extension As String)

    FilesResult.Clear()
    DirList.Clear()

    GetFolders(DirPath)
    ' The root is added last, so its own files come after the files of all its subfolders.
    DirList.Add(DirPath)

    For Each wDir As String In DirList
      Dim sFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
      Try
        sFiles = My.Computer.FileSystem.GetFiles(wDir, FileIO.SearchOption.SearchTopLevelOnly, Extension)
      Catch ex As Exception
        sFiles = Nothing
      End Try

      If sFiles IsNot Nothing Then
        For Each sFile As String In sFiles
          FilesResult.Add(sFile)
        Next
      End If

    Next

  End Sub

  ''' <summary>
  ''' Each folder is followed at once by its descendants. If a folder's subfolders cannot be listed,
  ''' that branch adds no folders.
  ''' </summary>
  Private Sub GetFolders(ByVal wPath As String)

    Dim sFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
    Try
      sFiles = FileIO.FileSystem.GetDirectories(wPath)
    Catch ex As Exception
      Exit Sub
    End Try

    For Each s As String In sFiles
      DirList.Add(s)
      GetFolders(s)
    Next

  End Sub

End Class
