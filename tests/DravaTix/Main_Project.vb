''' <summary>Import from another project, clean-up, the backup every few undo steps, the window title.</summary>
<Collection("AudioEngine")>
Public Class Main_Project

    <Fact>
    Public Sub ImportCopiesTheTickedChannelsOfAnotherProject()
        Using S As New MainSession
            S.AddClip(S.Channel("Channel 1"), 1, 2)
            S.AddClip(S.Channel("Music 1"), 0, 2)
            ' Save returns a value that must be True, so the project file exists on disk for the
            ' import to read.
            Assert.True(CBool(S.Click("btnSave_Click")))
            Dim Other As String = IO.Path.Combine(S.P.MainPath, S.P.FileName)

            ' The session's P follows Main, so from here on P is the new project "Two".
            S.Main.CreateNewProject(IO.Path.Combine(S.H.ProjectsFolder, "Two", "Two.dravatix"), True)
            MainWindowHarness.Pump(300)
            Dim Shown As String = Nothing
            ' The file dialog answer and the dialog handler are queued before the import click.
            ' The handler unticks "Music 1", so only the other ticked channels are copied.
            S.H.OnFileDialog(Other)
            S.H.OnForm(Of DravaTix.frmImportProject)(Sub(f)
                                                         Shown = MainWindowHarness.Control(Of Label)(f, "lblProject").Text
                                                         Dim List = MainWindowHarness.Control(Of CheckedListBox)(f, "CheckedListBox1")
                                                         List.SetItemChecked(List.Items.IndexOf("Music 1"), False)
                                                         MainWindowHarness.Control(Of Button)(f, "OK_Button").PerformClick()
                                                     End Sub)
            S.Click("mnuImportData_Click")
            Assert.Equal(0, S.H.Unanswered)
            ' The dialog names the source project, "Song".
            Assert.Equal("Song", Shown)
            Dim Copies = S.P.AudioChannels.Where(Function(c) c.ChannelName = "Channel 1").ToList()
            Assert.Equal(2, Copies.Count)
            ' Copies(1) is the imported channel, with its clip at 1. "Music 1" of the new project
            ' stays empty because it was unticked.
            Assert.Equal({1.0}, MainSession.Clips(Copies(1)).Select(Function(c) c.BeatPos))
            Assert.Empty(MainSession.Clips(S.Channel("Music 1")))
            ' Imported channels go in before the main, which stays last in the order.
            Assert.Equal("Main 1", S.P.AudioChannel(S.P.ChannelsOrder.Last()).ChannelName)
            ' The import is a change of the project, and Undo takes it back.
            Assert.True(S.P.FileChanged)
            S.Click("btnUndo_Click")
            Assert.Single(S.P.AudioChannels.Where(Function(c) c.ChannelName = "Channel 1"))
        End Using
    End Sub

    <Fact>
    Public Sub CleanUpDeletesTheAudioFilesNoClipUsesAndClearsUndo()
        Using S As New MainSession
            Dim Chn = S.Channel("Channel 1")
            Chn.Record = True
            ' The one-second take gives a clip whose file is in use. A second, unused WAV is made
            ' beside it in the same folder.
            S.Take(1)
            Dim TakeFile As String = MainSession.Clips(Chn).Single().FilePath
            Dim Unused As String = IO.Path.Combine(IO.Path.GetDirectoryName(TakeFile), "unused.wav")
            MainWindowHarness.MakeWav(Unused, 0.5)

            ' Two message boxes are expected, one answered Yes and one OK. Unanswered being 0
            ' shows both were used.
            S.H.OnMessageBox("Yes")
            S.H.OnMessageBox("OK")
            S.Click("mnuCleanUp_Click")
            Assert.Equal(0, S.H.Unanswered)
            Assert.False(IO.File.Exists(Unused))
            Assert.True(IO.File.Exists(TakeFile))
            ' Clean-up clears the undo history, and the window must be usable again afterwards.
            Assert.False(S.Part("btnUndo").Enabled)
            Assert.True(S.Main.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EveryEleventhUndoStepSavesABackupAndTheTitleNamesTheProject()
        Using S As New MainSession
            Assert.StartsWith("Easy audio mixer - Song", S.Main.Text)
            Dim Backup As String = IO.Path.Combine(S.P.MainPath, S.P.FileName & ".backup")
            ' Ten adds leave no backup file. The eleventh undo step writes it.
            For i As Integer = 1 To 10
                S.Click("mnuAddMusicChannel_Click")
            Next
            Assert.False(IO.File.Exists(Backup))
            S.Click("mnuAddMusicChannel_Click")
            Assert.True(IO.File.Exists(Backup))
            Assert.True(S.P.FileChanged)

            ' The title follows FileName: renaming changes the caption without a save.
            S.P.FileName = "Renamed.dravatix"
            Assert.StartsWith("Easy audio mixer - Renamed", S.Main.Text)
        End Using
    End Sub

End Class
