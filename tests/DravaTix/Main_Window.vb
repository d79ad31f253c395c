''' <summary>Master volume, the Help menu's windows and links, and the Options dialogs opening.</summary>
<Collection("AudioEngine")>
Public Class Main_Window

    <Fact>
    Public Sub MasterVolumeSliderAndIconClickSetTheWdmVolume()
        Using S As New MainSession
            S.Click("btnVolume_Click", S.Part("btnVolume"))
            ' Single throws unless exactly one volume popup is open, so the click must have opened
            ' it and no earlier popup may still be around.
            Dim Popup = Application.OpenForms.OfType(Of CommonForms.frmMainVolume)().Single()
            Assert.Equal(100, Popup.TrackBar1.Value)
            ' The slider starts at 100. Moving it to 40 should give a WDM factor of 0.4 (compared
            ' to 3 decimals) and the caption "40%" on the volume button.
            Popup.TrackBar1.Value = 40
            Assert.Equal(0.4, AudioEngine.AE_WDM.WDM_VolumeFactor, 3)
            Assert.Equal("40%", S.Part("btnVolume").Text)
            Popup.Close()

            ' One click on the speaker mutes once the double-click time is over; the next one restores.
            S.Click("btnVolIcon_Click")
            MainWindowHarness.WaitFor("mute", Function() AudioEngine.AE_WDM.WDM_VolumeFactor = 0, 5)
            Assert.Equal("0%", S.Part("btnVolume").Text)
            S.Click("btnVolIcon_Click")
            MainWindowHarness.WaitFor("unmute", Function() AudioEngine.AE_WDM.WDM_VolumeFactor > 0, 5)
            ' The caption goes back to 40% rather than 100%, so unmuting restores the level the
            ' slider had before the mute.
            Assert.Equal("40%", S.Part("btnVolume").Text)
        End Using
    End Sub

    <Fact>
    Public Sub HelpMenuShowsShortcutsAboutHelpAndHandsTheLinksToTheBrowser()
        Using S As New MainSession
            ' Both start at values the final asserts reject: 0 rows fails "> 10" and Nothing fails
            ' the licence text. A dialog that never opens therefore fails the test.
            Dim Rows As Integer, Licence As String = Nothing
            ' The answer is registered before the click that opens the form. It reads the list and
            ' closes the form itself.
            S.H.OnForm(Of DravaTix.frmShortCuts)(Sub(f)
                                                    Rows = MainWindowHarness.Control(Of ListView)(f, "ListView1").Items.Count
                                                    f.Close()
                                                End Sub)
            S.Click("mnuShortCuts_Click")
            S.H.OnForm(Of DravaTix.frmEAMAbout)(Sub(f)
                                                   Licence = MainWindowHarness.Control(Of Label)(f, "LabelUserName").Text
                                                   f.Close()
                                               End Sub)
            S.Click("mnuAbout_Click")
            ' Zero unanswered means both registered answers were used, so both dialogs really
            ' opened.
            Assert.Equal(0, S.H.Unanswered)
            Assert.True(Rows > 10)
            Assert.Equal("Shareware version", Licence)

            ' The links go to the desktop's browser (here a script that notes them).
            Dim Opened As String = IO.Path.Combine(S.H.Folder, "opened.txt")
            Dim Browser As String = IO.Path.Combine(S.H.Folder, "browser.sh")
            ' The script appends its first argument as one line to opened.txt. The file's line
            ' count is therefore the number of links handed over.
            IO.File.WriteAllText(Browser, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Opened & """" & vbLf)
            Process.Start("chmod", "+x """ & Browser & """").WaitForExit()
            Environment.SetEnvironmentVariable("BROWSER", Browser)
            Try
                S.Click("mnuForum_Click")
                S.Click("mnuBuy_Click")
                ' Two lines are expected, one for the forum link and one for the buy link. The
                ' wait ends only once both are written.
                MainWindowHarness.WaitFor("links", Function() IO.File.Exists(Opened) AndAlso IO.File.ReadAllLines(Opened).Length = 2, 10)
                Assert.Contains(DravaTix.CheckRegistrationClass.RegLink, IO.File.ReadAllLines(Opened))
            Finally
                ' Cleared in Finally so the browser script stays out of later tests in the same
                ' process, even when an assert above fails.
                Environment.SetEnvironmentVariable("BROWSER", Nothing)
            End Try

            ' Help starts the help viewer beside the program.
            Dim Before = Process.GetProcesses().Select(Function(p) p.Id).ToList()
            S.Click("mnuHelp_Click")
            MainWindowHarness.WaitFor("help viewer", Function() ViewerProcess(Before) IsNot Nothing, 10)
            ' ViewerProcess searches again here. The viewer is killed so it does not outlive the
            ' test.
            ViewerProcess(Before).Kill()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first process missing from Before whose /proc command line mentions
    ''' HelpViewer.exe, or Nothing when none does. Because it reads /proc, it depends on a
    ''' Linux-style process filesystem.
    ''' </summary>
    Private Shared Function ViewerProcess(ByVal Before As List(Of Integer)) As Process
        For Each P In Process.GetProcesses().Where(Function(x) Not Before.Contains(x.Id))
            Dim CmdLine As String = ""
            ' A process can exit between the listing and this read. The IOException is swallowed,
            ' and the empty command line simply fails the match.
            Try
                CmdLine = IO.File.ReadAllText("/proc/" & P.Id & "/cmdline")
            Catch ex As IO.IOException
            End Try
            If CmdLine.Contains("HelpViewer.exe") Then Return P
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ConfigurationAndPlugInSetupOpenOnlyWithTheEngineStopped()
        Using S As New MainSession
            ' A clip from 0 to 10 on "Music 1" gives the transport something to play, so IsPlaying
            ' can become true.
            S.AddClip(S.Channel("Music 1"), 0, 10)
            S.Click("ibtnStart_Click")
            S.Click("ConfigurationToolStripMenuItem_Click")
            ' While playing, the Configuration item opens no dialog and playback keeps going.
            Assert.Empty(Application.OpenForms.OfType(Of DravaTix.frmEAMConfig)())
            Assert.True(S.P.IsPlaying)

            ' It starts True so the assert fails if the setup form never opens. The answer records
            ' IsPlaying at the moment the form shows, which shows that the plug-in menu stops
            ' playback before opening it.
            Dim PlayingAtSetup As Boolean = True
            S.H.OnForm(Of DravaTix.frmVSTSetup)(Sub(f)
                                                   PlayingAtSetup = S.P.IsPlaying
                                                   MainWindowHarness.Control(Of Button)(f, "Cancel_Button").PerformClick()
                                               End Sub)
            S.Click("mnuVSTPlugins_Click")
            Assert.False(PlayingAtSetup)

            ' Same pattern as PlayingAtSetup. Zero unanswered afterwards confirms that
            ' Configuration now opened its dialog, with the engine found not running.
            Dim Running As Boolean = True
            S.H.OnForm(Of DravaTix.frmEAMConfig)(Sub(f)
                                                    Running = S.P.AudioEngineOBJ.IsRunning
                                                    MainWindowHarness.Control(Of Button)(f, "btnCancel").PerformClick()
                                                End Sub)
            S.Click("ConfigurationToolStripMenuItem_Click")
            Assert.Equal(0, S.H.Unanswered)
            Assert.False(Running)
        End Using
    End Sub

End Class
