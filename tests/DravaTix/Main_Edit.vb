Imports GlobalDefinitions

''' <summary>The Edit menu and the toolbar's edit buttons: undo, clipboard, delete, split, selections, moves and alignment.</summary>
<Collection("AudioEngine")>
Public Class Main_Edit

    ''' <summary>
    ''' Start positions come in BeatPos order because Clips sorts them. They are rounded to two
    ''' places so array equality is not broken by small floating-point drift.
    ''' </summary>
    Private Shared Function Starts(ByVal Chn As Project.AudioChannel) As Double()
        Return MainSession.Clips(Chn).Select(Function(c) Math.Round(c.BeatPos, 2)).ToArray()
    End Function

    ''' <summary>Only Clip is selected, on its selected channel.</summary>
    Private Shared Sub SelectOnly(ByVal S As MainSession, ByVal Chn As Project.AudioChannel, ByVal Clip As AudioEngine.WaveEventClass)
        ' Clearing clips and channels comes before setting the flags; a Select None run afterwards
        ' could drop the clip's flag again. Copy, cut, delete and split then act on exactly this
        ' one clip.
        S.Click("imnuSelectNone_Click")
        S.P.Util.ClearChannelSelection()
        Chn.Selected = True
        Clip.Selected = True
    End Sub

    <Fact>
    Public Sub ClipboardDeleteAndSplitChangeTheClipsAndUndoRedoNameThem()
        Using S As New MainSession
            Dim Chn = S.Channel("Music 1")
            Dim A = S.AddClip(Chn, 0, 4)
            Assert.Equal("Undo add audio file", S.Part("btnUndo").Text)

            SelectOnly(S, Chn, A)
            S.Click("btnCopy_Click")
            S.P.Seek(10)
            ' The paste lands at the cursor, 10, so the starts become 0 and 10.
            S.Click("btnPaste_Click", S.Main)
            Assert.Equal({0.0, 10.0}, Starts(Chn))

            ' Paste at: the dialog pastes at the cursor on the channel it maps.
            S.P.Seek(20)
            ' The form handler is registered before the menu click that opens the dialog; it
            ' presses Paste, which pastes at the cursor (20).
            S.H.OnForm(Of CommonForms.frmPasteAt)(Sub(f) MainWindowHarness.Control(Of Button)(f, "btnPaste").PerformClick())
            S.Click("mnuPasteAt_Click")
            Assert.Equal({0.0, 10.0, 20.0}, Starts(Chn))

            ' Clips are sorted by start, so index 2 is the clip pasted at 20; cutting it leaves 0
            ' and 10.
            SelectOnly(S, Chn, MainSession.Clips(Chn)(2))
            S.Click("btnCut_Click")
            Assert.Equal({0.0, 10.0}, Starts(Chn))

            SelectOnly(S, Chn, MainSession.Clips(Chn)(1))
            S.Click("btnDelete_Click")
            Assert.Equal({0.0}, Starts(Chn))

            SelectOnly(S, Chn, A)
            S.P.Seek(1.5)
            ' Splitting the 4-second clip A at 1.5 leaves two clips, starting at 0 and at 1.5.
            S.Click("btnSplit_Click")
            Assert.Equal({0.0, 1.5}, Starts(Chn))

            Dim Caption As String = S.Part("btnUndo").Text
            S.Click("btnUndo_Click")
            Assert.Equal({0.0}, Starts(Chn))
            ' The redo caption is the captured undo caption with "Undo" swapped for "Redo", for
            ' example "Undo split" becoming "Redo split".
            Assert.Equal(Caption.Replace("Undo", "Redo"), S.Part("mnuRedo").Text)
            S.Click("mnuRedo_Click")
            Assert.Equal({0.0, 1.5}, Starts(Chn))
            ' Six steps were recorded (add, paste, paste at, cut, delete, split), so ten undos
            ' empty the history. The extra clicks must do no harm, and the caption falls back to
            ' bare "Undo".
            For i As Integer = 1 To 10
                S.Click("mnuUndo_Click")
            Next
            Assert.Empty(Starts(Chn))
            Assert.False(S.Part("btnUndo").Enabled)
            Assert.Equal("Undo", S.Part("mnuUndo").Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectAllNoneAndFromTo()
        Using S As New MainSession
            Dim Clips = {S.AddClip(S.Channel("Music 1"), 0, 2), S.AddClip(S.Channel("Channel 1"), 5, 2), S.AddClip(S.Channel("Music 1"), 10, 2)}
            S.Click("mnuSelectAll_Click")
            Assert.All(Clips, Sub(c) Assert.True(c.Selected))
            S.Click("imnuSelectNone_Click")
            Assert.All(Clips, Sub(c) Assert.False(c.Selected))

            ' With the range 4 to 9, only the clip at 5 (ending at 7) lies inside it. The clip at
            ' 0 ends at 2 and the clip at 10 starts after 9.
            S.H.OnForm(Of CommonForms.frmSelectFrom)(Sub(f)
                                                         MainWindowHarness.Control(Of NumericUpDown)(f, "numFrom").Value = 4
                                                         MainWindowHarness.Control(Of NumericUpDown)(f, "numTo").Value = 9
                                                         MainWindowHarness.Control(Of Button)(f, "OK_Button").PerformClick()
                                                     End Sub)
            S.Click("mnuSelectFromTo_Click")
            Assert.Equal({False, True, False}, Clips.Select(Function(c) c.Selected))
        End Using
    End Sub

    <Fact>
    Public Sub SelectedClipMovesToItsNeighbours()
        Using S As New MainSession
            Dim Chn = S.Channel("Music 1")
            S.AddClip(Chn, 0, 2)
            Dim B = S.AddClip(Chn, 6, 2)
            S.AddClip(Chn, 12, 2)
            SelectOnly(S, Chn, B)
            S.Click("btnMoveEvLeft_Click")
            ' B starts at 6 and its left neighbour spans 0 to 2, so moving left puts B at 2, right
            ' against that clip.
            Assert.Equal(2, B.BeatPos, 2)
            S.Click("btnMoveEvRight_Click")
            ' The right neighbour starts at 12 and B is 2 long, so moving right ends B at 12 and
            ' starts it at 10.
            Assert.Equal(10, B.BeatPos, 2)
        End Using
    End Sub

    <Fact>
    Public Sub AlignMenuSetsTheGridAndClipAlignmentAndTheTipShowsAtAMove()
        Using S As New MainSession
            Dim Item As ToolStripMenuItem = S.Part("mnuAlign2")
            ' The mnuAlign1 handler is called with mnuAlign2 as sender: the grid value is read
            ' from the sender's Tag, and the check mark moves to it.
            S.Click("mnuAlign1_Click", Item)
            Assert.Equal(CDbl(Item.Tag), S.Main.TrackEditor.AlignXValue)
            Assert.True(Item.Checked)
            Assert.False(S.Part("mnuAlign1").Checked)

            Dim Before As Boolean = S.Main.TrackEditor.AlignToClips
            S.Click("mnuAlignToClips_Click")
            ' The drop-down's opening refreshes the check mark from AlignToClips, which the next
            ' assert compares.
            S.Click("btnAlign_DropDownOpening")
            Assert.NotEqual(Before, S.Main.TrackEditor.AlignToClips)
            Assert.Equal(S.Main.TrackEditor.AlignToClips, S.Part("mnuAlignToClips").Checked)

            ' The tip tells the grid at the first moves only.
            GlobalSettings.MainWindow.AlignTipShownCounter = 15
            ' The handler is run with one argument, the alignment in seconds, and Single requires
            ' exactly one tip window.
            MainWindowHarness.Run(S.Main, "TrackEditor_StartClipMovement", 0.5)
            Dim Tip = Application.OpenForms.OfType(Of DravaTix.frmMoveAlignInfo)().Single()
            Assert.Equal("Movement is aligned to 0.5 second(s)", MainWindowHarness.Control(Of Label)(Tip, "Label1").Text)
            ' Closing the tip first means the empty check below sees only a window opened by the
            ' second start.
            Tip.Close()
            MainWindowHarness.Run(S.Main, "TrackEditor_StartClipMovement", 0.0)
            Assert.Empty(Application.OpenForms.OfType(Of DravaTix.frmMoveAlignInfo)())
        End Using
    End Sub

End Class
