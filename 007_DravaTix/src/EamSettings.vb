Imports GlobalDefinitions

''' <summary>
''' The program's own settings beside GlobalSettings: the music library (its folders and the files
''' found in them) and the keyboard controller's options, kept in the settings folder.
''' </summary>
Public Class EamSettings

    Private Const KCSettingsFile As String = "\KeyboardController.xml"

    Public Shared Sub LoadSettings()
        Dim wPath As String = Util.GetAbsolutePath(GlobalSettings.SettingsPath, False)
        Try
            If IO.File.Exists(wPath & GlobalSettings.PathAudioLibraryFolders) Then
                GlobalObjs.MusicLibrary.SetScanDirs(IO.File.ReadAllText(wPath & GlobalSettings.PathAudioLibraryFolders))
            End If
            GlobalObjs.MusicLibrary.LoadFromFile(wPath & GlobalSettings.PathAudioLibraryFile, True, GlobalSettings.AudioLibraryStartCounter)
        Catch ex As Exception
        End Try
        Util.DeSerializeOBJ_FromFile(wPath & KCSettingsFile, frmKeyboardController.KCSettings)
    End Sub

    Public Shared Sub SaveSettings()
        Dim wPath As String = Util.GetAbsolutePath(GlobalSettings.SettingsPath, False)
        Try
            IO.Directory.CreateDirectory(wPath)
            IO.File.WriteAllText(wPath & GlobalSettings.PathAudioLibraryFolders, GlobalObjs.MusicLibrary.GetScanDirsString())
            GlobalObjs.MusicLibrary.SaveToFile(wPath & GlobalSettings.PathAudioLibraryFile, GlobalSettings.AudioLibraryStartCounter)
        Catch ex As Exception
        End Try
        Util.SerializeOBJ_ToFile(wPath & KCSettingsFile, frmKeyboardController.KCSettings)
    End Sub

End Class
