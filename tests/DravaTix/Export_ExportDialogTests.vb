Imports GlobalDefinitions
Imports H_ = Tests.MainWindowHarness

''' <summary>
''' File > Export through the export dialog, on a project with a 16 s tone: the mix to a WAV, MP3,
''' WMA and M4A file (the last through the MP4 Encoder program), read back with ffprobe; the
''' shareware notice is shown and the trial mutes half a second every 15 seconds.
''' </summary>
<Collection("AudioEngine")>
Public Class Export_ExportDialogTests
    Implements IDisposable

    Private ReadOnly H As New MainWindowHarness
    Private ReadOnly Main As DravaTix.frmMain

    Public Sub New()
        Main = H.StartMainWindow()
        GlobalSettings.Engine.DefaultInput = "In 1"
        Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "Mix", "Mix.dravatix"), True)
        Dim P = MainWindowTests.ProjectOf(Main)
        Dim Wav As String = IO.Path.Combine(H.Folder, "tone.wav")
        H_.MakeWav(Wav, 16)
        Dim Music = P.AudioChannels.First(Function(c) c.IsMusicChannel)
        Music.AudioEngineEvents.LockEventList()
        P.Edit.Events.AddAudioEvent(Music.ID, 0, New AudioEngine.AudioFileInfo(Wav), False)
        Music.AudioEngineEvents.UnLockEventList()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        H.Dispose()
    End Sub

    ''' <summary>A click on one of the dialog's flat buttons.</summary>
    Private Shared Sub Press(ByVal Dialog As Form, ByVal Button As String)
        GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
            Invoke(H_.GetField(Dialog, Button), New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)})
    End Sub

    ''' <summary>File > Export: the shareware notice, then the export dialog gets Answer.</summary>
    Private Sub Export(ByVal Answer As Action(Of DravaTix.frmEAMExport))
        H.OnMessageBox("OK")
        H.OnForm(Answer)
        H_.Run(Main, "mnuExportTo_Click", Main, EventArgs.Empty)
    End Sub

    <Fact>
    Public Sub ExportsTheMixToWaveMp3AndWmaWithTheTrialSilence()
        ' The save dialog's types: m4a (ffmpeg's AAC is there), wav, wma, mp3 (lame is there).
        For Each Kind In {New With {.Index = 2, .Ext = ".wav", .Codec = "pcm_s16le", .Done = True},
                            New With {.Index = 4, .Ext = ".mp3", .Codec = "mp3", .Done = False},
                            New With {.Index = 3, .Ext = ".wma", .Codec = "wmav2", .Done = True}}
            Dim Target As String = IO.Path.Combine(H.Folder, "mix" & Kind.Ext)
            GlobalSettings.MainWindow.LastSelectedExportFilter = Kind.Index
            Export(Sub(f)
                       H.OnFileDialog(Target, "Save")
                       If Kind.Done Then H.OnMessageBox("OK")
                       Press(f, "btnExpAudio")
                   End Sub)
            H_.WaitFor(Kind.Ext, Function() IO.File.Exists(Target))
            H_.Pump(500)
            Assert.Equal(Kind.Codec & " 44100 2", EngineTests.Probe(Target, "stream=codec_name,sample_rate,channels").Replace(vbLf, " "))
            Assert.InRange(EngineTests.Seconds(Target), 15.9, 16.2)
        Next
        Dim b() As Byte = IO.File.ReadAllBytes(IO.Path.Combine(H.Folder, "mix.wav"))
        Dim Silent As Integer = Enumerable.Range(0, 15 * 44100 + 30000).Count(Function(f) BitConverter.ToInt16(b, 44 + f * 4) = 0)
        Assert.InRange(Silent, 22050 - 1024, 22050 + 1024)
        Assert.Equal(0, H.Unanswered)
    End Sub

    ''' <summary>Waits for a visible X window called Name (another program's button), then clicks the newest.</summary>
    Private Shared Sub ClickWindow(ByVal Name As String)
        Dim Window As String = ""
        Dim Limit As Date = Date.Now.AddSeconds(60)
        Do While Window = "" AndAlso Date.Now < Limit
            Threading.Thread.Sleep(300)
            Dim wInfo As New ProcessStartInfo("xdotool", "search --onlyvisible --name ""^" & Name & "$""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using Proc As Process = Process.Start(wInfo)
                Window = Proc.StandardOutput.ReadToEnd().Trim().Split(ControlChars.Lf).Last()
                Proc.WaitForExit()
            End Using
        Loop
        Process.Start("xdotool", "mousemove --window " & Window & " 5 5 click 1").WaitForExit()
    End Sub

    <Fact>
    Public Sub ExportsTheMixToM4aThroughTheMp4Encoder()
        Dim P = MainWindowTests.ProjectOf(Main)
        ' With an artist the encoder asks for no tags; it waits for its Start button and ends on its
        ' own "Done !" message, which are pressed as a user presses them.
        P.ExportTagSettings.tagArtist = "Tester"
        Dim Presser = Threading.Tasks.Task.Run(Sub()
                                                   ClickWindow("Start")
                                                   ClickWindow("OK")
                                               End Sub)
        Dim Target As String = IO.Path.Combine(H.Folder, "mix.m4a")
        GlobalSettings.MainWindow.LastSelectedExportFilter = 1
        Export(Sub(f)
                   H.OnFileDialog(Target, "Save")
                   Press(f, "btnExpAudio")
               End Sub)
        Assert.True(Presser.Wait(60000))
        Assert.Equal("aac 44100 2", EngineTests.Probe(Target, "stream=codec_name,sample_rate,channels").Replace(vbLf, " "))
        Assert.InRange(EngineTests.Seconds(Target), 15.9, 16.2)
        Assert.Equal("Tester", EngineTests.Probe(Target, "format_tags=artist").Replace(vbLf, " "))
    End Sub

End Class
