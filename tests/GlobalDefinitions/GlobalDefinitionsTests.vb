Imports System.IO
Imports GlobalDefinitions

''' <summary>
''' GlobalDefinitions' jobs: the settings files saved at exit and read at start, the recent-files
''' list, time captions, placeholder paths, the GM patch menu and the encoder checks of the export
''' dialog. The settings are shared state, so this runs in one collection with the plug-in scan.
''' </summary>
<Collection("GlobalSettings")>
Public Class GlobalDefinitionsTests

    ''' <summary>Points the settings files at a fresh folder; returns it.</summary>
    Friend Shared Function UseTempSettingsFolder() As String
        ' The "N" format GUID gives 32 hex digits with no dashes, so each call gets a folder no
        ' other run uses.
        Dim wRelative As String = "{LocalApplicationData}\DravaTixTests-" & Guid.NewGuid().ToString("N")
        ' The folder itself is resolved to an absolute path, while the engine and window file
        ' paths keep the placeholder form.
        GlobalSettings.SettingsPath = Util.GetAbsolutePath(wRelative, True)
        GlobalSettings.EngineSettingsPath = wRelative & "\Engine.xml"
        GlobalSettings.MainWindowSettingsPath = wRelative & "\MainWindow.xml"
        ' The resolved folder is returned so the caller can delete it when done.
        Return GlobalSettings.SettingsPath
    End Function

    <Fact>
    Public Sub SettingsAreSavedAndLoadedBack()
        Dim wFolder As String = UseTempSettingsFolder()
        Try
            ' Every store gets values different from a new object's, so a load that silently read
            ' nothing would fail the assertions below.
            GlobalSettings.Engine = New GlobalSettings.EngineSettings With {.AlwaysOn = True, .DefaultInput = "Line In"}
            GlobalSettings.Engine.VSTPaths.Add("plugins")
            GlobalSettings.MainWindow = New MainWindowSettings With {.MP3ExportBitrate = 256, .SpaceKeyBehaviour = 0}
            GlobalSettings.MRUList = New MRUList
            GlobalSettings.MRUList.AddFileToMRU("song.eam")
            Vsts.VSTList.Clear()
            Vsts.VSTList.Add(New Vsts.VstInfo With {.Path = "GF\Reverb", .CustomName = "Hall", .Enabled = True})
            Assert.True(GlobalSettings.SaveSettings())

            ' Fresh, empty objects replace the saved ones, so any value seen after LoadSettings
            ' must have come from the files.
            GlobalSettings.Engine = New GlobalSettings.EngineSettings
            GlobalSettings.MainWindow = New MainWindowSettings
            GlobalSettings.MRUList = New MRUList
            Vsts.VSTList = New List(Of Vsts.VstInfo)
            Assert.True(GlobalSettings.LoadSettings())

            Assert.True(GlobalSettings.Engine.AlwaysOn)
            Assert.Equal("Line In", GlobalSettings.Engine.DefaultInput)
            Assert.Equal({"plugins"}, GlobalSettings.Engine.VSTPaths)
            Assert.Equal(256, GlobalSettings.MainWindow.MP3ExportBitrate)
            Assert.Equal(0, GlobalSettings.MainWindow.SpaceKeyBehaviour)
            Assert.Equal({"song.eam"}, GlobalSettings.MRUList.Files)
            ' With a CustomName set, DisplayName shows "Hall".
            Assert.Equal("Hall", Assert.Single(Vsts.VSTList).DisplayName)
        Finally
            ' Finally removes the temporary folder even when an assertion fails.
            Directory.Delete(wFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub RecentFilesKeepTheNewestTenWithoutRepeats()
        Dim wList As New MRUList
        ' Eleven adds go into a ten-entry list, so file1 drops off, file11 is first and file2 is
        ' last at index 9.
        For i As Integer = 1 To 11
            wList.AddFileToMRU("file" & i & ".eam")
        Next
        Assert.Equal(10, wList.Files.Count)
        Assert.Equal("file11.eam", wList.Files(0))
        Assert.Equal("file2.eam", wList.Files(9))

        ' A name differing only in case counts as a repeat. The entry moves to the front with the
        ' new casing, the old spelling is gone, and the count stays 10.
        wList.AddFileToMRU("FILE5.eam")
        Assert.Equal(10, wList.Files.Count)
        Assert.Equal("FILE5.eam", wList.Files(0))
        Assert.DoesNotContain("file5.eam", wList.Files)
    End Sub

    <Fact>
    Public Sub TimeCaptionsDoNotCarryFractions()
        ' 59.6 s gives "00:59.60". With hours asked for, 119.7 s gives "0:01:59.70". 3725.5 s is 1
        ' h 2 min 5.5 s, and the third argument gives three decimals, "05.500".
        Assert.Equal("00:59.60", Util.GetMinutesSecsCaption(59.6, False))
        Assert.Equal("0:01:59.70", Util.GetMinutesSecsCaption(119.7, True))
        Assert.Equal("1:02:05.500", Util.GetMinutesSecsCaption(3725.5, False, True))
    End Sub

    <Fact>
    Public Sub PlaceholdersBecomeFolders()
        Assert.Equal(IO.Path.Combine(My.Application.Info.DirectoryPath, "Icons"), Util.GetAbsolutePath(GlobalSettings.IconPath, True))
        Assert.Equal(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "x"),
                     Util.GetAbsolutePath("{mydocuments}\x", True))
        ' An absolute path with False comes back unchanged.
        Assert.Equal("/abs/x", Util.GetAbsolutePath("/abs/x", False))
        ' With True, an absolute path throws. Assert.Throws matches the exact type, so it must be
        ' Exception itself.
        Assert.Throws(Of Exception)(Function() Util.GetAbsolutePath("/abs/x", True))
    End Sub

    <Fact>
    Public Sub GMPatchMenuHoldsTheGeneralMidiNames()
        ' The names cover indexes 0 to 127.
        Assert.Equal("Acoustic Grand Piano", MidiGMSet.GMPatchName(0))
        Assert.Equal("Gunshot", MidiGMSet.GMPatchName(127))
        ' "None", a separator, then the 16 instrument groups.
        Assert.Equal(18, MidiGMSet.GMInstrumentsMenu.MenuItems.Count)
        ' Index 2 is the first group, after "None" and the separator.
        Assert.Equal("Piano", MidiGMSet.GMInstrumentsMenu.MenuItems(2).Text)
    End Sub

    <Fact>
    Public Sub EncodersArePresentWhenFfmpegAndLameRun()
        ' The test's name ties these results to ffmpeg and lame being runnable on the machine.
        Assert.True(GFEnvironment.IsAACEncoderPresent())
        Assert.True(GFEnvironment.IsLAMEPresent())
    End Sub
End Class
