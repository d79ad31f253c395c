''' <summary>
''' The music tab: the list of the music channels' clips, seeking and selecting through it, and
''' adding a file through the audio library and the add-file dialog.
''' </summary>
<Collection("AudioEngine")>
Public Class Panel_MusicTabTests

    ''' <summary>
    ''' Returns the second column of each row, which the asserts compare with the clip titles.
    ''' </summary>
    Private Shared Function Rows(ByVal S As PanelSong) As String()
        Return S.Field(Of ListView)("MusicEventsView1").Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
    End Function

    ''' <summary>
    ''' The "Add music file" button: the file picked in the library, added at the project's end
    ''' (RadioButton3) or start (RadioButton1), making space for it or not.
    ''' </summary>
    Private Shared Sub AddFile(ByVal H As MainWindowHarness, ByVal S As PanelSong, ByVal Wav As String, Optional ByVal Where As String = "RadioButton3", Optional ByVal MakeSpace As Boolean = False)
        ' The library answer sets the picked file and DialogResult OK. Setting DialogResult on a
        ' modal form closes it.
        H.OnForm(Of DravaTix.frmAudioLibrary)(Sub(f)
                                                 f.SelectedFile = Wav
                                                 f.DialogResult = DialogResult.OK
                                             End Sub)
        ' The add dialog's answer picks the position radio button, sets CheckBox2 to MakeSpace and
        ' presses Add.
        H.OnForm(Of CommonForms.frmAddAudioFile)(Sub(f)
                                                    MainWindowHarness.Control(Of RadioButton)(f, Where).Checked = True
                                                    MainWindowHarness.Control(Of CheckBox)(f, "CheckBox2").Checked = MakeSpace
                                                    MainWindowHarness.Control(Of Button)(f, "btnAdd").PerformClick()
                                                End Sub)
        ' The handler runs with no sender or arguments. Both answers are registered beforehand
        ' because the dialogs open in sequence during this call.
        S.Run("btnChnTAB_AddMusicFile_Click", Nothing, Nothing)
    End Sub

    <Fact>
    Public Sub MusicTabListsTheClipsSeeksSelectsAndAddsAFile()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            Dim Wav As String = IO.Path.Combine(H.Folder, "tone3.wav")
            MainWindowHarness.MakeWav(Wav, 1)
            AddFile(H, S, Wav)
            Assert.Equal(0, H.Unanswered)
            ' The file is added at the end by default, so its row comes last.
            Assert.Equal({"tone1", "tone2", "tone3"}, Rows(S))
            Dim Added = S.Music.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Last()
            ' The appended clip starts exactly where clip 1 ends, in beats by the engine's MIDI
            ' clock.
            Assert.Equal(S.Clips(1).GetEndBeatN(S.P.AudioEngineOBJ.MidiClock), Added.BeatPos, 3)

            ' A double-click on a row moves the cursor to its clip; selecting rows selects the clips.
            S.Field(Of TabControl)("TabBottomPanel").SelectedTab = S.Field(Of TabPage)("TabPageMusic")
            Dim List = S.Field(Of ListView)("MusicEventsView1")
            List.Items(1).Selected = True
            ' Activating row 1 moves the cursor to the start of clip 1.
            S.Run("MusicEventsView1_ItemActivate", List, EventArgs.Empty)
            Assert.Equal(S.Clips(1).BeatPos, S.P.Cursor.Position, 3)
            ' Three events now exist, and only clip 1 is selected.
            Assert.Equal({False, True, False}, S.Music.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Select(Function(ev) ev.Selected).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub FileAddedAtTheStartWithSpaceMadeMovesTheClipsAfterIt()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            Dim Wav As String = IO.Path.Combine(H.Folder, "tone3.wav")
            MainWindowHarness.MakeWav(Wav, 1)
            ' The start beats from before the add, against which the shift is measured.
            Dim Starts = S.Clips.Select(Function(ev) ev.BeatPos).ToArray()
            AddFile(H, S, Wav, "RadioButton1", True)
            Assert.Equal(0, H.Unanswered)
            Assert.Equal({"tone3", "tone1", "tone2"}, Rows(S))
            Dim Added = S.Music.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Single(Function(ev) ev.Title = "tone3")
            ' The added clip starts at beat 0, so its end beat equals its length. For example, a
            ' length of 4 moves clips at beats 8 and 12 to 12 and 16.
            Dim Length As Double = Added.GetEndBeatN(S.P.AudioEngineOBJ.MidiClock)
            Assert.Equal(0.0, Added.BeatPos, 3)
            Assert.Equal(Starts(0) + Length, S.Clips(0).BeatPos, 3)
            Assert.Equal(Starts(1) + Length, S.Clips(1).BeatPos, 3)
        End Using
    End Sub

    <Fact>
    Public Sub AddingAFileWithAnotherChannelSelectedGoesToAMusicChannel()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Recording)
            Dim Wav As String = IO.Path.Combine(H.Folder, "tone3.wav")
            MainWindowHarness.MakeWav(Wav, 1)
            AddFile(H, S, Wav)
            ' The file went to the music channel (3 events) although the recording channel was
            ' selected, and the panel switched to show the music channel.
            Assert.Equal(3, S.Music.AudioEngineEvents.EventsList.Count)
            Assert.Empty(S.Recording.AudioEngineEvents.EventsList)
            Assert.Equal(S.Music.ChannelName, S.Field(Of Label)("lblChannelName").Text)
        End Using
    End Sub

End Class
