Imports GlobalDefinitions
Imports H_ = Tests.MainWindowHarness

''' <summary>
''' The keyboard controller's jobs: opened from the main window's Window menu on a new project and
''' driven through its own keys, buttons and menus. Its spoken notices go to "espeak-ng", here a
''' script of that name that writes down what it is given.
''' </summary>
<Collection("AudioEngine")>
Public Class KC_KeyboardControllerTests
    Implements IDisposable

    ''' <summary>
    ''' The harness comes first because field initializers run in declaration order, and Spoken
    ''' below already needs H.Folder.
    ''' </summary>
    Private ReadOnly H As New MainWindowHarness
    ''' <summary>
    ''' The espeak-ng script appends each text it gets here, followed by a newline, so the file
    ''' collects every notice of a test and the checks below look for one with Contains.
    ''' </summary>
    Private ReadOnly Spoken As String = IO.Path.Combine(H.Folder, "spoken.txt")
    ''' <summary>
    ''' Read by the initializer, before the constructor puts Bin in front of it, so Dispose can put
    ''' back the PATH the process had.
    ''' </summary>
    Private ReadOnly OldPath As String = Environment.GetEnvironmentVariable("PATH")
    Private ReadOnly P As Project.ProjectClass
    Private ReadOnly KC As DravaTix.frmKeyboardController

    Public Sub New()
        ' As the speech stand-in runs espeak-ng: "--voices" lists the voices, the text comes on stdin.
        Dim Bin As String = IO.Path.Combine(H.Folder, "bin")
        ' Bin lies inside H.Folder, so the harness's Dispose deletes it along with the rest of the
        ' test folder.
        IO.Directory.CreateDirectory(Bin)
        Dim Script As String = IO.Path.Combine(Bin, "espeak-ng")
        ' Called with "--voices", the script prints a header and one en-us voice; called any other
        ' way, it appends its stdin and then an empty echo (a line break) to Spoken.
        IO.File.WriteAllText(Script, "#!/bin/sh" & vbLf & "if [ ""$1"" = --voices ]; then echo 'Pty Language Age/Gender'; echo ' 2 en-us --/M'; " &
                             "else cat >> '" & Spoken & "'; echo >> '" & Spoken & "'; fi" & vbLf)
        ' A file written this way is not executable, and without the execute bit the program could
        ' not run the script found on PATH.
        Process.Start("chmod", "+x """ & Script & """").WaitForExit()
        ' Bin goes first, so a search of PATH finds this espeak-ng before any installed one;
        ' processes started later inherit the changed variable.
        Environment.SetEnvironmentVariable("PATH", Bin & IO.Path.PathSeparator & OldPath)
        ' KCSettings is shared, so each test starts from fresh settings; otherwise, for example,
        ' an unticked volume reminder from one test would carry into the next.
        DravaTix.frmKeyboardController.KCSettings = New DravaTix.frmKeyboardController.KCSettingsClass
        ' The harness builds H.Folder under {LocalApplicationData}, so this path names
        ' H.Folder\Effects, where SaveFXSetupSavesTheChannelsEffectsAsATemplate looks for the
        ' template.
        GlobalSettings.EffectsTemplatePath = "{LocalApplicationData}\" & IO.Path.GetFileName(H.Folder) & "\Effects"

        Dim Main = H.StartMainWindow()
        GlobalSettings.Engine.DefaultInput = "In 1"
        Main.CreateNewProject(IO.Path.Combine(H.ProjectsFolder, "KC", "KC.dravatix"), True)
        P = MainWindowTests.ProjectOf(Main)
        ' The handler opens the controller as the Window menu would and keeps it in the main
        ' window's frmKeyboardControllerOBJ field, which is read on the next line.
        H_.Run(Main, "mnuKeyboardController_Click", Main, EventArgs.Empty)
        KC = DirectCast(H_.GetField(Main, "frmKeyboardControllerOBJ"), DravaTix.frmKeyboardController)
        H_.WaitFor("keyboard controller", Function() KC.Visible)
        ' After the form turns visible, the events its loading posted still get 300 ms to run
        ' before any test starts pressing keys.
        H_.Pump(300)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        H.Dispose()
        ' Runs after H.Dispose, which has closed the forms and deleted the folder that held the
        ' script.
        Environment.SetEnvironmentVariable("PATH", OldPath)
    End Sub

    Private Sub Press(ByVal Key As Keys)
        ' The KeyDown handler is called directly, so modifiers travel inside the Keys value, as in
        ' Keys.Subtract Or Keys.Control.
        H_.Run(KC, "frmKeyboardController_KeyDown", KC, New KeyEventArgs(Key))
    End Sub

    Private Function Selected() As Long
        ' The controller's private selection, read again on every call so that it follows key
        ' presses and menu picks.
        Return CLng(H_.GetField(KC, "SelectedChannelID"))
    End Function

    ''' <summary>The controller's Add music button on the music channel: a 2 s tone added at Beat.</summary>
    Private Function AddMusicAt(ByVal Beat As Double) As AudioEngine.WaveEventClass
        Dim Music = P.AudioChannels.First(Function(c) c.IsMusicChannel)
        ' A menu item made here carries the music channel's ID in Tag, just as the channel menu's
        ' own items do, and that selects the channel for the button below.
        H_.Run(KC, "mnuChannelN_Click", New ToolStripMenuItem With {.Tag = Music.ID}, EventArgs.Empty)
        P.Seek(Beat)
        Dim Wav As String = IO.Path.Combine(H.Folder, "tone.wav")
        H_.MakeWav(Wav, 2)
        ' Both answers are queued before btnAddMusic_Click runs, because the handler opens the
        ' library and then the add dialog itself, and the harness timer answers them while they
        ' are open.
        H.OnForm(Of DravaTix.frmAudioLibrary)(Sub(f)
                                                 f.SelectedFile = Wav
                                                 f.DialogResult = DialogResult.OK
                                             End Sub)
        H.OnForm(Of CommonForms.frmAddAudioFile)(Sub(f) H_.Control(Of Button)(f, "btnAdd").PerformClick())
        H_.Run(KC, "btnAddMusic_Click", KC, EventArgs.Empty)
        ' Adding the clip is not assumed to be done when the handler returns; the wait gives up
        ' with a TimeoutException after the harness's default 30 s.
        H_.WaitFor("clip", Function() Music.AudioEngineEvents.EventsList.Count > 0)
        ' The newest event is taken, so the returned clip is the one just added even when the
        ' channel already held others.
        Return Music.AudioEngineEvents.EventsList.Cast(Of AudioEngine.WaveEventClass)().Last()
    End Function

    ''' <summary>The VB input box (a plain form) that has Title gets Text typed in, then OK; Shown is what it offered.</summary>
    Private Sub OnInputBox(ByVal Title As String, ByVal Text As String, ByVal Shown As Action(Of String))
        ' Shown gets the box's text before it is overwritten, so a test sees what the dialog
        ' offered; the OK button is found with its & mnemonic marker removed.
        H.OnForm(Function(f) f.Text = Title AndAlso f.Controls.OfType(Of TextBox)().Any(),
                 Sub(f)
                     Dim Box = f.Controls.OfType(Of TextBox)().First()
                     Shown(Box.Text)
                     Box.Text = Text
                     f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                 End Sub)
    End Sub

    <Fact>
    Public Sub NumpadKeysChangeVolumeAndPanWithOneUndoEachAndSpeakThem()
        Dim Chn = P.AudioChannel(Selected())
        Dim Undos As Integer = P.Undo.UndoCount
        ' The three changes together must add one undo step, not three.
        Press(Keys.Add) : Press(Keys.Add) : Press(Keys.Subtract Or Keys.Control)
        ' One Add press takes a new channel from 0 to 1 dB (see
        ' ReopenedControllerChangesTheVolume), so 0 + 1 + 1 − 0.1 = 1.9: Control with Subtract
        ' steps by a tenth.
        Assert.Equal(1.9, Chn.Volume, 6)
        Assert.Equal(Undos + 1, P.Undo.UndoCount)
        ' Speech runs through the outside script, so the file may not exist yet when the keys
        ' return; the wait covers both its creation and its content.
        H_.WaitFor("volume spoken", Function() IO.File.Exists(Spoken) AndAlso IO.File.ReadAllText(Spoken).Contains("1.9 dB New channel volume"))
        Press(Keys.Divide)
        ' Divide moves the pan from 0 to −0.1, and the spoken form of that is "10 % Left".
        Assert.Equal(-0.1, Chn.Pan, 6)
        Assert.Equal(Undos + 2, P.Undo.UndoCount)
        H_.WaitFor("pan spoken", Function() IO.File.ReadAllText(Spoken).Contains("10 % Left stereo panning"))
    End Sub

    <Fact>
    Public Sub DigitKeysSelectTheChannelThatTheChannelMenuNumbers()
        ' The main channel put between them: only audio channels of the Input type are numbered.
        Dim MainID As Long = P.AudioChannels.First(Function(c) c.Type = Project.AudioChannel.AudioChannelType.Main).ID
        ' The main channel is moved to index 1 of ChannelsOrder so that it sits between channels
        ' that do get numbers.
        P.ChannelsOrder.Remove(MainID)
        P.ChannelsOrder.Insert(1, MainID)
        ' The menu is built from the order only when this runs, so without it the numbers would
        ' still follow the old order.
        H_.Run(KC, "UpdateChannelSelectionMenu")
        Dim Menu = DirectCast(H_.GetField(KC, "mnuParentChannelSelect"), ContextMenuStrip)
        Dim Second = Menu.Items.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text.EndsWith("(2)"))
        ' The numbered channels come first, one after the other, above the menu's own items.
        Assert.Same(Second, Menu.Items(1))
        Press(Keys.D2)
        ' Digit 2 selects the channel whose menu item ends in "(2)", and that is the music channel
        ' here.
        Assert.Equal(CLng(Second.Tag), Selected())
        Assert.True(P.AudioChannel(Selected()).IsMusicChannel)
    End Sub

    <Fact>
    Public Sub EditSubmenuItemsPressTheirButtons()
        ' The clip is a 2 s tone at beat 0, so its end lies beyond beat 1 before trimming.
        Dim Clip = AddMusicAt(0)
        Dim Clock = P.AudioEngineOBJ.MidiClock
        P.Seek(1)
        Dim Trim = DirectCast(H_.GetField(KC, "mnuTrim"), ToolStripMenuItem)
        Trim.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text = "Trim right").PerformClick()
        H_.Pump(200)
        ' Trim right cuts the clip at the cursor, so it now ends at beat 1.0 (checked to three
        ' decimals).
        Assert.Equal(1.0, Clip.GetEndBeatN(Clock, 0), 3)
        Assert.Equal(Keys.Control Or Keys.R, Trim.DropDownItems.OfType(Of ToolStripMenuItem)().First(Function(m) m.Text = "Trim right").ShortcutKeys)
        ' Each submenu holds the buttons of the tab it names: Split's one item splits at the cursor.
        P.Seek(0.5)
        Dim Split = DirectCast(H_.GetField(KC, "mnuSplit"), ToolStripMenuItem)
        Assert.Equal({"Split"}, Split.DropDownItems.OfType(Of ToolStripMenuItem)().Select(Function(m) m.Text))
        Split.DropDownItems(0).PerformClick()
        H_.Pump(200)
        ' Split at 0.5 leaves this clip object as the left part, so its end moves to the cursor.
        Assert.Equal(0.5, Clip.GetEndBeatN(Clock, 0), 3)
    End Sub

    <Fact>
    Public Sub ReopenedControllerChangesTheVolume()
        Dim Main = DirectCast(KC.Owner, DravaTix.frmMain)
        ' Closing the form makes the main window's handler create a new controller instead of
        ' showing the closed one.
        KC.Close()
        H_.Run(Main, "mnuKeyboardController_Click", Main, EventArgs.Empty)
        Dim Reopened = DirectCast(H_.GetField(Main, "frmKeyboardControllerOBJ"), DravaTix.frmKeyboardController)
        H_.WaitFor("keyboard controller", Function() Reopened.Visible)
        H_.Pump(300)
        Dim Chn = P.AudioChannel(CLng(H_.GetField(Reopened, "SelectedChannelID")))
        H_.Run(Reopened, "frmKeyboardController_KeyDown", Reopened, New KeyEventArgs(Keys.Add))
        ' The new instance's key acts on the project, taking the channel from 0 to 1 dB.
        Assert.Equal(1, Chn.Volume, 6)
    End Sub

    <Fact>
    Public Sub VolumeReminderShowsUntilDontShowAgainIsTicked()
        Dim Reminders As Integer = 0
        ' The loop opens the volume dialog twice; the reminder answer is queued both times, but
        ' only the first reminder may appear.
        For Each Level As String In {"3", "-2.5"}
            H.OnForm(Of DravaTix.frmDialogEX)(Sub(f)
                                                  Reminders += 1
                                                  ' Ticking this box is what turns ShowVolumeDialog
                                                  ' off for the second pass.
                                                  H_.Control(Of CheckBox)(f, "CheckBox1").Checked = True
                                                  H_.Control(Of Button)(f, "OK_Button").PerformClick()
                                              End Sub)
            H.OnForm(Of DravaTix.frmKC_VolDialog)(Sub(f)
                                                      H_.Control(Of TextBox)(f, "TextBox1").Text = Level
                                                      H_.Control(Of Button)(f, "OK_Button").PerformClick()
                                                  End Sub)
            H_.Run(KC, "btnVolume_Click", KC, EventArgs.Empty)
        Next
        Assert.Equal(1, Reminders)
        Assert.False(DravaTix.frmKeyboardController.KCSettings.ShowVolumeDialog)
        ' Only the last level typed, −2.5, stays on the channel.
        Assert.Equal(-2.5, P.AudioChannel(Selected()).Volume, 6)
    End Sub

    <Fact>
    Public Sub PanDialogOpensAtTheChannelsPan()
        P.AudioChannel(Selected()).Pan = 0.3
        Dim Shown As String = Nothing
        ' The reminder shows here because each test starts with fresh KCSettings.
        H.OnForm(Of DravaTix.frmDialogEX)(Sub(f) H_.Control(Of Button)(f, "OK_Button").PerformClick())
        H.OnForm(Of DravaTix.frmKC_PanDialog)(Sub(f)
                                                  Shown = H_.Control(Of TextBox)(f, "TextBox1").Text
                                                  ' Cancel leaves the pan at 0.3; only the text the
                                                  ' dialog offered is checked.
                                                  H_.Control(Of Button)(f, "Cancel_Button").PerformClick()
                                              End Sub)
        H_.Run(KC, "btnPan_Click", KC, EventArgs.Empty)
        ' A pan of 0.3 is offered as 30 percent, to the right because it is positive.
        Assert.Equal("30 % Right", Shown)
    End Sub

    <Fact>
    Public Sub PanDialogShowsElevenPercentAfterElevenUpPressesFromCenter()
        P.AudioChannel(Selected()).Pan = 0
        Dim Shown As String = Nothing
        H.OnForm(Of DravaTix.frmDialogEX)(Sub(f) H_.Control(Of Button)(f, "OK_Button").PerformClick())
        H.OnForm(Of DravaTix.frmKC_PanDialog)(Sub(f)
                                                  Dim Box = H_.Control(Of TextBox)(f, "TextBox1")
                                                  For i As Integer = 1 To 11
                                                      ' Each Up press goes to the text box's own KeyDown
                                                      ' handler, and each one moves the pan by one
                                                      ' percent: 0 + 11 × 1 = 11.
                                                      H_.Run(f, "TextBox1_KeyDown", Box, New KeyEventArgs(Keys.Up))
                                                  Next
                                                  Shown = Box.Text
                                                  H_.Control(Of Button)(f, "Cancel_Button").PerformClick()
                                              End Sub)
        H_.Run(KC, "btnPan_Click", KC, EventArgs.Empty)
        Assert.Equal("11 % Right", Shown)
    End Sub

    <Fact>
    Public Sub SetClipPositionOffersTheClipsTimeAndMovesItThere()
        Dim Clock = P.AudioEngineOBJ.MidiClock
        ' Ten seconds of samples converted to a beat, so the clip starts at exactly 00:10.
        Dim Clip = AddMusicAt(Clock.GetBeatN_From_Sample(10 * AudioEngine.AE.SampleRate, 0))
        Dim Offered As String = Nothing
        OnInputBox("Set clip position", "0:03", Sub(t) Offered = t)
        H_.Run(KC, "btnClipSetPosition_Click", KC, EventArgs.Empty)
        ' The offered time is minutes:seconds.milliseconds, which is "00:10.000" for 10 s.
        Assert.Equal("00:10.000", Offered)
        ' Typing "0:03" moves the clip to 3 s; the check converts its BeatPos back to samples and
        ' divides by the sample rate.
        Assert.Equal(3.0, Clock.GetSample_From_BeatN(Clip.BeatPos, 0) / AudioEngine.AE.SampleRate, 3)
    End Sub

    <Fact>
    Public Sub JumpToListsTheClipsByTimeAndSeeksToTheChosenOne()
        Dim Clock = P.AudioEngineOBJ.MidiClock
        ' 59.6 s: minutes are whole minutes, not rounded up.
        AddMusicAt(Clock.GetBeatN_From_Sample(59.6 * AudioEngine.AE.SampleRate, 0))
        ' Starting from 0 means the final cursor position can only come from the jump.
        P.Seek(0)
        Dim Listed() As String = Nothing
        H.OnForm(Of DravaTix.frmKC_JumpTo)(Sub(f)
                                               Dim List = H_.Control(Of DravaTix.filteredListBox)(f, "FilteredListBox1").ListBox1
                                               Listed = List.Items.Cast(Of Object)().Select(Function(i) i.ToString()).ToArray()
                                               List.SelectedIndex = 0
                                               H_.Control(Of Button)(f, "OK_Button").PerformClick()
                                           End Sub)
        H_.Run(KC, "btnPosition_Click", KC, EventArgs.Empty)
        ' The list holds the one clip by its start time and title.
        Assert.Equal({"(00:59) tone"}, Listed)
        ' The seek goes to the clip's exact start, 59.6 s, not to the whole second the list shows.
        Assert.Equal(59.6, P.Cursor.PositionSECS, 2)
    End Sub

    <Fact>
    Public Sub SaveFXSetupSavesTheChannelsEffectsAsATemplate()
        ' The backslash in the name makes KC a subfolder of the template folder and Voice the file
        ' name; the text offered is ignored.
        OnInputBox("Save effects settings", "KC\Voice", Sub(t)
                                                         End Sub)
        H_.Run(KC, "btnSaveFX_Click", KC, EventArgs.Empty)
        Assert.True(IO.File.Exists(IO.Path.Combine(H.Folder, "Effects", "KC", "Voice.xml")))
        ' The channel keeps the template name as it was typed, backslash included.
        Assert.Equal("KC\Voice", P.AudioChannel(Selected()).FxTemplate)
        Dim Tree = DirectCast(H_.GetField(KC, "FxTreeView"), TreeView)
        ' The controller's effects tree now shows the new template under a KC node.
        Assert.Equal("Voice", Tree.Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "KC").Nodes(0).Text)
    End Sub

End Class
