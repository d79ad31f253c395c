Imports GlobalDefinitions

''' <summary>The toolbar's transport buttons, the space-key options and the position display.</summary>
<Collection("AudioEngine")>
Public Class Main_Transport

    Private Shared Function Position(ByVal S As MainSession) As Double
        Return S.P.Cursor.Position
    End Function

    <Fact>
    Public Sub TransportButtonsPlayPauseStopAndMoveTheCursor()
        Using S As New MainSession
            S.AddClip(S.Channel("Music 1"), 0, 12)
            S.Click("ibtnStart_Click")
            Assert.True(S.P.IsPlaying)
            MainWindowHarness.Pump(1200)
            S.Click("btnPause_Click")
            Assert.False(S.P.IsPlaying)
            Dim Paused As Double = Position(S)
            Assert.InRange(Paused, 0.5, 3)
            ' The position display shows where the cursor stands.
            MainWindowHarness.WaitFor("display", Function() S.Part("lblPosition").Text = Util.GetMinutesSecsCaption(Position(S), False, False), 5)

            S.Click("ibtnStart_Click")
            MainWindowHarness.Pump(500)
            S.Click("btnStop_Click")
            Assert.False(S.P.IsPlaying)
            ' Stop jumps back to where play started.
            Assert.Equal(Paused, Position(S))

            S.Click("btnForward_Click")
            Assert.Equal(Paused + 5, Position(S), 0)
            S.Click("btnBack_Click")
            S.Click("btnBack_Click")
            Assert.Equal(0, Position(S))
            S.Click("btnGoToEnd_Click")
            Assert.Equal(12, Position(S), 1)
            S.Click("ibtnRewind_Click")
            Assert.Equal(0, Position(S))
        End Using
    End Sub

    <Fact>
    Public Sub PlaybackStopsPastTheProjectsEnd()
        Using S As New MainSession
            S.AddClip(S.Channel("Music 1"), 0, 1)
            Dim Started As Date = Date.Now
            S.Click("ibtnStart_Click")
            MainWindowHarness.WaitFor("auto stop", Function() Not S.P.IsPlaying, 10)
            ' The margin is one beat (a second) past the end; the stop jumps back to the start.
            Assert.InRange((Date.Now - Started).TotalSeconds, 1.8, 6)
            Assert.Equal(0, Position(S))
            MainWindowHarness.WaitFor("display back at the start", Function() S.Part("lblPosition").Text = "00:00.00", 5)
        End Using
    End Sub

    <Fact>
    Public Sub SpaceKeyOptionDecidesWhatStartDoesWhilePlaying()
        Using S As New MainSession
            S.AddClip(S.Channel("Music 1"), 0, 20)
            Dim Mode As Func(Of Integer, Boolean) =
                Function(n)
                    S.Click("mnuSpcOpt_Click", S.Part("mnuSpcOpt" & n))
                    S.Click("mnuSpaceKey_DropDownOpening")
                    Assert.True(S.Part("mnuSpcOpt" & n).Checked)
                    Assert.False(S.Part("mnuSpcOpt" & ((n + 1) Mod 3)).Checked)
                    S.P.Seek(2)
                    S.Click("ibtnStart_Click")
                    MainWindowHarness.Pump(600)
                    S.Click("ibtnStart_Click")
                    Assert.False(S.P.IsPlaying)
                    ' A pause holds the cursor where it was; a stop jumps back to where play started.
                    Return Position(S) > 2.2
                End Function
            Assert.True(Mode(0))
            Assert.False(Mode(1))
            Assert.True(Mode(2))
            ' Option 2 stops when a channel is ready to record.
            S.Channel("Channel 1").Record = True
            Assert.False(Mode(2))
            Assert.Equal(2, GlobalSettings.MainWindow.SpaceKeyBehaviour)
        End Using
    End Sub

End Class
