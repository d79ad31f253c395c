''' <summary>
''' The bottom panel itself and its channel tab, run through the main window's handlers as their
''' controls run them.
''' </summary>
<Collection("AudioEngine")>
Public Class Panel_ChannelTabTests

    <Fact>
    Public Sub HideAndShowTheBottomPanel()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            Dim Panel1 = S.Field(Of Panel)("Panel1")
            Dim Button = S.Field(Of PictureBox)("picBottomPanelVisibleBTN")
            ' The open height is the reference for both the collapsed check and the reopened
            ' check.
            Dim Shown As Integer = Panel1.Height
            ' A press released off the button does nothing.
            S.Run("picBottomPanelVisibleBTN_MouseUp", Button, New MouseEventArgs(MouseButtons.Left, 1, Button.Width + 5, 2, 0))
            ' The release was at Width + 5, five pixels past the button's right edge, so the
            ' height is unchanged.
            Assert.Equal(Shown, Panel1.Height)

            ' A release at (2, 2), inside the button, collapses the panel and clears the saved
            ' ShowBottomPanel setting.
            S.Run("picBottomPanelVisibleBTN_MouseUp", Button, New MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0))
            Assert.True(Panel1.Height < Shown)
            Assert.False(S.P.Settings.ShowBottomPanel)

            ' A click on the tab strip opens it again; one below the strip does not.
            Dim Tabs = S.Field(Of TabControl)("TabBottomPanel")
            S.Run("TabControl1_MouseUp", Tabs, New MouseEventArgs(MouseButtons.Left, 1, 10, 40, 0))
            Assert.False(S.P.Settings.ShowBottomPanel)
            S.Run("TabControl1_MouseUp", Tabs, New MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0))
            ' Reopening restores the exact earlier height, not just some larger one.
            Assert.Equal(Shown, Panel1.Height)
            Assert.True(S.P.Settings.ShowBottomPanel)
        End Using
    End Sub

    <Fact>
    Public Sub ChannelTabChangesTheSelectedChannel()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            Assert.Equal(S.Music.ChannelName, S.Field(Of Label)("lblChannelName").Text)

            ' The value passed is in dB and lands unchanged as the channel volume. The change
            ' becomes an undo step with its own caption.
            S.Run("CtrlVolume_ValueChanging", S.Main, -6.0)
            Assert.Equal(-6.0, S.Music.Volume, 3)
            Assert.Equal("Volume change", S.P.Undo.UndoCaption)

            ' The Scroll handler reads the bar's current value, so the value is set first. The
            ' test expects 150 to read as a pan of 0.5.
            S.Field(Of TrackBar)("TrkBarPan").Value = 150
            S.Run("TrkBarPan_Scroll", S.Main, EventArgs.Empty)
            Assert.Equal(0.5, S.Music.Pan, 3)
            ' A right-click centres the pan and sets the volume to 0 dB.
            S.Run("TrkBarPan_MouseUp", S.Main, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            S.Run("CtrlVolume_MouseUp", S.Main, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
            Assert.Equal(0.0, S.Music.Pan, 3)
            Assert.Equal(0.0, S.Music.Volume, 3)

            ' Mute and solo are separate toggles, and both stay on together.
            S.Run("btnMute_Click", S.Main, EventArgs.Empty)
            S.Run("btnSolo_Click", S.Main, EventArgs.Empty)
            Assert.True(S.Music.Mute)
            Assert.True(S.Music.Solo)

            ' 40 on the voice-removal bar is expected to read as 0.4.
            S.Field(Of TrackBar)("TrkBarVoiceRemoval").Value = 40
            S.Run("TrkBarVoiceRemoval_Scroll")
            Assert.Equal(0.4, S.Music.VoiceRemoval, 3)

            ' The answer is matched by the input box's title "Change track name" and registered
            ' before the label click.
            H.OnInputBox("Change track name", "Backing")
            S.Run("lblChannelName_Click", S.Main, EventArgs.Empty)
            ' The new name is polled for rather than asserted at once.
            MainWindowHarness.WaitFor("renamed", Function() S.Music.ChannelName = "Backing")
            Assert.Equal("Backing", S.Field(Of Label)("lblChannelName").Text)
        End Using
    End Sub

    <Fact>
    Public Sub OnlyARecordingChannelIsArmedAndOnlyAMusicChannelRemovesVoices()
        Using H As New MainWindowHarness
            Dim S As New PanelSong(H)
            S.SelectChannel(S.Music)
            ' On a music channel the record-ready button arms nothing and ends up disabled.
            S.Run("btnRecReady_Click", S.Main, EventArgs.Empty)
            Assert.False(S.Music.Record)
            Assert.False(S.Field(Of Button)("btnRecReady").Enabled)

            S.SelectChannel(S.Recording)
            ' On the recording channel the voice-removal bar is disabled. Running its Scroll
            ' handler with 40 anyway still leaves the value at 0.
            Assert.False(S.Field(Of TrackBar)("TrkBarVoiceRemoval").Enabled)
            S.Field(Of TrackBar)("TrkBarVoiceRemoval").Value = 40
            S.Run("TrkBarVoiceRemoval_Scroll")
            Assert.Equal(0.0, S.Recording.VoiceRemoval, 3)
            S.Run("btnRecReady_Click", S.Main, EventArgs.Empty)
            Assert.True(S.Recording.Record)
            ' The button's Tag holds "enabled" once the channel is armed.
            Assert.Equal("enabled", CStr(S.Field(Of Button)("btnRecReady").Tag))
        End Using
    End Sub

End Class
