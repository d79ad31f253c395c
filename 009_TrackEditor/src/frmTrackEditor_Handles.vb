' Commits the end of a mouse drag in the track editor and paints the overlays drawn on top of the
' tracks. EvHandling_MouseUp reads the shared drag state (MouseHandlingMode, MoveStarted,
' PrevDifX, PrevDifY and the mouse-down position). Depending on the mode, it applies moved
' automation points, fade lengths, a selection box, or moved and resized events. Each change goes
' into one undo entry that holds one saved state per affected channel or automation lane. Events
' lists are locked while they are edited, then the mode returns to None and the events view is
' refreshed. The paint handler draws the selection box, align lines, playback cursor and scroll
' boxes from the same state, and the last functions collect the IDs of selected or brushed audio
' clips.
Imports AudioEngine
Imports BriteRel

Imports GlobalDefinitions

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

    '
    '*************************************************************************
    '
    '
    '************************* VARIABLES *************************************
    '
    '
    '*************************************************************************
    '
    '
    '
    '
    '

    '
    '
    '*************************************************************************
    '
    '
    '
    '            CONTROLS EVENT'S HANDLING
    '
    '
    ' 
    '*************************************************************************
    '
    Private Sub EvHandling_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
        ' Cleared on every release, before the early exit below, so it no longer points at the
        ' track control that received the press.
        MouseDownSender_HashCode = 0
        '
        If MouseHandlingMode = MouseHandlingMode_Enum.None Then
            ' With no drag in progress there is nothing to commit, and the events view is not
            ' refreshed.
            Exit Sub
        End If
        ' The timer and track highlighting are switched off for every drag mode before any
        ' mode-specific commit.
        Move_CheckKeysTimer.Enabled = False
        util_SetTracksHighlight(False)
        '
        Dim RecalcMinScroll As Boolean = False
        '
        '   Edit automation point(s)
        '
        Select Case MouseHandlingMode
            Case MouseHandlingMode_Enum.AutomationMovePoints
                If MoveStarted = True Then
                    ' Commits only if the drag moved horizontally or vertically. The pixel offset
                    ' PrevDifX becomes beats by dividing by ViewPixelsPerBeat, so 120 px at 40 px
                    ' per beat gives 3 beats. The vertical amount is scaled by
                    ' MoveAutomation_Factor.
                    If (MoveAutomation_PrevValue <> 0) Or (PrevDifX <> 0) Then
                        Dim wUndo As New Project.UndoClass
                        wUndo.ChannelID = 0
                        wUndo.UndoType = BriteRel.UndoStateTypeENUM.Automation
                        wUndo.Title = "move automation points"
                        For Each ch In Channels
                            ' MovePointZones is cleared first, so pvMoveAutomationPoints takes the
                            ' MoveSelectedPoints path with a value offset instead of the
                            ' audio-clip zones path.
                            ch.TrackEventsCtrl.AutomationEditor.MovePointZones = Nothing
                            pvMoveAutomationPoints(ch, wUndo, PrevDifX / ViewPixelsPerBeat, MoveAutomation_PrevValue * MoveAutomation_Factor, False)
                            ' The preview offsets are zeroed after the real move, so the control
                            ' stops drawing the dragged position.
                            ch.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                            ch.TrackEventsCtrl.AutomationEditor.MoveVertical_CaptionPointID = 0
                            ch.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = 0
                        Next
                        ' A single undo entry covers all channels, and it is added only if at
                        ' least one lane reported a change.
                        If (wUndo.States.Count > 0) Then
                            Project.Undo.AddUndo(wUndo)
                        End If
                    End If
                End If

                ' Cancel is set whenever a move started, even if the offsets were zero and nothing
                ' was committed.
                If MoveStarted = True Then Cancel = True
                '   End Automation Management

                ' Set Fade value(s)
            Case MouseHandlingMode_Enum.SetFadeIn, MouseHandlingMode_Enum.SetFadeOut
                '
                If PrevDifX <> 0 Then
                    ' Here PrevDifX is added to fade lengths directly as beats, with no pixel
                    ' conversion.
                    Dim wUndo As New Project.UndoClass
                    wUndo.ChannelID = 0
                    wUndo.UndoType = BriteRel.UndoStateTypeENUM.Events
                    wUndo.Title = "set fade in"
                    ' The same code path serves both fade handles; only the title and the sign of
                    ' the offset differ.
                    If (MouseHandlingMode = MouseHandlingMode_Enum.SetFadeOut) Then wUndo.Title = "set fade out"
                    '
                    For Each ch In Channels
                        ' Non-audio channels jump to label 1, so they are not reset, unlocked,
                        ' updated or redrawn.
                        If Not ch.IsAudioChannel Then GoTo 1
                        Dim wUndoOK As Boolean = False
                        Dim wAudioChannel = ch.AudioChannel
                        ' Preview fade offsets are reset on every audio channel, whether or not it
                        ' has selected events.
                        ch.TrackEventsCtrl.FadeIn_AddBeats = 0
                        ch.TrackEventsCtrl.FadeOut_AddBeats = 0
                        For Each wWaveEvent In wAudioChannel.AudioEngineEvents.EventsList
                            If wWaveEvent.Selected = False Then GoTo 2
                            '
                            If wUndoOK = False Then
                                ' The channel's events are saved, and its list locked, on the
                                ' first selected event only. A channel with no selected events
                                ' therefore adds no undo state.
                                Dim wUndoState As New Project.UndoState.EventsCopy()
                                wUndoState.SaveState(wProject, ch.ID)
                                wUndo.States.Add(wUndoState)
                                wUndoOK = True
                                '
                                wAudioChannel.AudioEngineEvents.LockEventList()
                            End If
                            '
                            If (MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn) Then
                                ' Dragging right lengthens a fade-in: a 2-beat fade with PrevDifX
                                ' 0.5 becomes 2.5 beats.
                                wProject.Edit.Events.SetFadeIn(wWaveEvent.ID, wWaveEvent.FadeIN_LengthBeats + PrevDifX, ch.ID)
                            Else
                                ' The sign is reversed for the fade-out handle, so dragging left
                                ' (PrevDifX -0.5) gives 2 - (-0.5) = 2.5 beats.
                                wProject.Edit.Events.SetFadeOut(wWaveEvent.ID, wWaveEvent.FadeOUT_LengthBeats - PrevDifX, ch.ID)
                            End If
