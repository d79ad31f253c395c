Imports System.IO
Imports System.Reflection
Imports AudioEngine
Imports BriteRel
Imports GlobalDefinitions
Imports Project
Imports TrackEditor
Imports AudioChannel = Project.AudioChannel

''' <summary>
''' The track editor as the main window shows it: a new project with its audio, music and main
''' channels, a clip on the audio and on the music channel, and a volume automation. The tests press,
''' drag and click in the editor's own container (as WinForms raises it), press its keys, and answer
''' its menus and dialogs, then read the project back.
''' </summary>
<Collection("TrackEditor")>
Public Class TrackEditorTests
    Implements IDisposable

    Private Const Rate As Integer = 44100
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dravatix-editor-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly SettingsFolder As String = GlobalDefinitionsTests.UseTempSettingsFolder()
    Private ReadOnly P As ProjectClass
    Private ReadOnly Editor As frmTrackEditor
    Private ReadOnly Box As GFControlContainer
    Private ReadOnly AudioID As Long
    Private ReadOnly MusicID As Long
    Private ReadOnly Volume As AutomationClass

    Public Sub New()
        GlobalSettings.Engine = New GlobalSettings.EngineSettings
        ' As at the program's start, the devices are numbered from 1 (other tests started the engine).
        ProjectTests.StartEngine()
        ' The engines of the project (and of the editor's own first project) take the devices that
        ' Global_Init lists.
        P = New ProjectClass
        Editor = New frmTrackEditor
        Assert.True(P.SetProjectPath(Path.Combine(Folder, "song"), True))
        P.FileName = "song.dravatix"
        ' In the order the main window makes a new project.
        Editor.Size = New Size(1100, 600)
        Editor.Project = P
        SaveFileManager.TrackEditor = Editor
        Editor.Show()
        AudioID = P.Edit.Track.AddNewAudioTrack()
        MusicID = P.Edit.Track.AddNewMusicTrack()
        P.Edit.Track.AddNewMain()
        Assert.True(P.Activate())
        Box = CType(Editor.Controls.Find("GfControlContainer1", True)(0), GFControlContainer)
        Dim Wave As String = MakeWave(8)
        ' At the project's 60 BPM a beat is a second: the clips span beats 8-16 and 1-9.
        AddClip(AudioID, 8, Wave)
        AddClip(MusicID, 1, Wave)
        P.Edit.Automation.AddAutomationToChannel(AudioID, AutomationClass.AutomationType_ENUM.Volume, 0, 0, 0)
        Volume = P.AudioChannel(AudioID).Automation(0)
        P.Edit.Automation.AddPoint(Volume, 2, 0.3)
        P.Edit.Automation.AddPoint(Volume, 6, 0.9)
        Volume.UnLockEventList()
        Editor.UpdateChannelsControls()
        Editor.UpdateAllChannelsEvents()
        P.RaiseEvent_ProjectLengthChanged(Editor)
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' As the main window does: the editor lets go of the project, then closes.
        Editor.Project = Nothing
        Editor.Close()
        P.Close()
        AE.Global_Free()
        For Each Dir As String In {Folder, SettingsFolder}
            Try : Directory.Delete(Dir, True) : Catch ex As IOException : End Try
        Next
    End Sub

    ''' <summary>A 16-bit stereo WAV whose level swells and falls once a second.</summary>
    Private Function MakeWave(ByVal Seconds As Integer) As String
        Directory.CreateDirectory(Folder)
        Return EngineTests.MakeWave(Path.Combine(Folder, "tone.wav"), Seconds * Rate, 2,
                                    Function(c, i)
                                        Dim t As Double = i / Rate
                                        Return CShort(6000 * Math.Abs(Math.Sin(Math.PI * t)) * Math.Sin(2 * Math.PI * 220 * t))
                                    End Function)
    End Function

    Private Sub AddClip(ByVal ChannelID As Long, ByVal BeatPos As Double, ByVal FilePath As String)
        With P.AudioChannel(ChannelID).AudioEngineEvents
            .LockEventList()
            P.Edit.Events.AddAudioEvent(ChannelID, BeatPos, New AudioFileInfo(FilePath), False)
            .UnLockEventList()
        End With
    End Sub

    Private Function Clips(ByVal ChannelID As Long) As List(Of WaveEventClass)
        Return P.AudioChannel(ChannelID).AudioEngineEvents.EventsList
    End Function

    Private Function Lane(ByVal ChannelID As Long) As GFTrackEventsCtrlParentClass
        Return Box.ChildControls.OfType(Of GFTrackEventsCtrlParentClass).Single(Function(l) l.SourceChannelID = ChannelID)
    End Function

    ''' <summary>The control the lane shows for the channel's first clip.</summary>
    Private Function ClipCtrl(ByVal ChannelID As Long) As GFWaveformCtrl
        Dim ID As Long = Clips(ChannelID)(0).ID
        Return Lane(ChannelID).GetChildControls().OfType(Of GFWaveformCtrl).Single(Function(c) c.EventID = ID)
    End Function

    Private Function Body(ByVal Ctrl As GFWaveformCtrl) As Point
        Return New Point(Ctrl.Rect.X + Ctrl.Rect.Width \ 2, Ctrl.Rect.Y + Ctrl.Rect.Height * 3 \ 4)
    End Function

    <Fact>
    Public Sub ShowsEachChannelAsALaneWithItsClipsAndTheirWaveforms()
        Assert.Equal(3, Box.ChildControls.OfType(Of GFAudioTrackEventsCtrl).Count())
        Dim Music As GFWaveformCtrl = ClipCtrl(MusicID)
        Dim PPB As Double = Lane(MusicID).PixelsPerBeat
        Assert.Equal(Lane(MusicID).Rect.X + CInt(1 * PPB), Music.Rect.X)
        Assert.Equal(CInt(8 * PPB), Music.Rect.Width)
        Assert.Equal("tone", Music.Title)
        ' The wave swells to its peak half a second in and falls silent at a second: the loud
        ' column shows far fewer pixels of the bare clip body than the silent one.
        Using Img As Bitmap = Shot()
            Dim Bare As Color = Img.GetPixel(Music.Rect.X + CInt(1 * PPB), Music.Rect.Bottom - 3)
            Dim BareIn = Function(X As Integer) Enumerable.Range(Music.Rect.Y + Music.Rect.Height \ 3, Music.Rect.Height * 2 \ 3 - 2).Count(Function(Y) Img.GetPixel(X, Y) = Bare)
            Assert.True(BareIn(Music.Rect.X + CInt(0.5 * PPB)) + 10 < BareIn(Music.Rect.X + CInt(1 * PPB)))
        End Using
    End Sub

    <Fact>
    Public Sub ClickSelectsTheClipAlone()
        ClickAt(Body(ClipCtrl(AudioID)))
        Assert.True(Clips(AudioID)(0).Selected)
        ClickAt(Body(ClipCtrl(MusicID)))
        Assert.False(Clips(AudioID)(0).Selected)
        Assert.True(Clips(MusicID)(0).Selected)
        Assert.True(ClipCtrl(MusicID).Selected)
    End Sub

    <Fact>
    Public Sub DragMovesTheClipInOneUndoStep()
        Dim PPB As Double = Lane(AudioID).PixelsPerBeat
        Drag(Body(ClipCtrl(AudioID)), CInt(2 * PPB), 0)
        Assert.Equal(10, Clips(AudioID)(0).BeatPos, 3)
        Assert.Equal(1, Clips(MusicID)(0).BeatPos, 3)
        Assert.Equal("move event(s)", P.Undo.UndoCaption)
        P.Undo.DoUndo()
        Assert.Equal(8, Clips(AudioID)(0).BeatPos, 3)
    End Sub

    <Fact>
    Public Sub DraggingAClipIntoTheLaneAboveMovesItThere()
        Dim From As Point = Body(ClipCtrl(MusicID))
        Dim Target As Rectangle = Lane(AudioID).Rect
        Drag(From, 0, Target.Y + Target.Height * 3 \ 4 - From.Y)
        Assert.Empty(Clips(MusicID))
        Assert.Equal({1.0, 8.0}, Clips(AudioID).Select(Function(c) c.BeatPos).OrderBy(Function(b) b).ToArray())
        Assert.Equal("move event(s)", P.Undo.UndoCaption)
        P.Undo.DoUndo()
        Assert.Equal(1, Clips(MusicID).Single().BeatPos, 3)
        Assert.Equal(8, Clips(AudioID).Single().BeatPos, 3)
    End Sub

    <Fact>
    Public Sub DraggingAClipAcrossAnAuxLandsOnTheInputLaneUnderThePointer()
        Dim AuxID As Long = P.Edit.Track.AddNewAuxiliar()
        Dim ThirdID As Long = P.Edit.Track.AddNewAudioTrack()
        Dim Order As Long() = {MusicID, AuxID, AudioID, ThirdID}
        P.ChannelsOrder = Order.Concat(P.ChannelsOrder.Except(Order)).ToList()
        Editor.UpdateChannelsControls()
        Editor.UpdateAllChannelsEvents()
        Dim From As Point = Body(ClipCtrl(MusicID))
        Dim Target As Rectangle = Lane(AudioID).Rect
        Drag(From, 0, Target.Y + Target.Height * 3 \ 4 - From.Y)
        Assert.Empty(Clips(MusicID))
        Assert.Empty(Clips(ThirdID))
        Assert.Equal({1.0, 8.0}, Clips(AudioID).Select(Function(c) c.BeatPos).OrderBy(Function(b) b).ToArray())
    End Sub

    <Fact>
    Public Sub DraggingTheEdgesResizesTheClip()
        Dim PPB As Double = Lane(AudioID).PixelsPerBeat
        Dim Ctrl As GFWaveformCtrl = ClipCtrl(AudioID)
        Drag(New Point(Ctrl.Rect.X + 1, Body(Ctrl).Y), CInt(PPB), 0)
        Dim Clip As WaveEventClass = Clips(AudioID)(0)
        Assert.Equal(9, Clip.BeatPos, 3)
        Assert.Equal(1000, Clip.StartSampleMS, 0)
        Ctrl = ClipCtrl(AudioID)
        Drag(New Point(Ctrl.Rect.Right - 1, Body(Ctrl).Y), -CInt(2 * PPB), 0)
        Assert.Equal(14, Clips(AudioID)(0).GetEndBeatN(P.AudioEngineOBJ.MidiClock, 0), 2)
        Assert.Equal(9, Clips(AudioID)(0).BeatPos, 3)
    End Sub

    <Fact>
    Public Sub DraggingTheHandlesSetsTheFades()
        Dim PPB As Double = Lane(AudioID).PixelsPerBeat
        Dim Ctrl As GFWaveformCtrl = ClipCtrl(AudioID)
        Drag(New Point(Ctrl.Rect.X + 1, Ctrl.Rect.Y + 2), CInt(PPB), 0)
        Assert.Equal(1, Clips(AudioID)(0).FadeIN_LengthBeats, 2)
        Ctrl = ClipCtrl(AudioID)
        Drag(New Point(Ctrl.Rect.Right - 1, Ctrl.Rect.Y + 2), -CInt(2 * PPB), 0)
        Assert.Equal(2, Clips(AudioID)(0).FadeOUT_LengthBeats, 2)
        Assert.Equal("set fade out", P.Undo.UndoCaption)
    End Sub

    <Fact>
    Public Sub KeysSplitMuteAndDeleteTheSelectedClips()
        ClickAt(Body(ClipCtrl(AudioID)))
        P.Cursor.SetPosition(12)
        Key(Keys.S)
        Assert.Equal({8.0, 12.0}, Clips(AudioID).Select(Function(c) c.BeatPos).OrderBy(Function(b) b).ToArray())
        Key(Keys.M)
        Assert.True(Clips(AudioID).Where(Function(c) c.Selected).All(Function(c) c.Muted))
        ClickAt(Body(ClipCtrl(MusicID)))
        Key(Keys.Delete)
        Assert.Empty(Clips(MusicID))
        Assert.Equal(2, Clips(AudioID).Count)
    End Sub

    <Fact>
    Public Sub ShuffleBrushDeleteRemovesWhatTheAreaCoversOnEveryLane()
        CType(Editor.Controls.Find("btnEditBrush", True)(0), Button).PerformClick()
        Key(Keys.F)
        Assert.True(Editor.ShuffleMode)
        ' A brush drag from beat 0.5 on the audio lane to beat 16.5 on the music lane covers both
        ' clips and the volume points at beats 2 and 6.
        Dim PPB As Double = Lane(AudioID).PixelsPerBeat
        Dim From As New Point(Lane(AudioID).Rect.X + CInt(0.5 * PPB), Lane(AudioID).Rect.Y + Lane(AudioID).Rect.Height \ 8)
        Dim [To] As New Point(Lane(MusicID).Rect.X + CInt(16.5 * PPB), Lane(MusicID).Rect.Y + Lane(MusicID).Rect.Height \ 2)
        Drag(From, [To].X - From.X, [To].Y - From.Y)
        Key(Keys.Delete)
        ' Every lane is brushed before the areas are cleared, so both clips and the points go.
        Assert.Empty(Clips(AudioID))
        Assert.Empty(Clips(MusicID))
        Assert.DoesNotContain(Volume.Points, Function(pt) pt.BeatN = 2 OrElse pt.BeatN = 6)
        Assert.Equal("delete event(s)", P.Undo.UndoCaption)
    End Sub

    <Fact>
    Public Sub ClipMenuSetsTheGainOfTheSelectedClips()
        AnswerMenu("AudioEvent_ContextMenu", "Gain", Format(-3, "#0.0") & " dB")
        ClickAt(Body(ClipCtrl(AudioID)), MouseButtons.Right)
        Assert.Equal(-3, Clips(AudioID)(0).Gain, 3)
        Assert.Equal(0, Clips(MusicID)(0).Gain, 3)
        ' The clip-gain pop-up's path: the change is added to each clip's gain when it opened.
        Dim Initial As New List(Of SelectedClipsGain) From {New SelectedClipsGain(Clips(AudioID)(0).ID, AudioID, -3)}
        Assert.True(Editor.ChangeEventsGain(2, False, Initial))
        Assert.True(Editor.ChangeEventsGain(5, True, Initial))
        Assert.Equal(2, Clips(AudioID)(0).Gain, 3)
        Assert.Equal("change event(s) gain", P.Undo.UndoCaption)
    End Sub

    ''' <summary>Where the editor draws a value of the channel's automation at a beat.</summary>
    Private Function OnLine(ByVal BeatN As Double, ByVal Value As Double) As Point
        Dim L As GFTrackEventsCtrlParentClass = Lane(AudioID)
        Dim R As Rectangle = L.AutomationRect
        Dim Mark As Integer = DPI.ScaleX(8)
        Return New Point(CInt(R.Left + (BeatN - L.ViewBeatPos) * L.PixelsPerBeat), CInt(R.Bottom - Mark \ 2 - Value * (R.Height - Mark)))
    End Function

    <Fact>
    Public Sub AutomationPointsAreAddedOnTheLineAndMovedByDragging()
        Shot().Dispose()
        AnswerMenu("AutomationLine_ContextMenu", "Add point")
        ClickAt(OnLine(4, 0.6), MouseButtons.Right)
        Dim Added As AutomationClass.AutomationPointClass = Volume.Points.Single(Function(pt) Math.Abs(pt.BeatN - 4) < 0.1)
        Assert.Equal(0.6, Added.Value, 1)
        Assert.Equal("add automation point", P.Undo.UndoCaption)

        ' Click selects the point at beat 2, a drag then carries it a beat right and up.
        Shot().Dispose()
        Dim Point2 As Point = OnLine(2, 0.3)
        ClickAt(Point2)
        Dim Moved As AutomationClass.AutomationPointClass = Volume.Points.Single(Function(pt) pt.BeatN = 2)
        Assert.True(Moved.Selected)
        Drag(Point2, CInt(Lane(AudioID).PixelsPerBeat), -20)
        Assert.Equal(3, Moved.BeatN, 1)
        Assert.True(Moved.Value > 0.4)
        Assert.Equal("move automation points", P.Undo.UndoCaption)
    End Sub

    <Fact>
    Public Sub DraggingAPointOverAClipMovesThatLaneAlone()
        ' The audio clip ends the project, so selecting it would select every lane's point 1.
        Dim Pan As AutomationClass = P.Edit.Automation.AddAutomationToChannel(AudioID, AutomationClass.AutomationType_ENUM.Pan, 0, 0, 0)
        P.Edit.Automation.AddPoint(Pan, 12, 0.5)
        Pan.UnLockEventList()
        Editor.UpdateAllChannelsEvents()
        Shot().Dispose()
        Dim VolumeBefore As Double() = Volume.Points.Select(Function(pt) pt.Value).ToArray()
        Dim ChannelVolume As Double = P.AudioChannel(AudioID).Volume
        Dim At As Point = OnLine(12, 0.5)
        ClickAt(At)
        Drag(At, 0, -48)
        Assert.True(Pan.Points.Single(Function(pt) pt.BeatN = 12).Value > 0.6)
        Assert.Equal(VolumeBefore, Volume.Points.Select(Function(pt) pt.Value).ToArray())
        Assert.Equal(ChannelVolume, P.AudioChannel(AudioID).Volume)
    End Sub

    Private Function Controller(ByVal ChannelID As Long) As AudioChannelController
        Return Box.ChildControls.OfType(Of AudioChannelController).Single(Function(c) c.AudioChannel.ID = ChannelID)
    End Function

    <Fact>
    Public Sub TheGripResizesAndDraggingATitleReordersChannels()
        ' The grip along a strip's bottom edge follows the screen pointer.
        Dim Strip As Rectangle = Controller(MusicID).Rect
        Dim Grip As New Point(Strip.X + 30, Strip.Bottom - 1)
        Dim Before As Integer = P.AudioChannel(MusicID).HeightPixels
        Mouse("MouseMove", Grip)
        Cursor.Position = Box.PointToScreen(Grip)
        Mouse("MouseDown", Grip, MouseButtons.Left)
        Cursor.Position = Box.PointToScreen(New Point(Grip.X, Grip.Y + 40))
        Mouse("MouseMove", New Point(Grip.X, Grip.Y + 40), MouseButtons.Left)
        Mouse("MouseUp", New Point(Grip.X, Grip.Y + 40), MouseButtons.Left)
        Assert.Equal(Before + 40, P.AudioChannel(MusicID).HeightPixels)
        Assert.Equal(Before + 40, Lane(MusicID).Rect.Height)

        Dim Title As New Point(Controller(AudioID).Rect.X + 30, Controller(AudioID).Rect.Y + 8)
        ClickAt(Title)
        Assert.True(P.AudioChannel(AudioID).Selected)
        Dim Target As Rectangle = Controller(MusicID).Rect
        Drag(Title, 0, Target.Y + Target.Height \ 2 - Title.Y)
        Assert.Equal(New Long() {MusicID, AudioID}, P.ChannelsOrder.Take(2).ToArray())
        Assert.True(Lane(MusicID).Rect.Y < Lane(AudioID).Rect.Y)
    End Sub

    <Fact>
    Public Sub ZoomAndScrollMoveTheClips()
        Dim Before As Double = Lane(AudioID).PixelsPerBeat
        ' Plus zooms in a step of the zoom bar; three steps.
        Key(Keys.Add) : Key(Keys.Add) : Key(Keys.Add)
        Dim PPB As Double = Lane(AudioID).PixelsPerBeat
        Assert.True(PPB > Before)
        Assert.Equal(CInt(8 * PPB), ClipCtrl(AudioID).Rect.Width, 1)
        Dim Scroll As HScrollBarFloat = CType(Editor.Controls.Find("HScrollBar1", True)(0), HScrollBarFloat)
        Assert.True(Scroll.Enabled)
        Scroll.Value = 7
        Assert.Equal(7, Lane(AudioID).ViewBeatPos, 3)
        Assert.Equal(Lane(AudioID).Rect.X + CInt(PPB), ClipCtrl(AudioID).Rect.X, 1)
        ' Scrolled to the end, with the cursor put past it on the ruler, a zoom in stops the view
        ' at the end of the scroll range.
        Scroll.Value = Scroll.Maximum
        P.Seek(Scroll.Maximum + 4)
        Key(Keys.Add)
        Assert.Equal(Int(Scroll.Maximum), Lane(AudioID).ViewBeatPos, 3)
    End Sub

    <Fact>
    Public Sub SetAutoButtonOpensTheAutomationSetup()
        Dim SetAuto As GFButton = TestContainer.FindAll(Of GFButton)(Box.ChildControls.OfType(Of GFTrackEditSettingsCtrl).First()).Single(Function(b) b.ToolTip = "Setup channel automation")
        AnswerDialog(Of frmChnAutomationSetup)(Sub(f)
                                                    CType(f.Controls.Find("ListView1", True)(0), ListView).Items(0).Checked = False
                                                    CType(f.Controls.Find("btnClose", True)(0), Button).PerformClick()
                                                End Sub)
        ClickAt(TestContainer.Center(SetAuto))
        Assert.False(Volume.Visible)
        Assert.Equal("change automation visibility", P.Undo.UndoCaption)
    End Sub

    <Fact>
    Public Sub TitleMenuOpensPropertiesAndCloneDialogs()
        Dim Title As New Point(Controller(AudioID).Rect.X + 30, Controller(AudioID).Rect.Y + 8)
        AnswerMenu("ChannelTitleBar_ContextMenu", "Properties")
        AnswerDialog(Of frmChnProperties)(Sub(f)
                                              Dim Name As TextBox = CType(f.Controls.Find("TextBox1", True)(0), TextBox)
                                              Name.Text = "Lead"
                                              GetType(Control).GetMethod("OnKeyUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Name, New Object() {New KeyEventArgs(Keys.D)})
                                              CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                                          End Sub)
        ClickAt(Title, MouseButtons.Right)
        Assert.Equal("Lead", CType(P.AudioChannel(AudioID), iChannelCommonProperties).Title)
        Assert.Equal("change channel properties", P.Undo.UndoCaption)

        Dim Count As Integer = P.AudioChannels.Count
        AnswerMenu("ChannelTitleBar_ContextMenu", "Clone...")
        AnswerDialog(Of frmCloneAudioChannel)(Sub(f)
                                                  CType(f.Controls.Find("chkEvents", True)(0), CheckBox).Checked = True
                                                  CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                                              End Sub)
        ClickAt(Title, MouseButtons.Right)
        Assert.Equal(Count + 1, P.AudioChannels.Count)
        Dim Copy As AudioChannel = P.AudioChannels.Last()
        Assert.Equal(P.ChannelsOrder.IndexOf(AudioID) + 1, P.ChannelsOrder.IndexOf(Copy.ID))
        Assert.Equal(8, Clips(Copy.ID).Single().BeatPos, 3)
        Assert.Equal("clone channel", P.Undo.UndoCaption)
        Assert.Contains(Box.ChildControls.OfType(Of GFTrackEventsCtrlParentClass), Function(l) l.SourceChannelID = Copy.ID)
    End Sub

    <Fact>
    Public Sub MovingUpTheTopTwoSelectedChannelsKeepsTheirOrder()
        Dim Order As Long() = P.ChannelsOrder.ToArray()
        Dim Title As New Point(Controller(AudioID).Rect.X + 30, Controller(AudioID).Rect.Y + 8)
        AnswerMenu("ChannelTitleBar_ContextMenu", "Properties")
        AnswerDialog(Of frmChnProperties)(Sub(f)
                                              Dim List As ListBox = CType(f.Controls.Find("ListBox1", True)(0), ListBox)
                                              List.SetSelected(0, True)
                                              List.SetSelected(1, True)
                                              CType(f.Controls.Find("btnMoveUp", True)(0), Button).PerformClick()
                                              CType(f.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                                          End Sub)
        ClickAt(Title, MouseButtons.Right)
        Assert.Equal(Order, P.ChannelsOrder.ToArray())
    End Sub

    ''' <summary>
    ''' The meters as the editor's timer sets them: the audio lane sounds at 0 dB and the music
    ''' lane below it at -40 dB, first on playback, then on the record side of both channels armed.
    ''' </summary>
    <Fact>
    Public Sub EachMeterShowsItsOwnChannelsLevel()
        ' The handler is called without pumping, so the editor's own timer takes no reading between.
        Dim Tick = Sub() GetType(frmTrackEditor).GetMethod("PlaybackTimer_Tick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Editor, {Editor, EventArgs.Empty})
        Dim MusicMeter = Function() As Double
                             Dim Data As Object = DirectCast(MainWindowHarness.GetField(Editor, "Channels"), IEnumerable).Cast(Of Object).Single(Function(d) CLng(d.ID) = MusicID)
                             Return CDbl(MainWindowHarness.GetField(MainWindowHarness.GetField(Data.AudioController, "VUMeter"), "wLeftDb"))
                         End Function
        Dim Audio = P.AudioChannel(AudioID).AudioEngineChannel
        Dim Music = P.AudioChannel(MusicID).AudioEngineChannel
        Audio.AverageLevel_Left = 1 : Music.AverageLevel_Left = 0.01
        Tick()
        Assert.Equal(-40.0, MusicMeter(), 6)

        ' Several channels are armed at once in the multiple-inputs mode.
        P.Settings.MultipleInputs = True
        GlobalSettings.Engine.DefaultInput = AE.ASIOInputs(0).DisplayName
        P.AudioChannel(AudioID).Record = True : P.AudioChannel(MusicID).Record = True
        Audio.REC_AverageLevel_Left = 1 : Music.REC_AverageLevel_Left = 0.01
        Tick()
        Assert.Equal(-40.0, MusicMeter(), 6)
    End Sub

#Region "The mouse, as WinForms raises it on the container"
    Private Sub Raise(ByVal Name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod("On" & Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Box, New Object() {e})
    End Sub

    Private Sub Mouse(ByVal Name As String, ByVal At As Point, Optional ByVal Button As MouseButtons = MouseButtons.None)
        Raise(Name, New MouseEventArgs(Button, 1, At.X, At.Y, 0))
    End Sub

    ''' <summary>A release over the container raises Click before MouseUp, as WinForms does.</summary>
    Private Sub ClickAt(ByVal At As Point, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Mouse("MouseMove", At)
        Mouse("MouseDown", At, Button)
        Raise("Click", EventArgs.Empty)
        Mouse("MouseUp", At, Button)
    End Sub

    Private Sub Drag(ByVal From As Point, ByVal DX As Integer, ByVal DY As Integer)
        Dim [To] As New Point(From.X + DX, From.Y + DY)
        Mouse("MouseMove", From)
        Mouse("MouseDown", From, MouseButtons.Left)
        Mouse("MouseMove", New Point(From.X + DX \ 2, From.Y + DY \ 2), MouseButtons.Left)
        Mouse("MouseMove", [To], MouseButtons.Left)
        Raise("Click", EventArgs.Empty)
        Mouse("MouseUp", [To], MouseButtons.Left)
    End Sub

    ''' <summary>Paints the container, as a repaint does; the automation lines are laid out then.</summary>
    Private Function Shot() As Bitmap
        Dim Bmp As New Bitmap(Box.Width, Box.Height)
        Box.DrawToBitmap(Bmp, New Rectangle(0, 0, Box.Width, Box.Height))
        Return Bmp
    End Function

    Private Sub Key(ByVal Code As Keys)
        Editor.frmTrackEditor_KeyDown(Editor, New KeyEventArgs(Code))
    End Sub
#End Region

#Region "Menus and dialogs, answered while they are up"
    ''' <summary>
    ''' While the form's context menu (the named field) is open, clicks the item at Path and closes
    ''' the menu, as a user's click does.
    ''' </summary>
    Private Sub AnswerMenu(ByVal MenuField As String, ByVal ParamArray ItemPath() As String)
        Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim Menu As ContextMenu = CType(GetType(frmTrackEditor).GetField(MenuField, Hidden).GetValue(Editor), ContextMenu)
        ' Mono runs an open context menu through its MenuTracker until the tracker is deactivated.
        Dim Tracker As Object = GetType(Menu).GetField("tracker", Hidden).GetValue(Menu)
        WhenUp(Function() CBool(Tracker.GetType().GetField("active", Hidden).GetValue(Tracker)),
               Sub()
                   Dim Items As Menu.MenuItemCollection = Menu.MenuItems
                   Dim Item As MenuItem = Nothing
                   For Each Text As String In ItemPath
                       Item = Items.Cast(Of MenuItem).First(Function(m) m.Text = Text)
                       Items = Item.MenuItems
                   Next
                   Item.PerformClick()
                   Tracker.GetType().GetMethod("Deactivate", Hidden).Invoke(Tracker, Nothing)
               End Sub)
    End Sub

    ''' <summary>Runs Answer on the first open form of type T once it is shown.</summary>
    Private Sub AnswerDialog(Of T As Form)(ByVal Answer As Action(Of T))
        WhenUp(Function() Application.OpenForms.OfType(Of T).Any(Function(f) f.Visible),
               Sub() Answer(Application.OpenForms.OfType(Of T).First()))
    End Sub

    ''' <summary>
    ''' Asks the form's thread, from another thread, until IsUp holds, then runs Act there: the
    ''' modal loops of menus and dialogs run what is invoked on the form (Mono's menu loop runs no
    ''' timers).
    ''' </summary>
    Private Sub WhenUp(ByVal IsUp As Func(Of Boolean), ByVal Act As Action)
        Dim Poll As New Threading.Thread(Sub()
                                             For i As Integer = 1 To 500
                                                 Threading.Thread.Sleep(20)
                                                 Dim Asked As IAsyncResult = Editor.BeginInvoke(IsUp)
                                                 If Asked.AsyncWaitHandle.WaitOne(10000) AndAlso CBool(Editor.EndInvoke(Asked)) Then
                                                     Editor.BeginInvoke(Act)
                                                     Return
                                                 End If
                                             Next
                                         End Sub)
        Poll.IsBackground = True
        Poll.Start()
    End Sub
#End Region
End Class

<CollectionDefinition("TrackEditor", DisableParallelization:=True)>
Public Class TrackEditorCollection
End Class
