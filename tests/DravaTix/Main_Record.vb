Imports GlobalDefinitions

''' <summary>Record button, its modes and the record-help window, audio input and multiple inputs.</summary>
<Collection("AudioEngine")>
Public Class Main_Record

    ''' <summary>
    ''' The length is read from the clip's WAV file itself, so it measures what was actually
    ''' recorded.
    ''' </summary>
    Private Shared Function Secs(ByVal Clip As AudioEngine.WaveEventClass) As Double
        Return New AudioEngine.AudioFileInfo(Clip.FilePath).FileLengthSecs
    End Function

    <Fact>
    Public Sub ArmedChannelRecordsTheInputIntoNewClips()
        Using S As New MainSession
            Dim Chn = S.Channel("Channel 1")
            Chn.Record = True
            S.Take(1.5)
            ' Forward moves the cursor 5 ahead, and the second take is expected to start there, at
            ' 5.
            S.Click("btnForward_Click")
            S.Take(1)

            Dim Takes = MainSession.Clips(Chn)
            Assert.Equal({"Record 1", "Record 2"}, Takes.Select(Function(c) c.Title))
            Assert.Equal(5, Takes(1).BeatPos)
            ' A 1.5-second take is allowed 1 to 3 seconds, because the pumping that times it is
            ' not exact.
            Assert.InRange(Secs(Takes(0)), 1, 3)
            ' The undo caption numbers the recordings, so the second take gives "Undo recording
            ' 2".
            Assert.Equal("Undo recording 2", S.Part("btnUndo").Text)
            S.Click("btnUndo_Click")
            Assert.Equal(1, MainSession.Clips(Chn).Count)

            ' A music channel asked for while recording is refused, and the take goes on.
            S.Click("ibtnRecord_ButtonClick")
            ' The music channel requested mid-take must be refused while recording continues.
            ' After the stop there are two takes and still only one music channel.
            S.Click("mnuAddMusicChannel_Click")
            MainWindowHarness.Pump(500)
            S.Click("ibtnRecord_ButtonClick")
            Assert.Equal(2, MainSession.Clips(Chn).Count)
            Assert.Single(S.P.AudioChannels, Function(c) c.IsMusicChannel)
        End Using
    End Sub

    <Fact>
    Public Sub PunchInReplacesTheClipUnderTheTakeAndOverlapKeepsIt()
        Using S As New MainSession
            Dim Chn = S.Channel("Channel 1")
            ' A 20-second tone covers the spots where both takes are made.
            S.AddClip(Chn, 0, 20)
            Chn.Record = True

            S.Click("OverlapToolStripMenuItem_Click")
            Assert.Equal("Record (Blend)", S.Part("btnRecord").ToolTipText)
            S.P.Seek(5)
            S.Take(1)
            ' Blend keeps the tone whole: there are two clips, and the tone's file is still 20
            ' seconds long.
            Assert.Equal(2, MainSession.Clips(Chn).Count)
            Assert.Equal(20, Secs(MainSession.Clips(Chn)(0)), 1)

            S.Click("PunchInToolStripMenuItem_Click")
            Assert.Equal("Record (Replace)", S.Part("btnRecord").ToolTipText)
            ' The drop-down's opening refreshes which mode item is checked.
            S.Click("btnRecord_DropDownOpening")
            Assert.True(S.Part("mnuPunchInToolStrip").Checked)
            S.P.Seek(12)
            S.Take(1)
            ' The tone now ends where the take starts and goes on after it.
            Dim Clips = MainSession.Clips(Chn)
            Assert.Equal({"Record 2"}, Clips.Where(Function(c) c.BeatPos = 12).Select(Function(c) c.Title))
            ' No clip may start before 12 and reach more than 0.1 past it, so the tone must be cut
            ' where the take begins.
            Assert.DoesNotContain(Clips, Function(c) c.BeatPos < 12 AndAlso c.BeatPos + c.LengthMS / 1000 > 12.1)
        End Using
    End Sub

    <Fact>
    Public Sub PunchInWithMuteMutesTheArmedChannelAlsoWhilePlaying()
        Using S As New MainSession
            Dim Chn = S.Channel("Channel 1")
            Chn.Record = True
            S.Click("PunchInwithMuteToolStripMenuItem_Click")
            Assert.Equal("Record (Replace with mute)", S.Part("btnRecord").ToolTipText)
            S.Click("ibtnStart_Click")
            Assert.True(S.P.IsPlaying)
            ' In this mode the armed channel is muted in the audio engine as soon as playback
            ' starts, not only while recording.
            Assert.True(Chn.AudioEngineChannel.Muted)
            S.Click("btnStop_Click")

            ' While recording the mode can't change.
            S.Click("ibtnRecord_ButtonClick")
            ' The Overlap click comes while recording, and the mode must stay PunchInWithMute
            ' after the stop.
            S.Click("OverlapToolStripMenuItem_Click")
            S.Click("btnStop_Click")
            Assert.Equal(Project.Project_Settings.RecordModeENUM.PunchInWithMute, S.P.Settings.RecordMode)
        End Using
    End Sub

    <Fact>
    Public Sub NothingArmedOpensTheRecordHelpOnceAndNoInputChannelGetsOneMade()
        Using S As New MainSession
            ' With no armed channel, Record starts nothing and shows the help window.
            S.Click("ibtnRecord_ButtonClick")
            Assert.False(S.P.IsRecording)
            Dim Help = RuntimeSettings.frmRecordHelpObj
            Assert.True(Help.Visible)
            S.Click("ibtnRecord_ButtonClick")
            ' A second press reuses the same help window. Closing it clears the shared reference
            ' to Nothing.
            Assert.Same(Help, RuntimeSettings.frmRecordHelpObj)
            Help.Close()
            Assert.Null(RuntimeSettings.frmRecordHelpObj)

            ' Single input and no recording channel left: one is made, armed, and records.
            S.RemoveChannel(S.Channel("Channel 1"))
            ' With "Channel 1" gone, the take must still start: an input channel is made, armed,
            ' and gets the one clip.
            S.Take(1)
            Dim Made = S.P.AudioChannels.Single(Function(c) Not c.IsMusicChannel AndAlso c.Type = Project.AudioChannel.AudioChannelType.Input)
            Assert.True(Made.Record)
            Assert.Single(MainSession.Clips(Made))
        End Using
    End Sub

    <Fact>
    Public Sub MultipleInputsRecordEachArmedChannelFromItsOwnInput()
        Using S As New MainSession
            ' Each opening of the Options menu refreshes its items, so the check mark is read
            ' after a second opening.
            S.Click("mnuOptions_DropDownOpening")
            S.Click("mnuMultipleInputs_Click")
            Assert.True(S.P.Settings.MultipleInputs)
            S.Click("mnuOptions_DropDownOpening")
            Assert.True(S.Part("mnuMultipleInputs").Checked)
            ' Recording channels show their input in the editor; music channels don't.
            Assert.True(S.Channel("Channel 1").ShowInput)
            Assert.False(S.Channel("Music 1").ShowInput)

            ' Nothing armed: the help, and no channel is made.
            S.Click("ibtnRecord_ButtonClick")
            Assert.False(S.P.IsRecording)
            RuntimeSettings.frmRecordHelpObj.Close()
            ' With multiple inputs on, nothing is made: the count stays at three ("Channel 1",
            ' "Music 1", "Main 1").
            Assert.Equal(3, S.P.AudioChannels.Count)

            S.Click("mnuAddAudioChannel_Click")
            Dim Second = S.Channel("Channel 2")
            ' The second channel records from "Line In LEFT", while "Channel 1" keeps the
            ' session's stereo default.
            Second.InputDeviceID = S.P.Audio.GetInputDeviceID_by_Name("Line In LEFT")
            S.Channel("Channel 1").Record = True
            Second.Record = True
            S.Take(1)
            ' The WAV header's channel count (offset 22): the stereo default input and the left side.
            Dim Chans = Function(c As Project.AudioChannel) BitConverter.ToInt16(IO.File.ReadAllBytes(MainSession.Clips(c).Single().FilePath), 22)
            Assert.Equal(2S, Chans(S.Channel("Channel 1")))
            Assert.Equal(1S, Chans(Second))
        End Using
    End Sub

    <Fact>
    Public Sub AudioInputChosenBecomesTheDefaultOfTheChannels()
        Using S As New MainSession
            ' The session's default input is the stereo pair "Line In STEREO": a new project takes it without asking.
            Assert.False(S.AskedForInput)
            ' The handler shows every input channel and picks the row whose second column reads
            ' "Mono (Left)", then presses Set.
            S.H.OnForm(Of DravaTix.frmChooseInput)(Sub(f)
                                                       MainWindowHarness.Control(Of CheckBox)(f, "chkShowAllChannels").Checked = True
                                                       MainWindowHarness.Control(Of ListView)(f, "ListView1").Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = "Mono (Left)").Selected = True
                                                       MainWindowHarness.Control(Of Button)(f, "BtnSet").PerformClick()
                                                   End Sub)
            S.Click("InputToolStripMenuItem_Click")
            Assert.Equal(0, S.H.Unanswered)
            ' The choice becomes the engine's default by name. The recording channel takes its
            ' device ID, while "Music 1" keeps -1.
            Assert.Equal("Line In LEFT", GlobalSettings.Engine.DefaultInput)
            Assert.Equal(S.P.Audio.GetInputDeviceID_by_Name("Line In LEFT"), S.Channel("Channel 1").InputDeviceID)
            Assert.Equal(-1L, S.Channel("Music 1").InputDeviceID)
        End Using
    End Sub

End Class
