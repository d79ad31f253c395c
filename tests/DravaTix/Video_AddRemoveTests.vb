''' <summary>
''' The main window's video jobs through its own menu handlers: adding a video (its audio on a music
''' channel, its snapshots in the editor's video bar, the preview window), the preview following
''' the playback cursor, the video window and snapshot bar menus with the bar's zoom, and removing
''' the video with undo.
''' </summary>
<Collection("AudioEngine")>
Public Class Video_AddRemoveTests

    ''' <summary>A video of 160x120 with a stereo tone, made by ffmpeg.</summary>
    Private Shared Function MakeVideo(ByVal Folder As String, ByVal Seconds As Integer) As String
        Dim wPath As String = IO.Path.Combine(Folder, "clip.mp4")
        Using p As Process = Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i testsrc=s=160x120:r=25 -f lavfi -i sine=sample_rate=44100 -ac 2 -t " & Seconds & " -c:v libx264 -pix_fmt yuv420p -c:a aac """ & wPath & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
        Return wPath
    End Function

    ''' <summary>A new project from the start page, then Video > Add video: the file picked, then Add.</summary>
    Friend Shared Function ProjectWithVideo(ByVal H As MainWindowHarness, ByVal Main As DravaTix.frmMain, Optional ByVal Seconds As Integer = 3) As Project.ProjectClass
        MainWindowTests.NewProject(H, Main, "Film")
        H.OnFileDialog(MakeVideo(H.Folder, Seconds))
        H.OnForm(Of CommonForms.frmAddVideoFileWMF)(Sub(f) MainWindowHarness.Control(Of Button)(f, "OK_Button").PerformClick())
        MainWindowHarness.Run(Main, "mnuAddVideo_Click", Nothing, Nothing)
        Return MainWindowTests.ProjectOf(Main)
    End Function

    ''' <summary>The preview window the editor shows, or Nothing.</summary>
    Private Shared Function Preview(ByVal Main As DravaTix.frmMain) As Form
        Return DirectCast(MainWindowHarness.GetField(Main.TrackEditor, "wfrmVideo"), Form)
    End Function

    ''' <summary>Where the preview's player stands, in seconds.</summary>
    Private Shared Function PreviewSecs(ByVal Main As DravaTix.frmMain) As Double
        Return CDbl(MainWindowHarness.GetField(MainWindowHarness.GetField(Preview(Main), "WmfPlayer1"), "wPositionSecs"))
    End Function

    Private Shared Function VideoBar(ByVal Main As DravaTix.frmMain) As Control
        Return DirectCast(MainWindowHarness.GetField(Main.TrackEditor, "PanelVideo"), Control)
    End Function

    Private Shared Function VideoChannels(ByVal P As Project.ProjectClass) As Project.AudioChannel()
        Return P.AudioChannels.Cast(Of Project.AudioChannel)().Where(Function(c) c.IsVideoAudio).ToArray()
    End Function

    <Fact>
    Public Sub AddedVideoGivesItsAudioChannelSnapshotBarAndPreview()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = ProjectWithVideo(H, Main)
            Assert.Equal(0, H.Unanswered)
            ' The video's audio is the first channel, a music channel holding the extracted WAV.
            Dim Chn = P.AudioChannel(P.ChannelsOrder(0))
            Assert.Equal("Video", Chn.ChannelName)
            Assert.True(Chn.IsMusicChannel AndAlso Chn.IsVideoAudio)
            Dim Clip = Chn.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Single()
            Assert.Equal("clip", Clip.Title)
            Assert.InRange(EngineTests.Seconds(Clip.FilePath.Replace("\", "/")), 2.9, 3.1)
            ' Snapshots every 2 s, at 0 and 2 s, shown in the editor's bar.
            Assert.Equal(1, P.Video.TotalSnapshots)
            Assert.NotNull(P.Video.SnapshotImage(1))
            Assert.True(VideoBar(Main).Visible)
            Assert.Equal(P.Video.SnapshotHeight, VideoBar(Main).Height)
            Assert.True(Preview(Main).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PreviewFollowsTheCursorAndPlayback()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = ProjectWithVideo(H, Main)
            ' A click in the video bar puts the cursor there, and the stopped preview seeks to it.
            MainWindowHarness.Run(Main.TrackEditor, "PanelVideo_MouseDown", VideoBar(Main), New MouseEventArgs(MouseButtons.Left, 1, CInt(MainWindowHarness.GetField(Main.TrackEditor, "EventsStartX")) + 12, 5, 0))
            Dim wStart As Double = P.Cursor.PositionSECS
            Assert.InRange(wStart, 0.1, 2.0)
            Assert.Equal(wStart, PreviewSecs(Main), 3)
            MainWindowHarness.Run(Main, "btnStart_Click", Main, EventArgs.Empty)
            MainWindowHarness.Pump(700)
            Assert.InRange(PreviewSecs(Main), wStart + 0.4, 3.0)
            ' Stop takes the cursor back where playback started, and the preview with it.
            MainWindowHarness.Run(Main, "btnStop_Click", Main, EventArgs.Empty)
            Assert.Equal(wStart, PreviewSecs(Main), 3)
        End Using
    End Sub

    <Fact>
    Public Sub VideoWindowAndSnapshotBarMenusShowAndHideAndTheBarZooms()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = ProjectWithVideo(H, Main)
            MainWindowHarness.Run(Main, "mnuVideoView_Video_Click", Nothing, Nothing)
            Assert.Null(Preview(Main))
            MainWindowHarness.Run(Main, "mnuVideoView_Video_Click", Nothing, Nothing)
            Assert.True(Preview(Main).Visible)

            MainWindowHarness.Run(Main, "mnuVideoView_Snapshotbar_Click", Nothing, Nothing)
            Assert.False(VideoBar(Main).Visible)
            MainWindowHarness.Run(Main, "mnuVideoView_Snapshotbar_Click", Nothing, Nothing)
            Assert.True(VideoBar(Main).Visible)

            Dim wHeight As Integer = VideoBar(Main).Height
            MainWindowHarness.Control(Of Button)(Main.TrackEditor, "btnVideoBarZoomIn").PerformClick()
            Assert.True(VideoBar(Main).Height > wHeight)
            MainWindowHarness.Control(Of Button)(Main.TrackEditor, "btnVideoBarZoomOut").PerformClick()
            MainWindowHarness.Control(Of Button)(Main.TrackEditor, "btnVideoBarZoomOut").PerformClick()
            Assert.True(VideoBar(Main).Height < wHeight)
        End Using
    End Sub

    <Fact>
    Public Sub RemovedVideoAndItsChannelComeBackWithUndo()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            Dim P = ProjectWithVideo(H, Main)
            Dim wChannels As Integer = P.AudioChannels.Count
            H.OnMessageBox("Yes")
            MainWindowHarness.Run(Main, "mnuRemoveVideo_Click", Nothing, Nothing)
            Assert.Empty(VideoChannels(P))
            Assert.Equal(wChannels - 1, P.AudioChannels.Count)
            Assert.False(P.Video.HasVideoFile)
            Assert.False(VideoBar(Main).Visible)
            Assert.Null(Preview(Main))

            MainWindowHarness.Run(Main, "btnUndo_Click", Nothing, Nothing)
            Assert.Equal(wChannels, P.AudioChannels.Count)
            Assert.Equal(VideoChannels(P).Single().ID, P.ChannelsOrder(0))
            Assert.True(P.Video.HasVideoFile)
            Assert.True(VideoBar(Main).Visible)
            Assert.True(Preview(Main).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub SavedProjectOpensWithItsVideo()
        Using H As New MainWindowHarness
            Dim Main = H.StartMainWindow()
            ProjectWithVideo(H, Main)
            Assert.True(CBool(MainWindowHarness.Run(Main, "btnSave_Click", Main, EventArgs.Empty)))
            Main.Close()
            MainWindowHarness.WaitFor("closed", Function() Main.IsDisposed)

            Main = H.StartMainWindow()
            H.OnFileDialog(IO.Path.Combine(H.ProjectsFolder, "Film", "Film.dravatix"))
            MainWindowHarness.Run(Main, "mnuOpen_Click", Main, EventArgs.Empty)
            MainWindowHarness.WaitFor("opened", Function() MainWindowTests.ProjectOf(Main) IsNot Nothing)
            Dim P = MainWindowTests.ProjectOf(Main)
            Assert.Equal("Video", VideoChannels(P).Single().ChannelName)
            Assert.NotNull(P.Video.SnapshotImage(1))
            Assert.True(VideoBar(Main).Visible)
            Assert.True(Preview(Main).Visible)
        End Using
    End Sub

End Class
