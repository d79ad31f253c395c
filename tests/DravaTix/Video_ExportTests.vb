''' <summary>
''' The export dialog's two video jobs, from the main window's Export command: a still image with
''' the project's mix, and the project's video with its mix, each written by VideoTools.
''' </summary>
<Collection("AudioEngine")>
Public Class Video_ExportTests

    ''' <summary>
    ''' VideoTools, a program of its own, reports "Done" in a message box: its OK is pressed once
    ''' it shows, and again while it stays, since a press that comes before the box takes input is lost.
    ''' </summary>
    Private Shared Function PressDoneInVideoTools() As Process
        Return Process.Start(New ProcessStartInfo("sh", "-c ""until xdotool search --onlyvisible --name '^OK$' >/dev/null; do sleep 0.2; done; while xdotool search --onlyvisible --name '^OK$' >/dev/null; do xdotool search --onlyvisible --name '^OK$' | head -1 | xargs -I{} xdotool key --window {} space; sleep 1; done""") With {.UseShellExecute = False})
    End Function

    ''' <summary>Export, the shareware notice answered, and in the export dialog Choose, then Create with Output picked.</summary>
    Private Shared Sub Export(ByVal H As MainWindowHarness, ByVal Main As DravaTix.frmMain, ByVal Choose As Action(Of DravaTix.frmEAMExport), ByVal Create As String, ByVal Output As String)
        Dim wClicker As Process = Nothing
        H.OnMessageBox("OK")
        H.OnForm(Of DravaTix.frmEAMExport)(Sub(f)
                                              Choose(f)
                                              H.OnFileDialog(Output, "Save")
                                              wClicker = PressDoneInVideoTools()
                                              MainWindowHarness.Control(Of Button)(f, Create).PerformClick()
                                          End Sub)
        Try
            MainWindowHarness.Run(Main, "mnuExportTo_Click", Nothing, Nothing)
        Finally
            If wClicker IsNot Nothing AndAlso Not wClicker.HasExited Then wClicker.Kill()
        End Try
        Assert.Equal(0, H.Unanswered)
    End Sub

    ''' <summary>H.264 video of the given size and AAC audio, both lasting Seconds.</summary>
    Private Shared Sub AssertVideo(ByVal FilePath As String, ByVal Size As String, ByVal Seconds As Double)
        Dim wStreams() As String = EngineTests.Probe(FilePath, "stream=codec_name,width,height,duration").Split(CChar(vbLf))
        Assert.Equal("h264", wStreams(0))
        Assert.Equal(Size, wStreams(1) & "x" & wStreams(2))
        Assert.Equal("aac", wStreams(4))
        Assert.InRange(Double.Parse(wStreams(3), Globalization.CultureInfo.InvariantCulture), Seconds - 0.1, Seconds + 0.1)
        Assert.InRange(Double.Parse(wStreams(5), Globalization.CultureInfo.InvariantCulture), Seconds - 0.1, Seconds + 0.1)
    End Sub

    ''' <summary>The loudest sample of the audio between From and From + 0.3 s, in dB.</summary>
    Private Shared Function MaxVolume(ByVal FilePath As String, ByVal From As Double) As Double
        Dim wInfo As New ProcessStartInfo("ffmpeg", "-ss " & From.ToString(Globalization.CultureInfo.InvariantCulture) & " -t 0.3 -i """ & FilePath & """ -vn -af volumedetect -f null -") With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p As Process = Process.Start(wInfo)
            Dim wLine As String = p.StandardError.ReadToEnd().Split(CChar(vbLf)).First(Function(l) l.Contains("max_volume:"))
            Return Double.Parse(wLine.Substring(wLine.IndexOf(":") + 1).Replace("dB", "").Trim(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    <Fact>
    Public Sub StillImageVideoHoldsTheMix()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Video_AddRemoveTests.ProjectWithVideo(H, Main)
            Dim Image As String = IO.Path.Combine(H.Folder, "still.png")
            Using b As New Bitmap(100, 60)
                b.Save(Image, Drawing.Imaging.ImageFormat.Png)
            End Using
            Dim Output As String = IO.Path.Combine(H.Folder, "still.mp4")
            Export(H, Main, Sub(f)
                                MainWindowHarness.Run(f, "btnExpVideoStill_Click", f)
                                H.OnFileDialog(Image)
                                MainWindowHarness.Control(Of Button)(f, "btnBrowseImage").PerformClick()
                                MainWindowHarness.Control(Of CheckBox)(f, "chkPlayVideoStill").Checked = False
                            End Sub, "btnCreateStillVideo", Output)
            ' The image is padded to 80 pixels high, and the video lasts as long as the project.
            AssertVideo(Output, "100x80", 3)
        End Using
    End Sub

    <Fact>
    Public Sub ProjectVideoWithTheMixKeepsTheTrialSilences()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Video_AddRemoveTests.ProjectWithVideo(H, Main, 16)
            Dim Output As String = IO.Path.Combine(H.Folder, "mix.mp4")
            Export(H, Main, Sub(f)
                                MainWindowHarness.Run(f, "btnExpVideoMix_Click", f)
                                MainWindowHarness.Control(Of CheckBox)(f, "chkPlayVideo").Checked = False
                            End Sub, "btnCreateVideoMix", Output)
            AssertVideo(Output, "160x120", 16)
            ' The shareware version mutes the mix for half a second after every 15 seconds.
            Assert.True(MaxVolume(Output, 14.5) > -30)
            Assert.True(MaxVolume(Output, 15.1) < -80)
        End Using
    End Sub

End Class
