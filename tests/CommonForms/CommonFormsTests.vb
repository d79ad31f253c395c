Imports System.IO
Imports AudioEngine
Imports CommonForms
Imports GlobalDefinitions
Imports Project
Imports AudioChannel = Project.AudioChannel
Imports H_ = Tests.MainWindowHarness

''' <summary>
''' The dialogs, opened on a ProjectClass as the main program and the track editor open them and
''' driven through their own controls. They share the engine with the project tests, so they run
''' in that collection.
''' </summary>
<Collection("Project")>
Public Class CommonFormsTests
    Implements IDisposable

    ''' <summary>
    ''' The sample rate used to turn seconds into frame counts. For example, a 2-second recording is
    ''' 2 × 44100 = 88200 frames.
    ''' </summary>
    Private Const Rate As Integer = 44100
    ''' <summary>
    ''' Each test instance gets its own folder. The GUID's "N" form is 32 hex digits without
    ''' hyphens, so reruns never reuse an earlier folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dravatix-forms-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Every project that NewProject makes is kept here so that Dispose can close it.
    ''' </summary>
    Private ReadOnly Opened As New List(Of ProjectClass)
    Private ReadOnly Settings As String

    Public Sub New()
        ' The temporary settings folder comes first. The engine settings are then replaced and the
        ' engine started, so each test begins from a new settings object.
        Settings = GlobalDefinitionsTests.UseTempSettingsFolder()
        GlobalSettings.Engine = New GlobalSettings.EngineSettings
        ProjectTests.StartEngine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The open forms are copied to a list before disposing them, because a disposed form
        ' leaves Application.OpenForms and the loop must not walk a collection that is changing.
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' Projects are closed before AE.Global_Free releases the engine they use.
        For Each p In Opened
            p.Close()
        Next
        AE.Global_Free()
        For Each wFolder In {Folder, Settings}
            ' DirectoryNotFoundException derives from IOException, so a folder that was never
            ' created is skipped quietly. A file still held open is skipped the same way, while
            ' other exceptions still fail the cleanup.
            Try : Directory.Delete(wFolder, True) : Catch ex As IOException : End Try
        Next
    End Sub

    ''' <summary>A new project with its audio, music and main channel, as the start page makes it.</summary>
    Private Function NewProject(ByVal Name As String) As ProjectClass
        Dim p As New ProjectClass
        ' The project is recorded before any assertion, so a failing assertion still leaves it for
        ' Dispose to close.
        Opened.Add(p)
        Assert.True(p.SetProjectPath(Folder & "\" & Name, True))
        p.FileName = Name & ".dravatix"
        ' The audio track is added first. The tests below use AudioChannels(0) as that recording
        ' channel and find the music channel through Music.
        p.Edit.Track.AddNewAudioTrack()
        p.Edit.Track.AddNewMusicTrack()
        p.Edit.Track.AddNewMain()
        Assert.True(p.Activate())
        Return p
    End Function

    ''' <summary>A stereo 16-bit WAV of Seconds in the project's audio folder (a recording's place).</summary>
    Private Shared Function Recording(ByVal p As ProjectClass, ByVal Name As String, ByVal Seconds As Integer) As String
        ' Every sample is 0, whatever the channel c and frame i, so the file is silence. A
        ' 3-second clip is 3 × 44100 = 132300 frames in 2 channels.
        Return EngineTests.MakeWave(p.Paths.AudioPath & "\" & Name & ".wav", Seconds * Rate, 2, Function(c, i) 0S)
    End Function

    ''' <summary>A clip of the whole file at BeatPos (seconds, at the project's 60 BPM).</summary>
    Private Shared Function AddClip(ByVal p As ProjectClass, ByVal Chn As AudioChannel, ByVal BeatPos As Double, ByVal FilePath As String) As WaveEventClass
        ' The channel's event list is locked while the event is added. Assigning to AddClip sets
        ' the function's return value.
        Chn.AudioEngineEvents.LockEventList()
        AddClip = p.Edit.Events.AddAudioEvent(Chn.ID, BeatPos, New AudioFileInfo(FilePath), False)
        Chn.AudioEngineEvents.UnLockEventList()
    End Function

    Private Shared Function Music(ByVal p As ProjectClass) As AudioChannel
        ' First throws if the project has no music channel.
        Return p.AudioChannels.First(Function(c) c.IsMusicChannel)
    End Function

    <Fact>
    Public Sub AddAudioFileGivesEachInsertPointAndTheMakeSpaceChoice()
        Dim p As ProjectClass = NewProject("add")
        ' Music clips at 0-2 s and 5-7 s, a recording at 10-13 s; the cursor at 3 s.
        AddClip(p, Music(p), 0, Recording(p, "a", 2))
        AddClip(p, Music(p), 5, Recording(p, "b", 2))
        AddClip(p, p.AudioChannels(0), 10, Recording(p, "voice", 3))
        Dim Results As New List(Of Double)
        ' Four insert choices, each with the make-space flag off and on, give eight results in
        ' loop order.
        For Each Choice As String In {"RadioButton1", "RadioButton2", "RadioButton3", "RadioButton4"}
            For Each MakeSpace As Boolean In {False, True}
                ' As the track editor opens it, through the interface the main form hands it.
                Dim Dlg As ifrmAddAudioFile = New frmAddAudioFile
                Dlg.File = Recording(p, "new", 1)
                Dlg.Project = p
                ' CurPosition is both an input and an output: it goes in as the cursor at 3 s and
                ' is read back as the chosen insert position.
                Dlg.CurPosition = 3
                Dlg.Checkbox1_Checked = True
                Dim f As Form = DirectCast(Dlg, Form)
                f.Show()
                ' Only music clips are listed; the "after" choice takes the row picked.
                Dim List As ListView = H_.Control(Of ListView)(f, "MusicEventsView1")
                ' The third column holds the clip's file name. Only "a" and "b" appear, because
                ' "voice" sits on a non-music channel.
                Assert.Equal({"a", "b"}, List.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray())
                ' A row is selected only for the "after" choice, which inserts at the end of the
                ' selected clip.
                If Choice = "RadioButton2" Then List.Items(0).Selected = True
                H_.Control(Of RadioButton)(f, Choice).Checked = True
                Dlg.Checkbox2_Checked = MakeSpace
                H_.Control(Of Button)(f, "btnAdd").PerformClick()
                Assert.Equal(DialogResult.OK, f.DialogResult)
                Assert.False(f.Visible)
                ' Clicking Add leaves the make-space flag exactly as it was set.
                Assert.Equal(MakeSpace, Dlg.Checkbox2_Checked)
                Results.Add(Dlg.CurPosition)
            Next
        Next
        ' Start, after clip "a", project end (the recording's end), cursor.
        Assert.Equal({0, 0, 2, 2, 13, 13, 3, 3}, Results.Select(Function(r) Math.Round(r, 3)).ToArray())
    End Sub

    <Fact>
    Public Sub AddAudioFileListsEveryChannelsClipsWhenNotOnlyMusic()
        Dim p As ProjectClass = NewProject("addall")
        AddClip(p, Music(p), 5, Recording(p, "song", 2))
        AddClip(p, p.AudioChannels(0), 1, Recording(p, "voice", 1))
        ' File and Project are set by the initializer before Show, so the dialog has them when it
        ' fills its list.
        Dim f As New frmAddAudioFile With {.File = Recording(p, "new", 1), .Project = p}
        f.Show()
        ' Unchecking the box after the dialog is shown makes it list clips from every channel.
        H_.Control(Of CheckBox)(f, "CheckBox1").Checked = False
        ' In start order, with start and end times.
        Dim Rows = H_.Control(Of ListView)(f, "MusicEventsView1").Items.Cast(Of ListViewItem)
        ' "voice" starts at 1 s and "song" at 5 s, so start order puts "voice" first even though
        ' it was added second.
        Assert.Equal({"voice", "song"}, Rows.Select(Function(i) i.SubItems(2).Text).ToArray())
        ' Rows(1) is "song": it starts at 5 s, shown as "00:05.00", and ends at 5 + 2 = 7 s, shown
        ' as "00:07.00".
        Assert.Equal({"00:05.00", "00:07.00"}, {Rows(1).Text, Rows(1).SubItems(1).Text})
    End Sub

    <Fact>
    Public Sub PasteAtMapsOrSkipsTheCopiedChannelAndPastesAtTheCursor()
        Dim p As ProjectClass = NewProject("paste")
        Dim Voice As AudioChannel = p.AudioChannels(0)
        AddClip(p, Voice, 1, Recording(p, "voice", 1)).Selected = True
        ' The clipboard is shared across projects. Only the selected clip is copied.
        ProjectClass.Clipboard.Copy(False, False)
        ' The cursor at 20 is where the paste lands.
        p.Cursor.SetPosition(20)
        ' The first pass skips the group, so it pastes nothing. The second pass maps the group to
        ' its own channel and pastes one clip.
        For Each Skip As Boolean In {True, False}
            ' Started on the music channel, the group of the copied channel goes there.
            Dim f As New frmPasteAt With {.Project = p, .StartChannelID = Music(p).ID}
            f.Show()
            ' Checks that the Cancel button lies fully inside the client area, so it is not
            ' clipped off the form.
            Assert.True(f.ClientRectangle.Contains(H_.Control(Of Button)(f, "btnCancel").Bounds))
            Dim Tree As TreeView = H_.Control(Of TreeView)(f, "TreeView1")
            Assert.Equal("Channel 1... to ... Music 1", Tree.Nodes(0).Text)
            ' Image 0 marks a group or clip that will paste, and image 1 marks one that is
            ' skipped.
            Assert.Equal({0, 0}, {Tree.Nodes(0).ImageIndex, Tree.Nodes(0).Nodes(0).ImageIndex})
            Assert.Equal("Events", Tree.Nodes(0).Nodes.Cast(Of TreeNode).Single().Text)
            Tree.SelectedNode = Tree.Nodes(0)
            If Skip Then
                H_.Control(Of Button)(f, "btnSkipSelected").PerformClick()
                ' Skipping the group also marks its child node as skipped.
                Assert.Equal({1, 1}, {Tree.Nodes(0).ImageIndex, Tree.Nodes(0).Nodes(0).ImageIndex})
            Else
                ' Mapped instead to its own channel through the channel list.
                Dim Channels As ListBox = H_.Control(Of ListBox)(f, "ListBox1")
                Channels.SelectedIndex = Channels.Items.Cast(Of Object).ToList().FindIndex(Function(i) i.ToString() = "Channel 1")
                Assert.Equal("Channel 1... to ... Channel 1", Tree.Nodes(0).Text)
            End If
            H_.Control(Of Button)(f, "btnPaste").PerformClick()
            Assert.False(f.Visible)
        Next
        ' The clip at 1 is the original and the one at 20 comes from the mapped pass. Sorting
        ' makes the check independent of list order.
        Assert.Equal({1.0, 20.0}, Voice.AudioEngineEvents.EventsList.Select(Function(c) c.BeatPos).OrderBy(Function(b) b).ToArray())
        ' The music channel stays empty: the skip pass pasted nothing and the mapped pass went to
        ' Channel 1.
        Assert.Empty(Music(p).AudioEngineEvents.EventsList)
    End Sub

    <Fact>
    Public Sub PasteAtLetsAClipTakeTheLaneOfASkippedClip()
        Dim p As ProjectClass = NewProject("pasteauto")
        Dim Voice As AudioChannel = p.AudioChannels(0)
        ' Points on a volume and a pan lane of one channel are copied: one group, two clips.
        Dim Lanes As New List(Of AutomationClass)
        For Each Kind In {AutomationClass.AutomationType_ENUM.Volume, AutomationClass.AutomationType_ENUM.Pan}
            Dim Auto As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Voice.ID, Kind, 0, 0, 0)
            ' The two points are added while the lane's list is locked, and both are then selected
            ' through the range 1 to 2.
            Auto.LockEventList()
            p.Edit.Automation.AddPoint(Auto, 1, 0.25)
            p.Edit.Automation.AddPoint(Auto, 2, 0.75)
            Auto.UnLockEventList()
            p.Edit.Automation.SelectPoints(Auto, 1, 2, True)
            Lanes.Add(Auto)
        Next
        ProjectClass.Clipboard.Copy(False, False)
        p.Cursor.SetPosition(10)
        Dim f As New frmPasteAt With {.Project = p, .StartChannelID = Voice.ID}
        f.Show()
        Dim Tree As TreeView = H_.Control(Of TreeView)(f, "TreeView1")
        ' The nodes are looked up again on each call, so every assertion reads the tree as it is
        ' after the latest change.
        Dim Clips = Function() Tree.Nodes(0).Nodes.Cast(Of TreeNode).Single().Nodes
        Assert.Equal({"Volume ...to... Volume", "Pan ...to... Pan"}, Clips().Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        ' The volume clip is skipped, then the pan clip is mapped to the volume lane it leaves free.
        Tree.SelectedNode = Clips()(0)
        H_.Control(Of Button)(f, "btnSkipSelected").PerformClick()
        Tree.SelectedNode = Clips()(1)
        Dim LaneList As ListBox = H_.Control(Of ListBox)(f, "ListBox1")
        Assert.Equal({"Volume"}, LaneList.Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray())
        LaneList.SelectedIndex = 0
        ' The pan clip keeps the lane and still pastes; only the skipped clip is off.
        Assert.Equal("Pan ...to... Volume", Clips()(1).Text)
        ' The node's Tag holds the clipboard group for that clip. Its Paste flag stays set,
        ' meaning the mapped clip is still pasted.
        Assert.True(CType(Clips()(1).Tag, Clipboard_AutomationEvents).Paste)
        ' The skipped volume clip shows image 1 and the mapped pan clip shows image 0.
        Assert.Equal({1, 0}, {Clips()(0).ImageIndex, Clips()(1).ImageIndex})
        H_.Control(Of Button)(f, "btnPaste").PerformClick()
        ' With the cursor at 10, points at 1 and 2 land at 10 and 11. They appear on the volume
        ' lane because the pan clip was mapped there.
        Assert.Equal({10.0, 11.0}, Lanes(0).Points.Where(Function(pt) pt.BeatN >= 10).Select(Function(pt) pt.BeatN).ToArray())
        ' The pan lane receives no pasted points.
        Assert.DoesNotContain(Lanes(1).Points, Function(pt) pt.BeatN >= 10)
    End Sub

    <Fact>
    Public Sub ClipGainReportsDecibelsWithOneUndoPerPopUp()
        Dim Changes As New List(Of Tuple(Of Double, Boolean))
        Dim f As New frmClipGainV2
        AddHandler f.GainChanged, Sub(dB, SaveUndo) Changes.Add(Tuple.Create(dB, SaveUndo))
        ' As the main form opens it on a clip of +2.5 dB: values before Shown raise nothing.
        f.TrackBar1.Value = 25
        f.TrackBar1.Tag = 25
        f.Show()
        f.TrackBar1.Value = 10
        f.TrackBar1.Value = -35
        ' Reported values are relative to the Tag: 10 gives 1.0 − 2.5 = −1.5 and −35 gives −3.5 −
        ' 2.5 = −6.0. Only the first change in the pop-up asks for an undo step.
        Assert.Equal({Tuple.Create(-1.5, True), Tuple.Create(-6.0, False)}, Changes.ToArray())
        ' The label shows the absolute value, −35 tenths, rather than the difference.
        Assert.Equal("-3.5 dB", H_.Control(Of Label)(f, "Label1").Text)
    End Sub

    ''' <summary>The main form's part of the volume pop-up.</summary>
    Private Class MainForm
        Implements TrackEditor.iMainForm
        Public VolumeButtonUpdates As Integer
        Public Sub UpdateVolumeButton() Implements TrackEditor.iMainForm.UpdateVolumeButton
            VolumeButtonUpdates += 1
        End Sub
        Public ReadOnly Property TrackEditor As TrackEditor.frmTrackEditor Implements TrackEditor.iMainForm.TrackEditor
        Public ReadOnly Property FormIsClosing As Boolean Implements TrackEditor.iMainForm.FormIsClosing
        Public Sub btnStart_Click(sender As Object, e As EventArgs) Implements TrackEditor.iMainForm.btnStart_Click
        End Sub
        Public Sub btnRewind_Click(sender As Object, e As EventArgs) Implements TrackEditor.iMainForm.btnRewind_Click
        End Sub
        Public Sub btnRecord_ButtonClick(sender As Object, e As EventArgs) Implements TrackEditor.iMainForm.btnRecord_ButtonClick
        End Sub
        Public Sub mnuSelectNone_Click(sender As Object, e As EventArgs) Implements TrackEditor.iMainForm.mnuSelectNone_Click
        End Sub
        Public Sub pvAddAudioFile(File As AudioFileInfo, musicChannel As AudioChannel, wBeatPos As Double, MoveEvents As Boolean) Implements TrackEditor.iMainForm.pvAddAudioFile
        End Sub
        Public Function Create_frmAddAudioFile() As ifrmAddAudioFile Implements TrackEditor.iMainForm.Create_frmAddAudioFile
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub MasterVolumeSetsTheOutputFactorAndTheSetting()
        Dim Main As New MainForm
        Dim f As New frmMainVolume With {.frmMainObj = Main}
        f.Show()
        ' A slider value of 40 gives a factor of 0.4, both for the output and in the saved
        ' setting. The comparisons use 6 decimal places.
        f.TrackBar1.Value = 40
        Assert.Equal(0.4, AE_WDM.WDM_VolumeFactor, 6)
        Assert.Equal(0.4, GlobalSettings.Engine.WDM.Volume, 6)
        ' One slider change causes exactly one update of the main form's volume button.
        Assert.Equal(1, Main.VolumeButtonUpdates)
        ' The pop-up closes by itself (its timer, or the mouse leaving) with the slider focused.
        f.TrackBar1.Focus()
        f.Close()
        ' A form opened with Show is disposed by Close in WinForms.
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub ExportDialogRunsTheBounceAndTheWmaEncodingToTheEnd()
        Dim p As ProjectClass = NewProject("export")
        AddClip(p, p.AudioChannels(0), 0, Recording(p, "voice", 3))
        For Each Kind In {Export.AudioFormatEnum.Wave, Export.AudioFormatEnum.Wma}
            Dim Target As String = Path.Combine(Folder, "export." & Kind.ToString())
            ' A new export dialog is made for each format, since the previous one closes when its
            ' bounce ends.
            Assert.True(Export.ExportToAudio(p, Target, Kind, Nothing, False, New frmExport, False))
            ' The file must be larger than 1000 bytes, more than a bare header, so the encoding
            ' actually wrote the 3 s of audio.
            Assert.True(New FileInfo(Target).Length > 1000)
        Next
        ' After both exports, no export dialog is left open.
        Assert.Empty(Application.OpenForms.OfType(Of frmExport))
    End Sub

    <Fact>
    Public Sub CleanUpShowsItsProgressAndClosesOnlyWhenAllowed()
        Dim p As ProjectClass = NewProject("cleanup")
        AddClip(p, p.AudioChannels(0), 0, Recording(p, "used", 1))
        Dim Unused As String = Recording(p, "unused", 1)
        ' A one-byte file in the video-snapshot folder gives the clean-up a snapshot to deal with.
        File.WriteAllBytes(p.Paths.VideoSnapshotsPath & "\ABCD-0.jpg", {1})
        Dim f As New frmCleanUp
        f.Show()
        p.Util.CleanUp(True, f)
        ' Only "unused" has no clip, so the counter ends at one of one files.
        Assert.Equal("File: 1/1", H_.Control(Of Label)(f, "Label2").Text)
        Assert.Equal(Path.GetFileName(Unused), Path.GetFileName(H_.Control(Of Label)(f, "Label1").Text))
        Assert.True(H_.Control(Of Label)(f, "Label4").Visible)
        Assert.Equal("1", H_.Control(Of Label)(f, "Label4").Text)
        ' The file that no clip refers to is deleted.
        Assert.False(File.Exists(Unused))
        f.Close()
        ' While AllowClose is False, Close leaves the form showing.
        Assert.True(f.Visible)
        f.AllowClose = True
        f.Close()
        Assert.False(f.Visible)
    End Sub

    <Fact>
    Public Sub AddVideoDialogsHandTheirFileAndAudioOnlyChoiceToTheProject()
        Dim Video As String = Path.Combine(Folder, "clip.mp4")
        Directory.CreateDirectory(Folder)
        ' Uses ffmpeg from the PATH to make a 3-second 160×120 test video at 10 fps with a sine
        ' tone. WaitForExit ensures the file is finished before use.
        Process.Start(New ProcessStartInfo("ffmpeg", "-v error -f lavfi -i testsrc=size=160x120:rate=10:duration=3 -f lavfi -i sine=duration=3 -shortest -pix_fmt yuv420p """ & Video & """") With {.UseShellExecute = False}).WaitForExit()
        Dim p As ProjectClass = NewProject("video")
        ' The audio-only pass runs first, then the pass that keeps the video.
        For Each AudioOnly As Boolean In {True, False}
            Dim File As String, Only As Boolean
            If AudioOnly Then
                ' The plain dialog, taken when Media Foundation is not ready.
                Dim f As New frmAddVideoFile
                f.Show()
                H_.Control(Of TextBox)(f, "txtFile").Text = Video
                f.chkAudioOnly.Checked = True
                H_.Control(Of Button)(f, "OK_Button").PerformClick()
                Assert.Equal(DialogResult.OK, f.DialogResult)
                File = f.SelectedVideoFile : Only = f.chkAudioOnly.Checked
            Else
                ' The previewing dialog, loaded with the file the main form's file picker chose.
                Dim f As New frmAddVideoFileWMF
                ' The previewing dialog must load the file before it is shown.
                Assert.True(f.LoadFile(Video))
                f.Show()
                H_.Control(Of Button)(f, "OK_Button").PerformClick()
                Assert.Equal(DialogResult.OK, f.DialogResult)
                File = f.SelectedFile : Only = f.chkAudioOnly.Checked
            End If
            ' What the main form does with the answer: the sound goes on a new first channel.
            Assert.True(p.Util.AddVideoFile(File, Only, Nothing))
            ' Only the pass that keeps the picture gives the project a video file.
            Assert.Equal(Not AudioOnly, p.Video.HasVideoFile)
            If Not AudioOnly Then Assert.Equal(Video, p.Video.VideoFile)
            ' ChannelsOrder(0) is the first channel in display order, which is where the video's
            ' sound goes.
            Dim Chn As AudioChannel = p.AudioChannel(p.ChannelsOrder(0))
            Assert.Equal("Video", Chn.ChannelName)
            ' Single requires exactly one clip on that channel, so each pass makes its own
            ' channel. The 2900–3100 ms range allows 100 ms either side of the 3 s tone.
            Assert.InRange(Chn.AudioEngineEvents.EventsList.Single().LengthMS, 2900, 3100)
        Next
    End Sub

    <Fact>
    Public Sub SaveAsMovesTheProjectWithItsAudioToTheNewFolder()
        Dim p As ProjectClass = NewProject("song")
        Dim OldFile As String = Recording(p, "take", 2)
        AddClip(p, p.AudioChannels(0), 1, OldFile)
        Dim Parent As String = Folder & "\copies"
        Directory.CreateDirectory(Parent)
        ' The save manager is given a new track editor before the dialog saves.
        Project.SaveFileManager.TrackEditor = New TrackEditor.frmTrackEditor
        Dim f As New frmSaveAs With {.Project = p}
        f.Show()
        ' The name field opens with the project's current name.
        Assert.Equal("song", H_.Control(Of TextBox)(f, "txtName").Text)
        H_.Control(Of TextBox)(f, "txtName").Text = "song v2"
        H_.Control(Of TextBox)(f, "txtFolder").Text = Parent
        H_.Control(Of Button)(f, "OK_Button").PerformClick()
        Assert.Equal(DialogResult.OK, f.DialogResult)

        Dim NewFolder As String = Parent & "\song v2"
        Assert.Equal("song v2", p.DisplayName)
        Assert.Equal(Path.GetFullPath(NewFolder), Path.GetFullPath(p.MainPath))
        Dim Clip As WaveEventClass = p.AudioChannels(0).AudioEngineEvents.EventsList.Single()
        ' The clip now points at a copy in the new folder's Audio subfolder.
        Assert.Equal(Path.GetFullPath(NewFolder & "\Audio\take.wav"), Path.GetFullPath(Clip.FilePath))
        Assert.True(File.Exists(Clip.FilePath))
        ' The original recording is kept, so the audio is copied, not moved.
        Assert.True(File.Exists(OldFile))
        ' The saved project opens with its clip.
        Dim Loaded As ProjectClass = Project.SaveFileManager.LoadProject(NewFolder & "\song v2.dravatix", Nothing)
        ' Reopening the saved file gives back the clip at beat 1, compared to 6 decimal places.
        Assert.Equal(1, Loaded.AudioChannels(0).AudioEngineEvents.EventsList.Single().BeatPos, 6)
    End Sub

    <Fact>
    Public Sub SelectAllAndSelectFromSelectTheClipsAndPointsInTheirRangeOnly()
        Dim p As ProjectClass = NewProject("select")
        Dim Voice As AudioChannel = p.AudioChannels(0)
        Dim First As WaveEventClass = AddClip(p, Voice, 0, Recording(p, "a", 2))
        Dim Second As WaveEventClass = AddClip(p, Voice, 5, Recording(p, "b", 2))
        Dim Volume As AutomationClass = p.Edit.Automation.AddAutomationToChannel(Voice.ID, AutomationClass.AutomationType_ENUM.Volume, 0, 0, 0)
        p.Edit.Automation.AddPoint(Volume, 1.5, 0.5)
        p.Edit.Automation.AddPoint(Volume, 6, 0.5)
        ' Select All's range takes everything, the fixed start and end points too.
        frmSelectFrom.SelectArea(p, -1, p.Util.GetProjectLength + 10)
        Assert.True(First.Selected And Second.Selected)
        Assert.True(Volume.Points.All(Function(pt) pt.Selected))

        Dim Views As Integer = 0
        ' The handler is attached after Select All, so only the dialog's own raises are counted.
        AddHandler p.UpdateEventsView, Sub(Sender, ID) Views += 1
        Dim f As New frmSelectFrom With {.Project = p}
        f.Show()
        ' The end field opens at the project length: the second clip ends at 5 + 2 = 7.
        Assert.Equal(7D, H_.Control(Of NumericUpDown)(f, "numTo").Value)
        H_.Control(Of NumericUpDown)(f, "numFrom").Value = 4.5D
        H_.Control(Of NumericUpDown)(f, "numTo").Value = 6.5D
        H_.Control(Of Button)(f, "OK_Button").PerformClick()
        ' The range 4.5 to 6.5 takes the clip that starts at 5, even though it ends at 7. The clip
        ' from 0 to 2 is left unselected.
        Assert.Equal({False, True}, {First.Selected, Second.Selected})
        ' The four points are the fixed start, 1.5, 6 and the fixed end. Only 6 lies within 4.5 to
        ' 6.5.
        Assert.Equal({False, False, False, True}, Volume.Points.Select(Function(pt) pt.Selected).ToArray())
        ' The whole selection causes exactly one events-view update.
        Assert.Equal(1, Views)
    End Sub

    <Fact>
    Public Sub RecordHelpForgetsItselfWhenClosed()
        RuntimeSettings.frmRecordHelpObj = New frmRecordHelp
        RuntimeSettings.frmRecordHelpObj.Show()
        H_.Control(Of Button)(RuntimeSettings.frmRecordHelpObj, "btnClose").PerformClick()
        ' Closing the form clears the shared field that refers to it.
        Assert.Null(RuntimeSettings.frmRecordHelpObj)
    End Sub
End Class
