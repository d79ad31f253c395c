' Implements one audio track lane of the track editor. It turns the track's wave events into child
' waveform controls, draws in-progress recordings, and passes mouse gestures on those children out
' as its own events for a containing editor to handle. UpdateEvents rebuilds every child named
' "event" from AudioEventsObj.EventsList and applies the pending drag offsets (move, resize, fade,
' vertical move, copy), so a drag is previewed without changing the events themselves. Selection
' is held both in WaveEventClass.Selected and in each GFWaveformCtrl.Selected, and the handlers
' that change one also change the other. Painting draws automation under the waveforms when it is
' not editable and above them when it is.
Imports System.Math
Imports AudioEngine
Imports BriteRel
Imports Project
Imports GlobalDefinitions
Imports GlobalDefinitions.Definitions
Imports GlobalDefinitions.ColorSettings


Public Class GFAudioTrackEventsCtrl
    Inherits GFTrackEventsCtrlParentClass
    Implements iGFTrackEventCtrl

    ''' <summary>
    ''' Per-rebuild record of where an event should be drawn: its adjusted start and end beats, the
    ''' left-trim offset, the resize state and whether it is the ghost left behind by a copy-move.
    ''' </summary>
    Private Class WaveEventHolderClass
        Implements IComparable(Of WaveEventHolderClass)
        Implements ICloneable
        Public WaveEvent As WaveEventClass
        Public BeatPos As Double
        Public EndBeatPos As Double
        ''' <summary>
        ''' Set in UpdateEvents to ev_DifMS * 1000 and subtracted from the control's
        ''' WaveStartSampleMS, so a left-resize preview shifts which part of the audio appears at
        ''' the clip's left edge.
        ''' </summary>
        Public DifMS As Double
        Public ResizeMode As ResizeModeENUM = ResizeModeENUM.None
        Public Selected As Boolean
        ''' <summary>
        ''' Ghost copies get no mouse handlers and are skipped by GetEventsBordersList and
        ''' GetEventXPos.
        ''' </summary>
        Public IsCopy As Boolean = False
        ''' <summary>
        ''' Orders by BeatPos, resolved to about 1/10000 beat: 1.5 against 1.25 gives 15000 - 12500
        ''' = 2500, so 1.5 sorts later, while 1.00001 against 1.0 gives CInt(0.1) = 0 and counts as
        ''' equal.
        ''' </summary>
        Public Function CompareTo(ByVal other As WaveEventHolderClass) As Integer Implements IComparable(Of WaveEventHolderClass).CompareTo
            Return CInt(Me.BeatPos * 10000 - other.BeatPos * 10000)
        End Function
        ''' <summary>
        ''' MemberwiseClone makes a shallow copy, so the clone shares the same WaveEvent object as
        ''' the original.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone()
        End Function
    End Class
    ''' <summary>
    ''' A recording in progress. It starts at StartBeatN, and its end grows with the engine
    ''' snapshot's data.
    ''' </summary>
    Public Class RecordingEvent
        ''' <summary>
        ''' Scales the snapshot's RatioMS by half of TotalData (integer division), divides by 1000
        ''' and multiplies by the sample rate to get a sample offset. That offset is added to the
        ''' start sample, and the sum is converted back to a beat.
        ''' </summary>
        Public ReadOnly Property EndBeatN() As Double
            Get
                Dim evLenMS As Double = EngineSnapshot.RatioMS * (EngineSnapshot.TotalData \ 2) / 1000
                Dim cl As AudioEngine.MidiClock = Project.AudioEngineOBJ.MidiClock
                ' -1 marks the start sample as not yet computed. It is converted from StartBeatN
                ' on the first read and reused after that.
                If StartSample = -1 Then StartSample = cl.GetSample_From_BeatN(StartBeatN, tempoMap)
                Return cl.GetBeatN_From_Sample(StartSample + evLenMS * AudioEngine.AE.SampleRate, tempoMap)
            End Get
        End Property
        Public EngineSnapshot As AudioEngine.AudioChannel.WaveSnapshot
        Public WaveSnapshot As Project.WaveSnapshot
        Public StartBeatN As Double
        Public RecordingNumber As Integer
        ''' <summary>
        ''' Nothing in this class assigns it, so both clock conversions above receive its default
        ''' value 0.
        ''' </summary>
        Private tempoMap As Integer
        Private StartSample As Long = -1
        Public PunchInMode As Boolean
        Public Project As ProjectClass
    End Class
    ''' <summary>
    ''' Shared by all instances. It is used on mouse enter in Standard mode and on every mouse
    ''' leave.
    ''' </summary>
    Public Shared DefaultCursor As Cursor = Cursors.Default

    ''' <summary>
    ''' These events implement iGFTrackEventCtrl. They are raised either from this lane's own mouse
    ''' handlers or passed on from child waveform controls. Selection, move and grid right-click use
    ''' the container's MouseEventX/Y, while most others pass the local coordinates they received.
    ''' </summary>
    Public Event evClearSelection() Implements iGFTrackEventCtrl.evClearSelection
    Public Event evSelectionChanged(ByVal sender As Object, ByVal wEvent As Object) Implements iGFTrackEventCtrl.evSelectionChanged
    Public Event evStartSelection(ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartSelection
    Public Event evStartMove(ByVal sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartMove
    Public Event evStartResizeLeft(ByVal sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartResizeLeft
    Public Event evStartResizeRight(ByVal sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartResizeRight
    Public Event evClickPlaybackCursor(ByVal sender As Object, ByVal X As Integer) Implements iGFTrackEventCtrl.evClickPlaybackCursor
    Public Event evPaintGrid(ByVal sender As GFTrackEventsCtrlParentClass, ByVal e As System.Windows.Forms.PaintEventArgs) Implements iGFTrackEventCtrl.evPaintGrid
    Public Event evStartBrush(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartBrush
    Public Event evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer) Implements iGFTrackEventCtrl.evStartFadeIn
    Public Event evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer) Implements iGFTrackEventCtrl.evStartFadeOut
    Public Event evRightClicked(ByVal sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evRightClicked
    Public Event evAutomationPointRightClick(ByVal sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long) Implements iGFTrackEventCtrl.evAutomationPointRightClick
    Public Event evAutomationLineRightClick(ByVal sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evAutomationLineRightClick
    Public Event evStartAutomationMove(ByVal sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evStartAutomationMove
    Public Event evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal X As Integer, ByVal Y As Integer) Implements iGFTrackEventCtrl.evGridRightClick


    ''' <summary>
    ''' Linear search of the track's events by ID. It returns Nothing when no event has that ID,
    ''' which EventsEditable_Changed tests for.
    ''' </summary>
    Private ReadOnly Property WaveEvent(ByVal ID As Long) As WaveEventClass
        Get
            For Each w As WaveEventClass In AudioEventsObj.EventsList
                If w.ID = ID Then Return w
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The cursor is set on the container control found by FindContainer, not on this lane: an
    ''' I-beam in any mode other than Standard.
    ''' </summary>
    Public Overrides Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If wMode = TrackEditorModeENUM.Standard Then
            CType(FindContainer(), Control).Cursor = DefaultCursor
        Else
            CType(FindContainer(), Control).Cursor = Cursors.IBeam
        End If
    End Sub
    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(FindContainer(), Control).Cursor = DefaultCursor
    End Sub
    ''' <summary>
    ''' The automation editor sees mouse-down before the normal handler, and its Boolean result goes
    ''' back to the base class as is.
    ''' </summary>
    Public Overrides Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return AutomationEditor.Handler_MouseDown(sender, e)
    End Function
    Public Overrides Function Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return AutomationEditor.Handler_MouseUp(sender, e)
    End Function
    ''' <summary>
    ''' Only the left button acts. Standard mode starts a rubber-band selection in container
    ''' coordinates, and any other mode starts a brush stroke in local coordinates.
    ''' </summary>
    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If wMode = TrackEditorModeENUM.Standard Then
                Dim ct As GFControlContainer = FindContainer()
                RaiseEvent evStartSelection(ct.MouseEventX, ct.MouseEventY)
            Else
                RaiseEvent evStartBrush(Me, e.X, e.Y)
            End If
        End If
    End Sub
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        ' The clip is one pixel wider and taller than Rect because DrawRectangle at the end paints
        ' its right and bottom edges at Rect.Right and Rect.Bottom, which Rect alone would cut
        ' off.
        Dim r As New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1)
        g.SetClip(r)


        ' Non-editable automation is drawn here, under the child waveforms. Editable automation is
        ' drawn in Handler_PaintForeground so it lies above them.
        If AutomationVisible = True And AutomationEditable = False Then
            AutomationEditor.Handler_Paint(Me, e)
        End If
        If Mode = TrackEditorModeENUM.Brush Then
            ' Equal start and end means there is no brush area. With StartBeatN 4, EndBeatN 6,
            ' ViewBeatPos 2 and PixelsPerBeat 20, tx is 40 and tx2 is 80, so a 40-pixel band
            ' starts 40 pixels into the lane. A band that starts left of the view gets a negative
            ' tx and is trimmed by the clip.
            If BrushArea.StartBeatN <> BrushArea.EndBeatN Then
                Dim tx As Integer = CInt((BrushArea.StartBeatN - ViewBeatPos) * PixelsPerBeat)
                Dim tx2 As Integer = CInt((BrushArea.EndBeatN - ViewBeatPos) * PixelsPerBeat)
                If tx < Rect.Width Then
                    Dim r2 As Rectangle = Rect
                    r2.X += tx
                    r2.Width = tx2 - tx
                    e.Graphics.FillRectangle(ColorSettings.TrackViewBrushBackground, r2)
                    e.Graphics.DrawLine(Pens.DimGray, r2.X, r2.Y, r2.X, r2.Bottom)
                    e.Graphics.DrawLine(Pens.DimGray, r2.Right, r2.Y, r2.Right, r2.Bottom)
                End If
            End If
        End If
        ' Raised after the brush band and before the border, so whatever the handler draws lies
        ' over the band.
        RaiseEvent evPaintGrid(Me, e)

        e.Graphics.DrawRectangle(Pens.LightGray, Me.Rect)
    End Function
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If AutomationVisible = True And AutomationEditable = True Then
            Dim g As Graphics = e.Graphics
            Dim r As New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1)
            g.SetClip(r)

            AutomationEditor.Handler_Paint(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Middle-button release does nothing. Right-button release raises a grid right-click and then
    ''' falls through, so in Standard mode any button except middle also moves the playback cursor
    ''' to e.X.
    ''' </summary>
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            Exit Sub
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ct As GFControlContainer = FindContainer()
            RaiseEvent evGridRightClick(Me, ct.MouseEventX, ct.MouseEventY)
        End If

        If wMode = TrackEditorModeENUM.Standard Then
            RaiseEvent evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the layout that UpdateEvents uses.
    ''' </summary>
    Public ViewMode As ViewModeENUM = ViewModeENUM.Overlapped

    ''' <summary>
    ''' While MoveVertical_AddValue is nonzero, the track's own selected events are left out of this
    ''' lane unless copying, and the events in MoveVertical_ExtraEvents are drawn here instead.
    ''' </summary>
    Public MoveVertical_AddValue As Integer
    Public MoveVertical_ExtraEvents As New List(Of WaveEventClass)

    ''' <summary>
    ''' Rebuilds all "event" children. It first collects visible events into holders, with pending
    ''' drag offsets applied, then sorts them by start, then removes the old controls and creates
    ''' one waveform control per holder in that order.
    ''' </summary>
    Public Overrides Sub UpdateEvents()
        ' Clearing the stored click position makes the next EventClicked treat its click as a new
        ' one rather than a repeat. MaxZOrder is set again at the end.
        PrevClickX = 0 : PrevClickY = 0 : MaxZOrder = 1000
        Dim Holder As New List(Of WaveEventHolderClass)

        Dim ViewEndBeatN As Double
        ' Example: ViewBeatPos 8, width 400 and PixelsPerBeat 50 give a visible range of beats 8
        ' to 16.
        ViewEndBeatN = ViewBeatPos + Rect.Width / PixelsPerBeat

        'put wavestructure in correctly ordered list with real left positions
        For iList As Integer = 1 To 2
            ' The first pass reads this track's events. The second pass reads
            ' MoveVertical_ExtraEvents, and only while a vertical move is pending.
            Dim EventsList As List(Of WaveEventClass)
            If iList = 1 Then
                EventsList = AudioEventsObj.EventsList
            Else
                EventsList = MoveVertical_ExtraEvents
                If MoveVertical_AddValue = 0 Then Exit For
            End If
            For Each wav As WaveEventClass In EventsList
                Dim ev_BeatN, ev_EndBeatN As Double, ev_DifMS As Double = 0
                Dim OriBeat, oriEndBeat As Double
                Dim resizeMode As ResizeModeENUM = ResizeModeENUM.None
                ' Only selected events take pending offsets. Move, left-resize and right-resize
                ' are tested in that order; the first nonzero one wins and jumps to proc, which
                ' skips the defaults set below.
                If wav.Selected Then
                    If MoveHorizonal_AddBeats <> 0 Then 'moving events
                        OriBeat = wav.BeatPos
                        ' The original end is needed only for the copy ghost, so it is computed
                        ' only in copy mode.
                        If Move_CopyMode = True Then oriEndBeat = wav.GetEndBeatN(Clock, 0)
                        ev_BeatN = wav.BeatPos + MoveHorizonal_AddBeats
                        ev_EndBeatN = wav.GetEndBeatN(Clock, MoveHorizonal_AddBeats)
                        ' A move past beat 0 pins the start at 0. The end is rebuilt from the
                        ' clip's millisecond length, converted to samples and then to a beat, so
                        ' the clip keeps its duration.
                        If ev_BeatN < 0 Then
                            ev_EndBeatN = Clock.GetBeatN_From_Sample((wav.EndSampleMS - wav.StartSampleMS) * Clock.SampleRate / 1000, 0)
                            ev_BeatN = 0
                        End If
                        GoTo proc
                    End If
                    ' Left resize moves the start and keeps the end. ev_DifMS is the time in
                    ' seconds between the old and new start. For example, if one beat spans 22050
                    ' samples at 44100 Hz, dragging 1 beat left gives 0.5 s, which becomes DifMS
                    ' 500.
                    If ResizeLeft_AddBeats <> 0 Then 'resizing left
                        ev_BeatN = wav.BeatPos + ResizeLeft_AddBeats
                        ev_EndBeatN = wav.GetEndBeatN(Clock, 0)
                        If ev_BeatN < 0 Then
                            ' The clamp writes back to the shared ResizeLeft_AddBeats: BeatPos 2
                            ' with an offset of -3 becomes an offset of -2. That clamped value
                            ' then also applies to the selected events processed after this one.
                            ResizeLeft_AddBeats = -wav.BeatPos
                            ev_BeatN = 0
                            ev_DifMS = (Clock.GetSample_From_BeatN(wav.BeatPos, 0) - Clock.GetSample_From_BeatN(wav.BeatPos + ResizeLeft_AddBeats, 0)) / Clock.SampleRate
                        Else
                            ev_DifMS = (Clock.GetSample_From_BeatN(wav.BeatPos, 0) - Clock.GetSample_From_BeatN(wav.BeatPos + ResizeLeft_AddBeats, 0)) / Clock.SampleRate
                        End If
                        ' The clip keeps a minimum width of 0.03 beat. The start is pulled back to
                        ' end - 0.03, and the audio offset is recomputed from that start.
                        If ev_EndBeatN - ev_BeatN < 0.03 Then
                            ev_BeatN = ev_EndBeatN - 0.03
                            ev_DifMS = (Clock.GetSample_From_BeatN(wav.BeatPos, 0) - Clock.GetSample_From_BeatN(ev_BeatN, 0)) / Clock.SampleRate
                        End If
                        resizeMode = ResizeModeENUM.Left
                        GoTo proc
                    End If
                    If ResizeRight_AddBeats <> 0 Then 'resizing right
                        ev_BeatN = wav.BeatPos
                        ev_EndBeatN = wav.GetEndBeatN(Clock, 0) + ResizeRight_AddBeats
                        ' The same 0.03-beat minimum applies to right resize, enforced by pushing
                        ' the end out instead.
                        If ev_EndBeatN - ev_BeatN < 0.03 Then ev_EndBeatN = ev_BeatN + 0.03
                        resizeMode = ResizeModeENUM.Right
                        GoTo proc
                    End If
                End If
                ' Unselected events, and selected events with no pending operation, use their
                ' stored positions, and those positions are also their original positions.
                ev_BeatN = wav.BeatPos : ev_EndBeatN = wav.GetEndBeatN(Clock, 0)
                OriBeat = ev_BeatN : oriEndBeat = ev_EndBeatN