2:
                        Next
                        '
                        wAudioChannel.AudioEngineEvents.UnLockEventList()
                        ' The track control rebuilds its events and repaints after the list is
                        ' unlocked, so it shows the new fade lengths.
                        ch.TrackEventsCtrl.UpdateEvents()
                        ch.TrackEventsCtrl.Redraw()
1:
                    Next
                    If (wUndo.States.Count > 0) Then wProject.Undo.AddUndo(wUndo)
                    ' Cancel is set for any nonzero fade drag, even if no event was selected.
                    Cancel = True
                End If
                ' Selection box
            Case MouseHandlingMode_Enum.SelectionBox
                Dim difBeatPos As Double, difAddY As Integer
                ' These differences measure how far the view scrolled between press and release.
                difBeatPos = ViewBeatPos - MouseDownBeatPos
                difAddY = MouseDownAddY - AddY

                ' Both corners are put into content coordinates by adding the scroll position in
                ' pixels. The press corner uses the beat position at press time and the current
                ' corner uses the current one, so the box stays correct after horizontal
                ' scrolling. Y is corrected by the change in AddY.
                Dim wRect As Rectangle = Util_CreateSelectionRect(MouseDownX + (MouseDownBeatPos * ViewPixelsPerBeat), GfControlContainer1.MouseEventX + (ViewBeatPos * ViewPixelsPerBeat), MouseDownY - difAddY, GfControlContainer1.MouseEventY)
                ' A box whose area is not above SelectionBoxMinSize counts as a plain click: the
                ' selection stays as it was and Cancel is not set.
                If wRect.Width * wRect.Height > SelectionBoxMinSize Then
                    Dim I As System.ConsoleModifiers
                    If Util.IsShiftKeyPressed = True Then
                        I = ConsoleModifiers.Shift
                    ElseIf Util.IsCtrlKeyPressed = True Then
                        I = ConsoleModifiers.Control
                    End If
                    '
                    For Each ch In Channels
                        ' The same content-space rectangle is given to every channel, and each
                        ' track control decides which of its events fall inside.
                        ch.TrackEventsCtrl.SelectEvents(wRect, I, False)
                    Next
                    ' Raised once after all channels have updated, not once per channel.
                    RaiseEvent Editor_SelectionChanged()
                    Cancel = True
                End If
                ' End selection box
                '
                '
                '   Is an editor move events ?
            Case MouseHandlingMode_Enum.MoveEvents, MouseHandlingMode_Enum.ResizeLeft, MouseHandlingMode_Enum.ResizeRight
                Dim CopyMode As Boolean = False
                If Me.MoveStarted = True Then
                    ' Copy mode is read from the first track before copy mode is cleared on all
                    ' tracks, so this order is required.
                    CopyMode = util_GetFirstTrack_CopyMode()
                    util_SetTracksCopyMode(False, True)
                    ' Marks that the refresh at label 3 must pass a new Object rather than Me to
                    ' UpdateEventsView.
                    RecalcMinScroll = True
                End If

                ' A vertical move between tracks is finished by pvFinishAudioVerticalMove and
                ' skips the horizontal commit. This line uses And, not AndAlso, so all three
                ' conditions are evaluated.
                If (MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents And MoveEventsVertically = True And PrevDifY <> 0) Then
                    pvFinishAudioVerticalMove(CopyMode)
                    Cancel = True
                    GoTo 3
                End If
                '
                If PrevDifX = 0 Then GoTo 3
                '
                Dim wUndo As New Project.UndoClass
                ' A zero horizontal drag has already jumped to label 3, so this entry is built
                ' only when events actually shift.
                wUndo.ChannelID = 0
                wUndo.UndoType = BriteRel.UndoStateTypeENUM.Events
                wUndo.Title = "resize event(s)"
                '
                If (MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents) Then
                    wUndo.Title = "move event(s)"
                    ' When snapping to clip borders, PrevDifX is recomputed from the last snapped
                    ' border. For example, a source event at beat 8 snapped to a clip whose left
                    ' border is at beat 12 gives PrevDifX 4. A right border uses that clip's end
                    ' beat instead.
                    If (wAlignToClips = True) AndAlso (AlignToClipsData.LastAlignToIndex <> -1) Then
                        With AlignToClipsData
                            ' If the snapped clip is not found, PrevDifX keeps the dragged amount.
                            Dim wWaveEvent As WaveEventClass = wProject.Util.FindEvent(.ClipsBordersX(.LastAlignToIndex).ID, 0, True)
                            If wWaveEvent IsNot Nothing Then
                                Dim wNewBeatPos As Double
                                If .ClipsBordersX(.LastAlignToIndex).Border = GFTrackEventsCtrlParentClass.EventXClass.BorderEnum.Left Then
                                    wNewBeatPos = wWaveEvent.BeatPos
                                Else
                                    wNewBeatPos = wWaveEvent.GetEndBeatN(wProject.AudioEngineOBJ.MidiClock, 0)
                                End If
                                PrevDifX = wNewBeatPos - .SrcEventBeatPos
                            End If
                        End With
                    End If
                    ' Reset after each drop so the next drag starts with no snap target.
                    AlignToClipsData.LastAlignToIndex = -1
                End If
                '
                Dim CollectList As New List(Of Long)
                For Each ch In Channels
                    ' The shared events interface lets this loop treat every channel type alike.
                    Dim wEventsObj As AudioEngine.iEventsCommonFunctions = CType(wProject.Channel(ch.ID), Project.ChannelParentClass).EventsObj
                    Dim wList As List(Of Long) = wEventsObj.GetSelectedEventsIDs_Sorted
                    ' A channel with no selected events is neither saved nor locked here.
                    If wList.Count > 0 Then
                        Dim wState As New Project.UndoState.EventsCopy()
                        wState.SaveState(wProject, ch.ID)
                        wUndo.States.Add(wState)
                        wEventsObj.LockEventList()
                        CollectList.AddRange(wList)
                    End If
                    '
                    If (MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents) Then
                        ' The channel's selected automation points follow the events by the same
                        ' PrevDifX, and they are copied when CopyMode is set.
                        pvMoveAutomationPoints(ch, wUndo, PrevDifX, 0, CopyMode)
                    End If
                Next

                For Each EventID In CollectList
                    ' Each ID is edited with -1 as the channel argument, unlike the fade edits,
                    ' which pass the channel ID.
                    Select Case Me.MouseHandlingMode
                        Case MouseHandlingMode_Enum.MoveEvents
                            If CopyMode = False Then
                                ' ShuffleMode is passed to the plain move and to both resizes, but
                                ' not to the copying move.
                                wProject.Edit.Events.MoveEvent(EventID, PrevDifX, -1, Me.ShuffleMode)
                            Else
                                wProject.Edit.Events.MoveEventCopy(EventID, PrevDifX, -1)
                            End If
                        Case MouseHandlingMode_Enum.ResizeLeft
                            wProject.Edit.Events.ResizeEventLeft(EventID, PrevDifX, -1, Me.ShuffleMode)
                        Case MouseHandlingMode_Enum.ResizeRight
                            wProject.Edit.Events.ResizeEventRight(EventID, PrevDifX, -1, Me.ShuffleMode)
                    End Select
                Next
                '
                '   Unlock audio channel(s) events list
                '
                For Each ch In Channels
                    ' Every channel is unlocked and all horizontal and resize preview offsets are
                    ' cleared, including on channels that had no selected events.
                    CType(wProject.Channel(ch.ID), Project.ChannelParentClass).EventsObj.UnLockEventList()
                    ch.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                    ch.TrackEventsCtrl.MoveHorizonal_AddBeats = 0
                    ch.TrackEventsCtrl.ResizeLeft_AddBeats = 0
                    ch.TrackEventsCtrl.ResizeRight_AddBeats = 0
                Next
                ' Moving or resizing can change the project length, so listeners are notified, but
                ' only when an undo entry was recorded.
                If (wUndo.States.Count > 0) Then
                    wProject.Undo.AddUndo(wUndo)
                    wProject.RaiseEvent_ProjectLengthChanged(Me)
                End If
                ' Reached only when PrevDifX was nonzero. A zero-distance drag jumps to label 3
                ' without setting Cancel.
                Cancel = True
        End Select
