''' <summary>The Channels menu: adding channels, the channel list, removal; clearing mute and solo.</summary>
<Collection("AudioEngine")>
Public Class Main_Channels

    ''' <summary>
    ''' Runs the menu's DropDownOpening handler first so the channel entries are rebuilt. It then
    ''' keeps only items whose Tag matches the Like pattern "chn:*", which leaves out the menu's
    ''' command entries, and returns their texts in menu order.
    ''' </summary>
    Private Shared Function Listed(ByVal S As MainSession) As String()
        S.Click("ChannelToolStripMenuItem_DropDownOpening", S.Part("ChannelToolStripMenuItem"))
        Dim Menu As ToolStripMenuItem = S.Part("ChannelToolStripMenuItem")
        Return Menu.DropDownItems.OfType(Of ToolStripMenuItem)().Where(Function(i) CStr(i.Tag) Like "chn:*").Select(Function(i) i.Text).ToArray()
    End Function

    <Fact>
    Public Sub AddedChannelsAreListedBeforeTheMainAndTheListJumpsToThem()
        Using S As New MainSession
            S.Click("mnuAddMusicChannel_Click")
            Assert.Equal("Undo add music channel", S.Part("btnUndo").Text)
            S.Click("mnuAddAudioChannel_Click")
            Assert.Equal("Undo add channel", S.Part("btnUndo").Text)
            ' The added channels sit before "Main 1" in the order they were added, so "Channel 2"
            ' follows "Music 2".
            Assert.Equal({"Channel 1", "Music 1", "Music 2", "Channel 2", "Main 1"}, Listed(S))
            Assert.True(S.Channel("Music 2").IsMusicChannel)
            Assert.False(S.Channel("Channel 2").IsMusicChannel)
            ' One output, one main: the menu item is off and the handler refuses.
            Assert.False(S.Part("mnuAddMain").Enabled)
            ' The queued OK must be used up (Unanswered is 0), so the handler is expected to show
            ' a message box and add no second main.
            S.H.OnMessageBox("OK")
            S.Click("mnuAddMain_Click")
            Assert.Equal(0, S.H.Unanswered)
            Assert.Single(S.P.AudioChannels, Function(c) c.Type = Project.AudioChannel.AudioChannelType.Main)

            Dim Menu As ToolStripMenuItem = S.Part("ChannelToolStripMenuItem")
            Menu.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text = "Music 2").PerformClick()
            ' Pumping lets the window handle the menu click before Selected is read.
            MainWindowHarness.Pump(200)
            Assert.True(S.Channel("Music 2").Selected)

            ' RemoveChannel goes straight to the track. The expected list shows that the undo then
            ' takes back adding "Channel 2" while "Music 2" stays removed.
            S.RemoveChannel(S.Channel("Music 2"))
            S.Click("btnUndo_Click")
            Assert.Equal({"Channel 1", "Music 1", "Main 1"}, Listed(S))
        End Using
    End Sub

    <Fact>
    Public Sub ClearMuteAndClearSoloResetEveryChannelAndTheirButtons()
        Using S As New MainSession
            S.Channel("Music 1").Mute = True
            S.Channel("Channel 1").Solo = True
            ' The pump gives the window time to recolour the clear buttons: Gold for any mute,
            ' DarkSeaGreen for any solo.
            MainWindowHarness.Pump(200)
            Assert.Equal(Color.Gold, S.Part("btnClearMute").BackColor)
            Assert.Equal(Color.DarkSeaGreen, S.Part("btnClearSolo").BackColor)

            S.Click("btnClearMute_Click")
            S.Click("btnClearSolo_Click")
            ' Both clears must leave every channel with neither flag, and both buttons
            ' Transparent.
            Assert.All(S.P.AudioChannels, Sub(c) Assert.False(c.Mute OrElse c.Solo))
            Assert.Equal(Color.Transparent, S.Part("btnClearMute").BackColor)
            Assert.Equal(Color.Transparent, S.Part("btnClearSolo").BackColor)
        End Using
    End Sub

End Class
