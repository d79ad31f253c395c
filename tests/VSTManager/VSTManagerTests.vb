Imports System.IO
Imports AudioEngine
Imports GlobalDefinitions
Imports VSTManager

''' <summary>
''' VSTManager's jobs: effects made from their saved paths, the plug-in scan at start-up (through
''' the VstTester stand-in, over a folder holding the stand-in plug-in) and the effect menus.
''' </summary>
<Collection("GlobalSettings")>
Public Class VSTManagerTests

    ''' <summary>
    ''' Scans a fresh folder holding a copy of the stand-in plug-in, as the program does once at
    ''' start (into an empty menu); returns the copy's path.
    ''' </summary>
    Private Shared Function ScanStandInPlugin() As String
        ' Both temporary folders are deleted before returning, so callers get back the path of a
        ' file that no longer exists; the rescan test recreates it at the same path.
        Dim wSettings As String = Directory.CreateDirectory(GlobalDefinitionsTests.UseTempSettingsFolder()).FullName
        ' The "N" format gives a GUID without hyphens, so each call scans its own folder and never
        ' sees a plug-in copied by an earlier test.
        Dim wPlugins As String = Path.Combine(Path.GetTempPath(), "plugins" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(wPlugins)
        Dim wPlugin As String = Path.Combine(wPlugins, "StandInGain.dll")
        Dim wOut As String = Path.GetDirectoryName(GetType(Manager).Assembly.Location)
        File.Copy(Path.Combine(wOut, "VSTPlugins", "StandInGain.dll"), wPlugin)
        ' A fresh EngineSettings object means the added folder is the only place the scan searches
        ' for plug-ins.
        GlobalSettings.Engine = New GlobalSettings.EngineSettings
        GlobalSettings.Engine.VSTPaths.Add(wPlugins)
        ' Both list fields are set to the same new list, so entries the scan adds show through
        ' Manager.VSTList and Vsts.VSTList alike.
        Vsts.VSTList = New List(Of Vsts.VstInfo)
        Manager.VSTList = Vsts.VSTList
        ' The scan fills the menu, so clearing it first keeps only this scan's items in the "VSTs"
        ' submenu that later tests check with Assert.Single.
        Manager.VstFXContextMenu.MenuItems.Clear()
        Manager.ScanVSTs(New Manager.VSTManagerEventClass)
        Directory.Delete(wSettings, True)
        Directory.Delete(wPlugins, True)
        Return wPlugin
    End Function

    <Fact>
    Public Sub BuiltInEffectsAreMadeFromTheirPaths()
        Dim wClock As New MidiClock(New Object)
        ' The "GF\" and "gf:" prefixes, in either case, both select built-in effects. Any other
        ' path gets a plain VSTFx host, checked by exact type.
        Assert.IsType(Of DrateRix.FxReverb)(Manager.GetVSTObj("GF\Reverb", 44100, wClock))
        Assert.IsType(Of DrateRix.FxCompressor)(Manager.GetVSTObj("gf:Compressor", 44100, wClock))
        Dim wHost As VSTFx = Manager.GetVSTObj("/plugins/other.dll", 44100, wClock)
        Assert.Equal(GetType(VSTFx), wHost.GetType())
    End Sub

    <Fact>
    Public Sub RescanOfAChangedPluginKeepsOneEntry()
        ' The same plug-in file, one byte longer, scanned again.
        Dim wPlugin As String = ScanStandInPlugin()
        ' The folder is recreated at the same path, so the second scan meets an entry whose Path
        ' matches the first scan's.
        Directory.CreateDirectory(Path.GetDirectoryName(wPlugin))
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(Manager).Assembly.Location), "VSTPlugins", "StandInGain.dll"), wPlugin)
        ' Appending a byte changes the file's length. The rescan must update FileSize in place,
        ' and Assert.Single shows it adds no second entry.
        Using f As New FileStream(wPlugin, FileMode.Append)
            f.WriteByte(0)
        End Using
        Manager.ScanVSTs(New Manager.VSTManagerEventClass)
        Dim wEntry As Vsts.VstInfo = Assert.Single(Manager.VSTList.Where(Function(v) v.Path = wPlugin))
        Assert.Equal(New FileInfo(wPlugin).Length, wEntry.FileSize)
        Assert.Equal("StandInGain", wEntry.SettingsPath)
        Directory.Delete(Path.GetDirectoryName(wPlugin), True)
    End Sub

    <Fact>
    Public Sub ScanListsThePluginAndTheBuiltInEffects()
        Dim wPlugin As String = ScanStandInPlugin()
        Dim wInfo As Vsts.VstInfo = Manager.GetVstInfo(wPlugin)
        Assert.NotNull(wInfo)
        Assert.True(wInfo.Enabled AndAlso Not wInfo.NonCompatible)
        Assert.Equal("Stand-in Gain", wInfo.DisplayName)
        ' The plug-in sits directly in the scanned folder, so its relative folder path is empty.
        Assert.Equal("", wInfo.RelativeFolderPath)
        Assert.Equal("Reverb", Manager.GetVstInfo("gf:Reverb").VstINFO.effectName)
        Dim wVsts As MenuItem = Manager.VstFXContextMenu.MenuItems.Cast(Of MenuItem).First(Function(m) m.Text = "VSTs")
        Assert.Equal(wPlugin, Assert.Single(wVsts.MenuItems.Cast(Of MenuItem)).Tag)
    End Sub

    <Fact>
    Public Sub EffectMenuHoldsFoldersAndCreatesTheClickedEffect()
        Dim wPlugin As String = ScanStandInPlugin()
        Dim wClicked As String = Nothing
        Dim wMenu As New ToolStripMenuItem("Add")
        Manager.CreateVSTMenu2(True, wMenu, Sub(sender, e) wClicked = CStr(CType(sender, ToolStripItem).Tag))

        Dim wFolders = wMenu.DropDownItems.Cast(Of ToolStripMenuItem).ToDictionary(Function(i) i.Text)
        Assert.Equal(2, wFolders.Count)
        Dim wBuiltIns As ToolStripMenuItem = wFolders("BRIRETO Software")
        ' The built-in folder holds one item for each FxList entry.
        Assert.Equal(AudioEngine.DrateRix.AudioFxListClass.FxList.Length, wBuiltIns.DropDownItems.Count)
        Assert.Equal(wPlugin, Assert.Single(wFolders("VSTs").DropDownItems.Cast(Of ToolStripItem)).Tag)

        ' PerformClick runs the handler synchronously, so wClicked is set before the next line
        ' reads it.
        wBuiltIns.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "Delay").PerformClick()
        Assert.IsType(Of DrateRix.FxDelay)(Manager.GetVSTObj(wClicked, 44100, New MidiClock(New Object)))
    End Sub
End Class