3:
        ' Shared cleanup reached by every mode except None, including the vertical-move jump.
        MouseHandlingMode = MouseHandlingMode_Enum.None
        pvClearAllAutoEditor_MovePointsList()
        If (RecalcMinScroll = True) Then
            wProject.Edit.UpdateEventsView(New Object, -1)
        Else
            wProject.Edit.UpdateEventsView(Me, -1)
        End If
        ' Runs last so auto-scroll is allowed again only after the commit and the refresh.
        EvHandling_CancelAutoScroll = False
    End Sub


    ''' <summary>
    ''' Draws overlays after the track controls have painted, clipped to the area right of
    ''' EventsStartX so the track headers are not drawn over.
    ''' </summary>
    Private Sub GfControlContainer1_Post_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles GfControlContainer1.Post_Paint
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
        '
        e.Graphics.SetClip(New Rectangle(EventsStartX, 0, GfControlContainer1.ClientRectangle.Width, GfControlContainer1.ClientRectangle.Height))
        '
        '
        '   Draw the Selection Box
        '
        If (MouseHandlingMode = MouseHandlingMode_Enum.SelectionBox) Then
            Dim difBeatPos As Double, difAddY As Integer
            difBeatPos = ViewBeatPos - MouseDownBeatPos
            difAddY = MouseDownAddY - AddY
            ' The box is drawn in screen coordinates, so the press corner moves left by the beats
            ' scrolled since the press, times pixels per beat. Scrolling 2 beats at 30 px per beat
            ' moves it 60 px.
            e.Graphics.DrawRectangle(Pens.Black, Util_CreateSelectionRect(MouseDownX - (difBeatPos * ViewPixelsPerBeat), GfControlContainer1.MouseEventX, MouseDownY - difAddY, GfControlContainer1.MouseEventY))
        End If

        '
        '   DRAW Align Lines
        '
        If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents Then
            ' The static pens are created on the first paint in this mode and reused on every
            ' later paint.
            Static MoveAlignLinePen As Pen
            Static AlignLinePen As Pen
            If MoveAlignLinePen Is Nothing Then MoveAlignLinePen = New Pen(Color.FromArgb(150, Color.DodgerBlue), DPI.ScaleX(2))
            If AlignLinePen Is Nothing Then AlignLinePen = New Pen(Color.FromArgb(150, Color.Violet), DPI.ScaleX(2))
            '
            Dim DrawClipsBordersLine As Boolean = True
            '
            If (AlignXValue <> 0) AndAlso (PrevDifX = Int(PrevDifX)) Then
                For Each Channel In Channels
                    Dim HashCode As Integer = Channel.TrackEventsCtrl.GetHashCode
                    ' Only the track control that received the press draws the line, at the
                    ' clicked event's X. Integer.MinValue from GetEventXPos means there is no
                    ' position.
                    If HashCode = MouseDownSender_HashCode Then
                        Dim posX As Integer = Channel.TrackEventsCtrl.GetEventXPos(MoveClickedEventID)
                        If posX <> Integer.MinValue Then
                            e.Graphics.DrawLine(AlignLinePen, posX, 0, posX, GfControlContainer1.ClientRectangle.Height)
                        End If
                        ' Set once the pressed control is found, even if it had no position, which
                        ' suppresses the clip-border line.
                        DrawClipsBordersLine = False
                        Exit For
                    End If
                Next
            End If
            '
            '
            '   Draw borders line when align on audio clips
            '
            If (DrawClipsBordersLine = True) And (wAlignToClips = True) AndAlso (AlignToClipsData.LastAlignToIndex <> -1) Then
                If AlignToClipsData.ClipsBordersX IsNot Nothing Then
                    ' Any exception while indexing or drawing the border is caught, so the rest of
                    ' the overlays still paint.
                    Try
                        With AlignToClipsData.ClipsBordersX(AlignToClipsData.LastAlignToIndex)
                            e.Graphics.DrawLine(MoveAlignLinePen, .X, 0, .X, GfControlContainer1.ClientRectangle.Height)
                        End With
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
        '
        e.Graphics.ResetTransform()
        'Draw Cursor
        Dim CursorXPos As Double = PlaybackCursor.Position - ViewBeatPos
        ' The cursor is drawn only from the view start up to the container's right edge. For
        ' example, cursor at beat 10, view at beat 6, 20 px per beat and EventsStartX 100 give X
        ' 180.
        If CursorXPos >= 0 Then
            Dim PosX As Integer = CursorXPos * ViewPixelsPerBeat + EventsStartX
            If PosX < GfControlContainer1.Width Then
                ' The line ends at the bottom of the last track in project order, not at the
                ' container's bottom.
                Dim wLastChannelRect As Rectangle = util_GetLastChannelRect()
                e.Graphics.DrawLine(CursorPen, PosX, 0, PosX, wLastChannelRect.Bottom)
            End If
        End If

        '
        '
        '   DRAW RESIZE/MOVE VERTICAL BOX
        '
        DrawCtrlVerticalResizeBox(e.Graphics)

        '
        '
        '   DRAW MOVE VERTICAL BOX
        '
        DrawCtrlVerticalMoveBox(e.Graphics)

        '
        '
        '   DRAW MIDDLE MOUSE BUTTON SCROLL VERTICAL BORDERS
        '
        With MiddleButtonScroll
            ' Before the scroll starts, both flags are passed as True. Once a direction is fixed,
            ' only one of the two flags is True.
            If .Enabled = True Then
                If .Started = True Then
                    If .Mode = MiddleButtonScrollClass.ModeEnum.Vertical Then
                        DrawMiddleMB_Box(e.Graphics, .StartX, .StartY, False, True)
                    Else
                        DrawMiddleMB_Box(e.Graphics, .StartX, .StartY, True, False)
                    End If
                Else
                    DrawMiddleMB_Box(e.Graphics, .StartX, .StartY, True, True)
                End If
            End If
        End With
        '
        '
        '           END Middle Mouse buttons drawing
        '
        '
    End Sub

    ''' <summary>
    ''' Moves the selected points of each automation lane on one channel. A state is saved for each
    ''' lane and added to wUndo only if the edit reports a change. Nothing happens, not even a
    ''' redraw, unless the channel's automation is both editable and visible.
    ''' </summary>
    Private Sub pvMoveAutomationPoints(ByVal chn As ChannelData, ByVal wUndo As Project.UndoClass, ByVal AddBeatN As Double, ByVal AddValue As Double, ByVal DoCopy As Boolean)
        If (chn.TrackEventsCtrl.AutomationEditable = True) And (chn.TrackEventsCtrl.AutomationVisible = True) Then
            For Each Auto In chn.TrackEventsCtrl.Automation
                If wProject.Edit.Automation.AutomationHasSelectedPoints(Auto) = True Then
                    Dim wEventsObj As AudioEngine.AutomationClass = Auto
                    Dim wState As New Project.UndoState.AutomationEvents
                    wState.AutomationID = Auto.ID
                    wState.SaveState(wProject, chn.ID)
                    wEventsObj.LockEventList()
                    Dim Active As Boolean = False
                    ' The value of Points(1) is captured before the move, because a change to it
                    ' must be passed on to the channel afterwards.
                    Dim wFirstPointValue As Double = Auto.Points(1).Value
                    ' With zones set, the points move with the audio clips and may be copied.
                    ' Otherwise they shift by beats and value, and DoCopy is not used.
                    If chn.TrackEventsCtrl.AutomationEditor.MovePointZones IsNot Nothing Then
                        Active = wProject.Edit.Automation.MoveSelectedPointsAudioClip(Auto, AddBeatN, DoCopy, chn.TrackEventsCtrl.AutomationEditor.MovePointZones)
                    Else
                        Active = wProject.Edit.Automation.MoveSelectedPoints(Auto, AddBeatN, AddValue)
                    End If
                    If Active = True Then wUndo.States.Add(wState)
                    wEventsObj.UnLockEventList()
                    If (wFirstPointValue <> Auto.Points(1).Value) Then
                        With Auto
                            ' A channel without an AudioChannel is treated as a MIDI channel.
                            If Not chn.AudioChannel Is Nothing Then
                                chn.AudioChannel.AutomationFistPointChanged(.AutomationType, .MidiControllerNumber, .Points(1).Value)
                            Else
                                chn.MidiChannel.AutomationFistPointChanged(.AutomationType, .MidiControllerNumber, .Points(1).Value)
                            End If
                        End With
                    End If
                End If
            Next
            ' The preview offsets are zeroed after the commit, and the control repaints once for
            ' all of its lanes.
            chn.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = 0
            chn.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
            chn.TrackEventsCtrl.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Returns the rectangle of the last channel in project order. If there are no channels, or
    ''' that channel has no editor data, it returns a fixed 100 by 2 rectangle at the origin, so the
    ''' cursor line then ends at y 2.
    ''' </summary>
    Private Function util_GetLastChannelRect() As Rectangle
        If wProject.ChannelsOrder.Count > 0 Then
            Dim ChannelID As Long = wProject.ChannelsOrder.Last
            Dim wChn As ChannelData = GetChannelData(ChannelID)
            If wChn Is Nothing Then Return New Rectangle(0, 0, 100, 2)
            Return wChn.TrackEventsCtrl.Rect
        Else
            Return New Rectangle(0, 0, 100, 2)
        End If
    End Function

    ''' <summary>
    ''' Completes a drag of audio events between tracks. On a move, the selected events are removed
    ''' from each audio channel and the events held in MoveVertical_ExtraEvents are added. On a
    ''' copy, nothing is removed, and the extras are added as clones with new IDs.
    ''' </summary>
    Private Sub pvFinishAudioVerticalMove(ByVal DoCopy As Boolean)
        Dim wUndo As New Project.UndoClass
        wUndo.ChannelID = 0
        wUndo.UndoType = BriteRel.UndoStateTypeENUM.Events
        wUndo.Title = "move event(s)"
        For Each Chn In Channels
            If Chn.IsAudioChannel = False Then
                GoTo CONTINUE_CHANNEL_LOOP
            End If
            Dim WasUndo As Boolean = False
            Dim wAudioChannel As Project.AudioChannel = wProject.AudioChannel(Chn.ID)
            Dim ChannelState As New Project.UndoState.EventsCopy
            ' The state is saved for every audio channel before any removal, but it joins the undo
            ' entry only if something was removed or added.
            ChannelState.SaveState(wProject, Chn.ID)
            wAudioChannel.AudioEngineEvents.LockEventList()
            If DoCopy = False Then
                ' After each removal the scan starts again from the top, so enumeration never
                ' continues over a list that has just changed. Exit Do runs after a pass that
                ' finds no selected event.
                Do
                    For Each wEvent In wAudioChannel.AudioEngineEvents.EventsList
                        If wEvent.Selected = True Then
                            wProject.Edit.Events.RemoveEvent(wEvent.ID, Chn.ID)
                            WasUndo = True
                            GoTo FIND_EVENT
                        End If
                    Next
                    Exit Do
FIND_EVENT:
                Loop
            End If

            '
            ' TrackEventsCtrl.MoveVertical_ExtraEvents ceva cets cu eventurile ce trebuiesc recreeate
            '
            Dim TrackEventsCtrl As GFAudioTrackEventsCtrl = Chn.TrackEventsCtrl
            For Each wWaveEvent In TrackEventsCtrl.MoveVertical_ExtraEvents
                If DoCopy = True Then
                    ' In copy mode, an extra whose ID still exists in this channel is skipped. Any
                    ' other extra is cloned and given Project.IDCounter as its ID.
                    If wAudioChannel.AudioEngineEvents.GetEvent(wWaveEvent.ID) IsNot Nothing Then GoTo 1
                    wWaveEvent = wWaveEvent.Clone
                    wWaveEvent.ID = Me.Project.IDCounter
                End If
                '
                wProject.Edit.Events.AddAudioEvent_Direct(Chn.ID, wWaveEvent)
                WasUndo = True
1:
            Next

            wAudioChannel.AudioEngineEvents.UnLockEventList()
            If (WasUndo = True) Then wUndo.States.Add(ChannelState)

            ' The extras and the vertical offset are cleared on every audio channel, so the
            ' control stops drawing the drag.
            TrackEventsCtrl.MoveVertical_ExtraEvents.Clear()
            TrackEventsCtrl.MoveVertical_AddValue = 0
CONTINUE_CHANNEL_LOOP:
        Next
        ' One undo entry covers all channels, and it is added only if some channel changed.
        If (wUndo.States.Count > 0) Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub

    ''' <summary>
    ''' Builds a rectangle from two corners given in either order. Corners (50,40) and (20,10) give
    ''' X 20, Y 10, width 30 and height 30.
    ''' </summary>
    Private Function Util_CreateSelectionRect(ByVal x1 As Integer, ByVal x2 As Integer, ByVal y1 As Integer, ByVal y2 As Integer) As Rectangle
        If x1 > x2 Then Util.Swap(x1, x2)
        If y1 > y2 Then Util.Swap(y1, y2)
        '
        Dim result As New Rectangle(x1, y1, x2 - x1, y2 - y1)
        Return result
    End Function

    ''' <summary>
    ''' With JustRedraw True each channel is only repainted; otherwise each channel's events are
    ''' updated.
    ''' </summary>
    Public Sub UpdateAllChannelsEvents(Optional ByVal JustRedraw As Boolean = False)
        For Each ChData In Channels
            If JustRedraw = True Then
                RedrawChannelEvents(ChData.ID)
            Else
                UpdateChannelEvents(ChData.ID)
            End If
        Next
    End Sub

    '
    '****************************************************************
    '       Delete Automation Points's functions
    '****************************************************************
    '
    Private Sub pvDeleteSelectedAutomationPoints(ByVal CreateUndo As Boolean, ByVal UpdateView As Boolean, ByVal UndoObj As Project.UndoClass)
        ' With CreateUndo False, states are added to the caller's UndoObj and no entry is added
        ' here, so the caller must add it. With CreateUndo True, the entry is added only when
        ' something was removed.
        Dim wUndo As Project.UndoClass
        If (CreateUndo = True) Then
            wUndo = New Project.UndoClass
            wUndo.ChannelID = 0
            wUndo.UndoType = BriteRel.UndoStateTypeENUM.Automation
            wUndo.Title = "delete automation point(s)"
        Else
            wUndo = UndoObj
        End If
        For Each Ch In Channels
            If Ch.TrackEventsCtrl.AutomationEditable = True Then
                For Each auto In Ch.TrackEventsCtrl.Automation
                    ' A lane is processed only if it is visible and has selected points, on a
                    ' control whose automation is editable.
                    If (auto.Visible = True) AndAlso (wProject.Edit.Automation.AutomationHasSelectedPoints(auto) = True) Then
                        Dim wChnState As New Project.UndoState.AutomationEvents
                        wChnState.AutomationID = auto.ID
                        wChnState.SaveState(wProject, Ch.ID)
                        auto.LockEventList()
                        ' The state joins the undo entry, and the control repaints, only when the
                        ' removal reports a change; the lane is unlocked in either case.
                        If (wProject.Edit.Automation.RemoveSelectedPoints(auto) = True) Then
                            wUndo.States.Add(wChnState)
                            If (UpdateView = True) Then Ch.TrackEventsCtrl.Redraw()
                        End If
                        auto.UnLockEventList()
                    End If
                Next
            End If
        Next
        If (CreateUndo = True) AndAlso (wUndo.States.Count > 0) Then
            wProject.Undo.AddUndo(wUndo)
        End If
    End Sub

    ''' <summary>
    ''' Collects the IDs of all selected clips across the project's audio channels. The list is
    ''' always replaced first, so it is empty, not Nothing, when the result is False.
    ''' </summary>
    Public Function ProjectHasSelectedAudioClips(ByRef wFoundClipsID As List(Of Long)) As Boolean
        wFoundClipsID = New List(Of Long)
        ProjectHasSelectedAudioClips = False
        For Each wChannel In wProject.AudioChannels
            For Each wEvent In wChannel.AudioEngineEvents.EventsList
                If wEvent.Selected = True Then
                    wFoundClipsID.Add(wEvent.ID)
                    ProjectHasSelectedAudioClips = True
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Returns True if any of the editor's audio channels has clips in its brush, and appends each
    ''' channel's matching IDs.
    ''' </summary>
    Public Function ProjectHasAudioClipsInsideBrush(ByVal IncludePartialClips As Boolean, ByRef wFoundClipsID As List(Of Long)) As Boolean
        wFoundClipsID = New List(Of Long)
        ProjectHasAudioClipsInsideBrush = False
        Dim wChannelClipsID As List(Of Long) = Nothing
        For Each Channel In Channels
            If Channel.IsAudioChannel = True Then
                ' wChannelClipsID is reassigned by each call, so it holds only the current
                ' channel's matches.
                Dim wState As Boolean = ChannelHasAudioClipsInsideBrush(Channel.ID, IncludePartialClips, wChannelClipsID)
                If wState = True Then wFoundClipsID.AddRange(wChannelClipsID)
                ProjectHasAudioClipsInsideBrush = ProjectHasAudioClipsInsideBrush Or wState
            End If
        Next
    End Function

    ''' <summary>
    ''' Works only in Brush mode, on an audio channel with a non-empty brush area and editable
    ''' events. Otherwise it returns False and leaves wFoundClipsID as Nothing.
    ''' </summary>
    Public Function ChannelHasAudioClipsInsideBrush(ByVal ChannelID As Long, ByVal IncludePartialClips As Boolean, ByRef wFoundClipsID As List(Of Long)) As Boolean
        ChannelHasAudioClipsInsideBrush = False
        wFoundClipsID = Nothing
        If (wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush) Then
            Dim wChn As ChannelData = GetChannelData(ChannelID)
            If (wChn.IsAudioChannel = True AndAlso wChn.TrackEventsCtrl.BrushArea.Empty = False AndAlso wChn.TrackEventsCtrl.EventsEditable = True) Then
                Dim wAudioChannel As Project.AudioChannel = Project.AudioChannel(wChn.ID)
                Dim wBrushSBeatN As Double = wChn.TrackEventsCtrl.BrushArea.StartBeatN
                Dim wBrushEBeatN As Double = wChn.TrackEventsCtrl.BrushArea.EndBeatN
                ' The brush may be dragged right to left, so its two ends are put in order first.
                If (wBrushSBeatN > wBrushEBeatN) Then GlobalDefinitions.Util.Swap(wBrushSBeatN, wBrushEBeatN)
                '
                For Each wWaveEvent In wAudioChannel.AudioEngineEvents.EventsList
                    Dim wEndBeatN As Double
                    Dim wBeatPos As Double = wWaveEvent.BeatPos
                    wEndBeatN = wWaveEvent.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0)
                    Dim StateOK As Boolean = False
                    ' Partial mode accepts any overlap: a brush from beat 4 to 8 catches a clip
                    ' from 6 to 10. Full mode needs the clip to lie inside, so 6 to 10 is rejected
                    ' and 5 to 7 accepted. A clip that only touches a brush end does not count as
                    ' partial.
                    If (IncludePartialClips = True) Then
                        If (wBeatPos < wBrushEBeatN And wEndBeatN > wBrushSBeatN) Then StateOK = True
                    Else
                        If (wBeatPos >= wBrushSBeatN And wEndBeatN <= wBrushEBeatN) Then StateOK = True
                    End If
                    ' The list is created on the first clip examined. A qualifying channel with at
                    ' least one clip therefore returns an empty list rather than Nothing, even
                    ' when no clip matches.
                    If (wFoundClipsID Is Nothing) Then wFoundClipsID = New List(Of Long)
                    If (StateOK = True) Then
                        wFoundClipsID.Add(wWaveEvent.ID)
                        ChannelHasAudioClipsInsideBrush = True
                    End If
                Next
            End If
        End If
    End Function


End Class