' Only events overlapping the view are kept. An event ending exactly at ViewBeatPos, or starting
' exactly at ViewEndBeatN, gets no control.
proc:           If ev_BeatN < ViewEndBeatN And ev_EndBeatN > ViewBeatPos Then
                    Dim wh As New WaveEventHolderClass
                    wh.WaveEvent = wav
                    wh.BeatPos = ev_BeatN
                    wh.EndBeatPos = ev_EndBeatN
                    wh.DifMS = ev_DifMS * 1000
                    wh.ResizeMode = resizeMode
                    wh.Selected = wav.Selected
                    Dim hasVerMove As Boolean = MoveVertical_AddValue <> 0
                    Dim isVerMoveEventList As Boolean = iList = 2
                    ' And binds tighter than Or, so the last term is (hasVerMove And
                    ' Move_CopyMode). During a vertical move without copy, this track's selected
                    ' events are therefore not drawn here.
                    If wav.Selected = False Or hasVerMove = False Or isVerMoveEventList Or hasVerMove And Move_CopyMode Then
                        Holder.Add(wh)
                        ' For a copy-move of this track's selected events, an unselected ghost is
                        ' added at the original position. Under a vertical copy, the moved holder
                        ' added just above is removed first, leaving only the ghost.
                        If wav.Selected = True And Move_CopyMode And isVerMoveEventList = False Then
                            If hasVerMove = True And Move_CopyMode Then Holder.RemoveAt(Holder.Count - 1)
                            Dim wh2 As WaveEventHolderClass = CType(wh.Clone, WaveEventHolderClass)
                            wh2.BeatPos = OriBeat
                            wh2.EndBeatPos = oriEndBeat
                            wh2.Selected = False
                            wh2.IsCopy = True
                            Holder.Add(wh2)
                        End If
                    End If
                End If
            Next
        Next

        ' Later-starting events get higher zOrder below, so they draw above earlier ones where
        ' they overlap.
        Holder.Sort()


        'remove all event controls
        Dim va As Boolean
        ' The child list is read again after each removal, and the loop ends on the first pass
        ' that finds no "event" control. Recording controls, named "rec...", are kept.
        Do
            va = True
            Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
            For t As Integer = 0 To ChildControls.Count - 1
                If ChildControls(t).Name = "event" Then
                    RemoveControl(ChildControls(t)) : va = False : Exit For
                End If
            Next
        Loop Until va = True

        If ViewMode = ViewModeENUM.Overlapped Then
            For t As Integer = 0 To Holder.Count - 1
                Dim wh As WaveEventHolderClass = Holder(t)
                Dim PosBeatN As Double = wh.BeatPos, PosEndBeatN As Double = wh.EndBeatPos

                Dim wav As New GFWaveformCtrl
                With wav
                    ' Example: an event at beat 3 that is 5 beats long, with the view at beat 5
                    ' and 20 pixels per beat, gives X -40 and width 100. Clipping turns that into
                    ' X 0, width 60 and StartDrawBeatN 2, with no left border.
                    .Rect.X = CInt((PosBeatN - ViewBeatPos) * PixelsPerBeat)
                    .Rect.Width = CInt((PosEndBeatN - PosBeatN) * PixelsPerBeat)
                    .Rect.Height = Rect.Height
                    If .Rect.X < 0 Then
                        wav.StartDrawBeatN = ViewBeatPos - PosBeatN
                        wav.DrawLeftBorder = False
                        .Rect.Width += .Rect.X : .Rect.X = 0
                    End If
                    If .Rect.Right > Rect.Width Then
                        .Rect.Width = Rect.Width - .Rect.X
                        wav.DrawRightBorder = False
                    End If
                End With
                wav.PixelsPerBeat = Me.PixelsPerBeat
                wav.Selected = wh.Selected
                wav.Muted = wh.WaveEvent.Muted
                wav.EventID = wh.WaveEvent.ID
                wav.BeatPos = PosBeatN
                wav.WaveStartSampleMS = wh.WaveEvent.StartSampleMS
                ' Uses the full length including any clipped-off parts, while Rect holds only the
                ' visible part.
                wav.EventLengthBeats = wh.EndBeatPos - wav.BeatPos
                wav.Title = wh.WaveEvent.Title
                wav.Gain = wh.WaveEvent.Gain
                wav.Editable = Me.wEventsEditable
                wav.Name = "event"
                wav.zOrder = t + 1
                wav.HasFX = wh.WaveEvent.FXSettings.FXCount > 0
                wav.FadeIN_LengthBeats = wh.WaveEvent.FadeIN_LengthBeats
                wav.FadeOUT_LengthBeats = wh.WaveEvent.FadeOUT_LengthBeats
                wav.CancelMouseMove = False

                ' With Highlight_Selected on, unselected clips are greyed and get a grey border so
                ' the selection stands out.
                If Highlight_Selected Then
                    If wav.Selected Then
                        wav.SetColor(EventsColor)
                        wav.BorderColor = Util.ColorBrightness(EventsColor, -50)
                    Else
                        wav.SetColor(Util.ColorToGrey(EventsColor, 0.5))
                        wav.BorderColor = Color.Gray
                    End If
                Else
                    wav.BorderColor = Util.ColorBrightness(EventsColor, -50)
                    wav.SetColor(EventsColor)
                End If

                ' Fade previews apply only to selected clips. They change the control's fade
                ' lengths, not the event's, and block mouse-move handling on the control during
                ' the drag.
                If wav.Selected Then
                    If FadeIn_AddBeats <> 0 Then wav.CancelMouseMove = True : utilWaveCtrl_AddFadeIn(wav, wh.WaveEvent)
                    If FadeOut_AddBeats <> 0 Then wav.CancelMouseMove = True : utilWaveCtrl_AddFadeOut(wav, wh.WaveEvent)
                End If
                wav.Resizing = wh.ResizeMode
                ' Applies the left-resize offset computed in the holder pass.
                wav.WaveStartSampleMS -= wh.DifMS
                wav.WaveSnapshot = Project.Util_GetWaveFormSnapshot(wh.WaveEvent.FilePath)
                wav.MidiClock = Clock
                wav.Mode = wMode
                wav.isCopy = wh.IsCopy
                ' Ghosts are left without handlers so they never start moves, selections or menus.
                If wh.IsCopy = False Then
                    AddHandler wav.Clicked, AddressOf EventClicked
                    AddHandler wav.StartMove, AddressOf StartMove
                    AddHandler wav.StartResize, AddressOf StartResize
                    AddHandler wav.StartBrush, AddressOf StartBrush
                    AddHandler wav.StartFadeIn, AddressOf StartFadeIn
                    AddHandler wav.StartFadeOut, AddressOf StartFadeOut
                    AddHandler wav.RightClicked, AddressOf RightClicked
                    AddHandler wav.StartSelection, AddressOf EventStartSelection
                End If
                Me.AddControl(wav, True)
            Next
            ' Sits above every zOrder just assigned (at most Holder.Count). EventClicked hands out
            ' values from here to raise a clicked clip.
            MaxZOrder = Holder.Count + 10
        Else
            Throw New System.Exception("TODO")
        End If

    End Sub
    ''' <summary>
    ''' Uses the same clipping as UpdateEvents. When AbsolutePos is True, every position is shifted
    ''' by Rect.X, and the left and right limits move by the same amount.
    ''' </summary>
    Private Sub utilUpdateRecEventRect(ByVal wCtrl As GFWaveformCtrl, ByVal StartBeatN As Double, ByVal evEndBeatN As Double, ByVal AbsolutePos As Boolean)
        Dim offset As Integer = 0 : If AbsolutePos = True Then offset = Rect.X
        With wCtrl
            .Rect.X = CInt((StartBeatN - ViewBeatPos) * PixelsPerBeat + offset)
            .Rect.Width = CInt((evEndBeatN - StartBeatN) * PixelsPerBeat)
        End With
        If wCtrl.Rect.X < 0 + offset Then
            wCtrl.StartDrawBeatN = ViewBeatPos - StartBeatN
            wCtrl.DrawLeftBorder = False
            wCtrl.Rect.Width += (wCtrl.Rect.X - offset)
            wCtrl.Rect.X = 0 + offset
        End If
        If wCtrl.Rect.Right > Rect.Width + offset Then
            wCtrl.Rect.Width = Rect.Width - wCtrl.Rect.X + offset
            wCtrl.DrawRightBorder = False
        End If
    End Sub
    ''' <summary>
    ''' Keeps one child per recording, named "rec" plus the RecordingEvent's hash code. It updates
    ''' that child or creates it while the recording overlaps the view, and removes it once it
    ''' leaves.
    ''' </summary>
    Public Overrides Sub UpdateRecordingEvents()
        Dim ViewEndBeatN As Double
        ViewEndBeatN = ViewBeatPos + Rect.Width / PixelsPerBeat

        For Each ev As RecordingEvent In recordingEvents
            ' Read once, because EndBeatN recomputes from the engine snapshot on each read.
            Dim evEndBeatN As Double = ev.EndBeatN
            If ev.StartBeatN < ViewEndBeatN And evEndBeatN > ViewBeatPos Then

                Dim wavname As String
                Dim exists As Boolean = False
                wavname = "rec" & ev.GetHashCode

                Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
                For Each c As GFControlClass In ChildControls
                    If c.Name = wavname Then
                        exists = True
                        CType(c, GFWaveformCtrl).PixelsPerBeat = Me.PixelsPerBeat
                        ' Existing controls are positioned with the Rect.X offset, while new ones
                        ' below are positioned without it.
                        utilUpdateRecEventRect(CType(c, GFWaveformCtrl), ev.StartBeatN, evEndBeatN, True)
                        c.Redraw()
                        Exit For
                    End If
                Next
                If exists = False Then
                    Dim wav As New GFWaveformCtrl
                    wav.Rect.Height = Rect.Height
                    utilUpdateRecEventRect(wav, ev.StartBeatN, evEndBeatN, False)
                    wav.RecordPunchInMode = ev.PunchInMode
                    wav.Name = wavname
                    wav.PixelsPerBeat = Me.PixelsPerBeat
                    wav.EventID = -1
                    wav.BeatPos = ev.StartBeatN
                    wav.WaveStartSampleMS = 0
                    ' Set to the distance to the end of the view, not to the recording's length.
                    wav.EventLengthBeats = ViewEndBeatN - wav.BeatPos
                    wav.Title = "Record " & ev.RecordingNumber
                    wav.Editable = Me.wEventsEditable
                    ' Keeps the recording above the event clips, whose zOrder starts from the
                    ' holder count.
                    wav.zOrder = 999999
                    wav.FadeIN_LengthBeats = 0
                    wav.FadeOUT_LengthBeats = 0
                    wav.CancelMouseMove = False
                    wav.Resizing = ResizeModeENUM.None
                    wav.RecordMode = True

                    wav.WaveSnapshot = ev.WaveSnapshot
                    wav.MidiClock = Clock
                    wav.Mode = wMode
                    SetWaveformCtrl_Color(wav, 100)
                    AddControl(wav, False)
                    wav.Redraw()
                End If

            Else
                ' A recording scrolled out of view loses its control, and the lane redraws.
                Dim wavname As String
                wavname = "rec" & ev.GetHashCode
                Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
                For Each c As GFControlClass In ChildControls
                    If c.Name = wavname Then
                        RemoveControl(c)
                        Me.Redraw()
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Removes every child whose name starts with "rec". Event clips are kept.
    ''' </summary>
    Public Overrides Sub RemoveRecordingEvents()
        Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
        For Each c As GFControlClass In ChildControls
            If Left(c.Name, 3) = "rec" Then
                RemoveControl(c)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds the pending fade-in to the control and then shortens the fade-out so both fit the
    ''' event. For example, with an 8-beat event, fade-in 3 + 2 = 5 and fade-out 4, the total of 9
    ''' exceeds 8, so fade-out becomes 3. Fade-in is then kept within 0..8.
    ''' </summary>
    Private Sub utilWaveCtrl_AddFadeIn(ByVal wCtrl As GFWaveformCtrl, ByVal ev As WaveEventClass)
        Dim EvLenBeats As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0) - ev.BeatPos
        wCtrl.FadeIN_LengthBeats += FadeIn_AddBeats
        If wCtrl.FadeOUT_LengthBeats + wCtrl.FadeIN_LengthBeats > EvLenBeats Then
            wCtrl.FadeOUT_LengthBeats = EvLenBeats - wCtrl.FadeIN_LengthBeats
            If wCtrl.FadeOUT_LengthBeats < 0 Then wCtrl.FadeOUT_LengthBeats = 0
        End If
        wCtrl.FadeIN_LengthBeats = Util.FixBound(wCtrl.FadeIN_LengthBeats, 0, EvLenBeats)
    End Sub
    ''' <summary>
    ''' Mirrors the fade-in case: the fade-out grows, and the fade-in gives way so the two still fit
    ''' within the event's length.
    ''' </summary>
    Private Sub utilWaveCtrl_AddFadeOut(ByVal wCtrl As GFWaveformCtrl, ByVal ev As WaveEventClass)
        Dim EvLenBeats As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0) - ev.BeatPos
        wCtrl.FadeOUT_LengthBeats += FadeOut_AddBeats
        If wCtrl.FadeOUT_LengthBeats + wCtrl.FadeIN_LengthBeats > EvLenBeats Then
            wCtrl.FadeIN_LengthBeats = EvLenBeats - wCtrl.FadeOUT_LengthBeats
            If wCtrl.FadeIN_LengthBeats < 0 Then wCtrl.FadeIN_LengthBeats = 0
        End If
        wCtrl.FadeOUT_LengthBeats = Util.FixBound(wCtrl.FadeOUT_LengthBeats, 0, EvLenBeats)
    End Sub
    ''' <summary>
    ''' The base class receives the engine's MidiClock and the project. The clip colour is
    ''' DodgerBlue adjusted by Util.AddRGB(0, -10, -30).
    ''' </summary>
    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New(Project.AudioEngineOBJ.MidiClock, Project)
        Me.wEventsColor = Util.AddRGB(Color.DodgerBlue, 0, -10, -30)
    End Sub
    ''' <summary>
    ''' Pushes the lane's mode into every waveform child, recording controls included.
    ''' </summary>
    Protected Overrides Sub ModeChanged()
        Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
        For Each c As GFControlClass In ChildControls
            If TypeOf c Is GFWaveformCtrl Then
                CType(c, GFWaveformCtrl).Mode = Me.wMode
            End If
        Next
    End Sub

    ''' <summary>
    ''' PrevClickX and PrevClickY hold the last EventClicked position for repeat-click detection.
    ''' MaxZOrder is the next zOrder used to raise a clip.
    ''' </summary>
    Private PrevClickX, PrevClickY As Integer, MaxZOrder As Integer
    Private Sub StartBrush(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)
        RaiseEvent evStartBrush(Me, X, Y)
    End Sub
    ''' <summary>
    ''' Reports container coordinates for the move, not the position received from the child.
    ''' </summary>
    Private Sub StartMove(ByVal Sender As GFWaveformCtrl)
        Dim ct As GFControlContainer = FindContainer()
        RaiseEvent evStartMove(Me, Sender.EventID, ct.MouseEventX, ct.MouseEventY)
    End Sub
    Private Sub EventStartSelection(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)
        If wMode = TrackEditorModeENUM.Standard Then
            Dim ct As GFControlContainer = FindContainer()
            RaiseEvent evStartSelection(ct.MouseEventX, ct.MouseEventY)
        End If
    End Sub
    ''' <summary>
    ''' Shift adds the clip to the selection, Ctrl toggles it, and a plain click clears the others
    ''' and selects it. The playback cursor moves only on a plain click of an already-selected clip,
    ''' or on any click when events are not editable.
    ''' </summary>
    Private Sub EventClicked(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        Dim setPlayCursor As Boolean = False
        If wEventsEditable Then
            ' Captured before the selection changes, so a Ctrl-click that deselects a clip never
            ' counts as a repeat click below.
            Dim allrSelected As Boolean = Sender.Selected
            If Button.Shift = True Then
                Sender.Selected = True
                Sender.Redraw()
            ElseIf Button.Control = True Then
                Sender.Selected = Not Sender.Selected
                Sender.Redraw()
            Else
                If Sender.Selected = True Then setPlayCursor = True
                RaiseEvent evClearSelection()
                Sender.Selected = True
                Sender.Redraw()
            End If


            Dim wev As WaveEventClass = WaveEvent(Sender.EventID)
            ' Copies the control's new state into the event so the two stay in step.
            wev.Selected = Sender.Selected
            RaiseEvent evSelectionChanged(Me, wev)

            If Sender.Selected = True And allrSelected = True Then
                ' A repeat click within 8 pixels, such as (100,20) then (104,25), raises the clip
                ' above all others instead of moving the playback cursor.
                If Abs(PrevClickX - X) < 8 And Abs(PrevClickY - Y) < 8 Then
                    Sender.zOrder = MaxZOrder : MaxZOrder += 1
                    setPlayCursor = False
                    Me.Redraw()
                End If
            End If

        Else
            setPlayCursor = True
        End If
        If setPlayCursor = True Then
            RaiseEvent evClickPlaybackCursor(Me, X)
        End If
        PrevClickX = X : PrevClickY = Y
    End Sub
    Private Sub RightClicked(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)
        Dim wev As WaveEventClass
        ' An unselected clip becomes selected, and others are cleared unless Shift or Ctrl is held. If the
        ' clip was already selected, wev stays Nothing and evSelectionChanged receives Nothing.
        If Sender.Selected = False Then
            If Util.IsShiftKeyPressed = False And Util.IsCtrlKeyPressed = False Then
                RaiseEvent evClearSelection()
            End If
            Sender.Selected = True
            wev = Me.WaveEvent(Sender.EventID)
            wev.Selected = Sender.Selected
            Sender.Redraw()
        End If
        RaiseEvent evSelectionChanged(Me, wev)
        ' After any change of selection, the playback cursor moves to X and the right-click is
        ' reported, whether or not the clip was already selected.
        RaiseEvent evClickPlaybackCursor(Me, X)
        RaiseEvent evRightClicked(Me, Sender.EventID, X, Y)
    End Sub
    ''' <summary>
    ''' A resize mode of None raises nothing.
    ''' </summary>
    Private Sub StartResize(ByVal Sender As GFWaveformCtrl, ByVal ResizeMode As ResizeModeENUM, ByVal X As Integer, ByVal Y As Integer)
        Select Case ResizeMode
            Case ResizeModeENUM.Left
                RaiseEvent evStartResizeLeft(Me, Sender.EventID, X, Y)
            Case ResizeModeENUM.Right
                RaiseEvent evStartResizeRight(Me, Sender.EventID, X, Y)
        End Select
    End Sub
    ''' <summary>
    ''' Clears automation points, all waveform children and all of the track's events, then redraws.
    ''' It does not raise evClearSelection.
    ''' </summary>
    Public Overrides Sub ClearSelection()
        AutomationEditor.ClearSelectedPoints()
        For Each ctrl As GFControlClass In GetChildControls()
            If TypeOf ctrl Is GFWaveformCtrl Then
                Dim wav As GFWaveformCtrl = CType(ctrl, GFWaveformCtrl)
                wav.Selected = False
            End If
        Next
        For Each wev As WaveEventClass In AudioEventsObj.EventsList
            wev.Selected = False
        Next
        Me.Redraw()
    End Sub
    ''' <summary>
    ''' Only the X of the rectangle is shifted into lane coordinates; Y is compared with Rect as
    ''' given. A ShiftMode of 0 replaces the current selection.
    ''' </summary>
    Public Overrides Sub SelectEvents(ByVal wRect As Rectangle, ByVal ShiftMode As ConsoleModifiers, ByVal AbsoulteRectPosition As Boolean)
        If AbsoulteRectPosition = False Then
            wRect.Offset(-Rect.Left, 0)
        End If

        If ShiftMode = 0 Then Me.ClearSelection()
        If wAutomationEditable Then AutomationEditor.SelectEvents(wRect, ShiftMode)

        ' If the rectangle misses the lane vertically, or events are locked, only the rebuild
        ' runs, so clearing and automation selection still take effect.
        If (wRect.Top < Rect.Bottom And wRect.Bottom > Rect.Top) = False Or wEventsEditable = False Then
            Me.UpdateEvents()
            Me.Redraw()
            Exit Sub
        End If

        Dim evLeft, evRight As Double
        evLeft = wRect.X / PixelsPerBeat
        evRight = wRect.Right / PixelsPerBeat

        For Each wav As WaveEventClass In AudioEventsObj.EventsList
            Dim t As Double = wav.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0)
            If wav.BeatPos < evRight And t > evLeft Then
                ' Control toggles each event the rectangle touches, and Shift or no modifier sets
                ' it.
                If ShiftMode = ConsoleModifiers.Control Then
                    wav.Selected = Not wav.Selected
                ElseIf ShiftMode = ConsoleModifiers.Shift Then
                    wav.Selected = True
                Else
                    wav.Selected = True
                End If
            End If
        Next
        ' The rebuild copies the new Selected flags into fresh controls.
        UpdateEvents() : Redraw()
    End Sub
    ''' <summary>
    ''' Locking events also deselects them in both the controls and the events. Unlocking leaves
    ''' selection as it is.
    ''' </summary>
    Protected Overrides Sub EventsEditable_Changed()
        For Each ctrl As GFControlClass In GetChildControls()
            If TypeOf ctrl Is GFWaveformCtrl Then
                Dim wav As GFWaveformCtrl = CType(ctrl, GFWaveformCtrl)
                If wEventsEditable = False Then
                    wav.Selected = False
                    Dim wev As WaveEventClass = WaveEvent(wav.EventID)
                    If wev IsNot Nothing Then wev.Selected = False
                End If
                wav.Editable = wEventsEditable
            End If
        Next
        Me.Redraw()
    End Sub
    Private Sub StartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        RaiseEvent evStartFadeIn(Sender, X)
    End Sub
    Private Sub StartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        RaiseEvent evStartFadeOut(Sender, X)
    End Sub
    Public Overrides Sub Resize()
        'nothing to do
    End Sub
    ''' <summary>
    ''' Returns True when the track has the event, even if no control shows it, for example when it
    ''' is outside the view. Redraw happens only when a matching control is found.
    ''' </summary>
    Public Overrides Function SelectEvent(ByVal EventID As Long, ByVal Selected As Boolean) As Boolean
        For Each w As WaveEventClass In AudioEventsObj.EventsList
            If w.ID = EventID Then
                w.Selected = Selected
                Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
                For Each c As GFWaveformCtrl In ChildControls
                    If c.EventID = EventID Then
                        c.Selected = Selected
                        Me.Redraw()
                        Exit For
                    End If
                Next
                Return True
            End If
        Next
        Return False
    End Function
    Public Overrides Sub AutomationEditor_ClearSelection()
        RaiseEvent evClearSelection()
    End Sub
    Public Overrides Sub AutomationEditor_PointRightClick(ByVal AutomationID As Long, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        RaiseEvent evAutomationPointRightClick(Me, AutomationID, PointID)
    End Sub
    Public Overrides Sub AutomationEditor_StartMove(ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        RaiseEvent evStartAutomationMove(Me, PointID, X, Y)
    End Sub
    Public Overrides Sub AutomationEditor_LineRightClick(ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
        ' Only the line right-click is turned into lane-local coordinates by subtracting Rect.X
        ' and Rect.Y. The point right-click passes no position, and the start-move passes X and Y
        ' unchanged.
        RaiseEvent evAutomationLineRightClick(Me, AutomationID, X - Rect.X, Y - Rect.Y)
    End Sub
    ''' <summary>
    ''' Collects the pixel X of the left and right edge of each non-ghost waveform child. Positions
    ''' come from the clipped Rect, so clips cut by the view report the lane edge.
    ''' </summary>
    Public Overrides Function GetEventsBordersList() As System.Collections.Generic.List(Of EventXClass)
        Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
        Dim w As New List(Of EventXClass)

        For Each c As GFControlClass In ChildControls
            If TypeOf c Is GFWaveformCtrl Then
                With CType(c, GFWaveformCtrl)
                    If .isCopy = False Then
                        w.Add(New EventXClass(.Rect.Left, .EventID, EventXClass.BorderEnum.Left))
                        w.Add(New EventXClass(.Rect.Right, .EventID, EventXClass.BorderEnum.Right))
                    End If
                End With
            End If
        Next
        Return w
    End Function
    ''' <summary>
    ''' Returns the clipped left pixel of the first non-ghost control with the ID, or
    ''' GetEventXPos_NullResult when no such control exists, for example when the event is outside
    ''' the view.
    ''' </summary>
    Public Overrides Function GetEventXPos(ByVal EventID As Long) As Integer
        Dim ChildControls As List(Of GFControlClass) = Me.GetChildControls
        For Each c As GFControlClass In ChildControls
            If TypeOf c Is GFWaveformCtrl Then
                Dim ev As GFWaveformCtrl = CType(c, GFWaveformCtrl)
                If ev.EventID = EventID AndAlso ev.isCopy = False Then Return ev.Rect.Left
            End If
        Next
        Return GetEventXPos_NullResult
    End Function

    ''' <summary>
    ''' Read by UpdateRecordingEvents on each call. The list reference is fixed, but callers add and
    ''' remove its entries.
    ''' </summary>
    Public ReadOnly recordingEvents As New List(Of RecordingEvent)

    Public Enum ViewModeENUM
        Overlapped
        Divided
    End Enum
End Class
