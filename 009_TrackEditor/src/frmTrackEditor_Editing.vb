' Applies the track editor's edit commands to every channel: deleting, fading, gain, splitting and
' nudging events, plus reordering channels by dragging their controllers and drawing resize
' feedback. Each event command builds one UndoClass, snapshots a channel before changing it, locks
' that channel's event list around the edits done through wProject.Edit, unlocks it and refreshes
' the view. The undo record is pushed only when at least one state was collected. In brush mode,
' commands act on each channel's BrushArea beat range instead of the selected event IDs. Vertical
' move and resize share the ChannelCtrl_VerticalMove and ChannelCtrl_VerticalResizingInfo fields:
' the Begin handlers fill them, and the drawing and finish routines read them.
Imports GlobalDefinitions
Imports Project.ProjectClass
Imports TrackEditor.GFTrackEventsCtrlParentClass
Imports AudioEngine.ProtectedClass
Imports AudioEngine
Imports Project
Imports BriteRel
Imports System.Math

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

#Region "Private structures"
#End Region

#Region "Public Properties & Events"

#End Region

    ''' <summary>
    ''' A workMode of -1 means the editor's current wMode. Standard mode deletes the selected
    ''' automation points and the selected events of each channel. Any other mode removes the events
    ''' and the visible automation points inside each channel's brush area. Every change from all
    ''' channels goes into the single record UR.
    ''' </summary>
    Public Sub DeleteSelectedEvents(Optional workMode As Integer = -1)
        If workMode = -1 Then workMode = wMode
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "delete event(s)"
        Dim ResetBrushAreas As Boolean = False

        If workMode = TrackEditorModeENUM.Standard Then
            ' UR is handed over so that automation deletions can land in the same undo record as
            ' the event deletions below.
            pvDeleteSelectedAutomationPoints(False, True, UR)
        End If

        For Each Channel As ChannelData In Channels
            Dim Obj As AudioEngine.iEventsCommonFunctions = wProject.Channel(Channel.ID).EventsObj
            If workMode = TrackEditorModeENUM.Standard Then
                SelectedEventIDs = Obj.GetSelectedEventsIDs

                ' A channel with no selection, or whose events are not editable, is skipped. Its
                ' snapshot is then never taken.
                If SelectedEventIDs.Count > 0 And Channel.TrackEventsCtrl.EventsEditable Then
                    'delete audio events
                    Dim newState As New Project.UndoState.EventsCopy
                    ' The snapshot is taken before any removal so that undo restores the channel's
                    ' full event list. In standard mode it is recorded whenever the channel had a
                    ' selection, without checking the removal results.
                    newState.SaveState(wProject, Channel.ID)
                    UR.States.Add(newState)

                    ' Every RemoveEvent call runs while the list is locked, and the lock is
                    ' released before the view refresh.
                    Obj.LockEventList()
                    For Each ID As Long In SelectedEventIDs
                        wProject.Edit.Events.RemoveEvent(ID, Channel.ID)
                    Next
                    Obj.UnLockEventList()
                    ' The view is refreshed once for each channel that had deletions, not once
                    ' after the whole loop.
                    wProject.Edit.UpdateEventsView(Nothing, -1)
                End If
            Else
                ' A channel with an empty brush area is skipped completely, automation included.
                If Not Channel.TrackEventsCtrl.BrushArea.Empty Then
                    If Channel.TrackEventsCtrl.EventsEditable Then
                        'delete audio events
                        Dim newState As New Project.UndoState.EventsCopy
                        ' This snapshot is only kept, below, when the brush removal reports that
                        ' something changed.
                        newState.SaveState(wProject, Channel.ID)

                        Obj.LockEventList()
                        ' The removal covers the brush's start and end beats. ShuffleMode is
                        ' passed through, and the result tells whether anything was removed.
                        Dim ret As Boolean = wProject.Edit.Events.Brush_RemoveEvents(Channel.ID, Channel.TrackEventsCtrl.BrushArea.StartBeatN, Channel.TrackEventsCtrl.BrushArea.EndBeatN, ShuffleMode)
                        Obj.UnLockEventList()

                        If ret Then
                            UR.States.Add(newState)

                            ' The brush areas are reset after the last channel, so this
                            ' channel's automation and the later channels are still brushed.
                            If ShuffleMode Then ResetBrushAreas = True

                            wProject.Edit.UpdateEventsView(Nothing, -1)
                        End If
                    End If

                    ' Automation editability is checked on its own, so automation can be brushed
                    ' away even when the events are locked against editing.
                    If Channel.TrackEventsCtrl.AutomationEditable Then
                        Dim modified As Boolean = False
                        For Each automation As AudioEngine.AutomationClass In Channel.TrackEventsCtrl.Automation
                            ' Only visible automation lanes are touched. Each one gets its own
                            ' AutomationEvents state, with AutomationID set before SaveState.
                            If automation.Visible Then
                                Dim newState As New Project.UndoState.AutomationEvents
                                newState.AutomationID = automation.ID
                                newState.SaveState(wProject, Channel.ID)

                                automation.LockEventList()
                                Dim Retvalue As Boolean = wProject.Edit.Automation.Brush_RemoveEvents(automation, Channel.TrackEventsCtrl.BrushArea.StartBeatN, Channel.TrackEventsCtrl.BrushArea.EndBeatN)
                                automation.UnLockEventList()
                                If Retvalue Then
                                    modified = True
                                    UR.States.Add(newState)
                                End If
                            End If
                        Next
                        ' The channel control is redrawn once, after all of its lanes, and only if
                        ' some lane changed.
                        If modified Then
                            Channel.TrackEventsCtrl.Redraw()
                        End If
                    End If
                End If
            End If
        Next
        ' A successful shuffle removal on any channel clears the brush area on every channel by
        ' setting both beat bounds to 0.
        If ResetBrushAreas Then
            'reset brush area
            For Each ChData As ChannelData In Channels
                ChData.TrackEventsCtrl.BrushArea.StartBeatN = 0
                ChData.TrackEventsCtrl.BrushArea.EndBeatN = 0
                ChData.TrackEventsCtrl.Redraw()
            Next
        End If
        ' With nothing changed, no undo entry is pushed, no VST data is scanned and no selection
        ' event is raised.
        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
            wProject.Undo.ScanAndFillVstData()
            RaiseEvent Editor_SelectionChanged()
        End If
    End Sub

    ''' <summary>
    ''' Sets the fade-in or fade-out of each selected event on audio channels, using the playback
    ''' cursor position. A channel's snapshot joins UR on the first event whose setter returns True.
    ''' A channel whose setters all return False adds nothing to UR.
    ''' </summary>
    Private Sub pvSetSelectedEventsFadeByCursor(FadeIn As Boolean)
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "set fade in"
        If Not FadeIn Then UR.Title = "set fade out"

        For Each Channel As ChannelData In Channels
            ' Channels that are not audio channels have no AudioChannel to work on and are
            ' skipped.
            If Not Channel.IsAudioChannel Then Continue For
            Dim Track As Project.AudioChannel = Channel.AudioChannel

            SelectedEventIDs = Track.AudioEngineEvents.GetSelectedEventsIDs

            Dim EventsChanged As Boolean = False
            If SelectedEventIDs.Count > 0 Then
                Dim newState As New Project.UndoState.EventsCopy
                newState.SaveState(wProject, Channel.ID)
                Track.AudioEngineEvents.LockEventList()
                For Each ID As Long In SelectedEventIDs
                    Dim Ret As Boolean = False
                    If FadeIn Then
                        Ret = wProject.Edit.Events.SetFadeIn_ByCursorPos(ID, Me.PlaybackCursor.Position, Channel.ID)
                    Else
                        Ret = wProject.Edit.Events.SetFadeOut_ByCursorPos(ID, Me.PlaybackCursor.Position, Channel.ID)
                    End If
                    If Ret Then
                        If Not EventsChanged Then
                            EventsChanged = True
                            UR.States.Add(newState)
                        End If
                    End If
                Next
                Track.AudioEngineEvents.UnLockEventList()
                ' The channel is refreshed whenever it had a selection, even if no fade actually
                ' changed.
                UpdateChannelEvents(Channel.ID)
            End If
        Next

        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
        End If
    End Sub

    ''' <summary>
    ''' Sets the same absolute gain on every selected event of every audio channel. SetEventGain's
    ''' result is not checked, so any channel with a selection contributes its snapshot.
    ''' </summary>
    Public Sub pvSetSelectedEventsGain(Gain As Double)
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "set event(s) gain"

        For Each Channel As ChannelData In Channels
            If Not Channel.IsAudioChannel Then Continue For
            Dim Track As Project.AudioChannel = Channel.AudioChannel

            SelectedEventIDs = Track.AudioEngineEvents.GetSelectedEventsIDs

            Dim EventsChanged As Boolean = False
            If SelectedEventIDs.Count > 0 Then
                Dim newState As New Project.UndoState.EventsCopy
                newState.SaveState(wProject, Channel.ID)
                Track.AudioEngineEvents.LockEventList()
                For Each ID As Long In SelectedEventIDs
                    wProject.Edit.Events.SetEventGain(ID, Gain, Channel.ID)
                    ' The flag makes sure the channel's snapshot is added only once, however many
                    ' events it has.
                    If Not EventsChanged Then
                        EventsChanged = True
                        UR.States.Add(newState)
                    End If
                Next
                Track.AudioEngineEvents.UnLockEventList()
                UpdateChannelEvents(Channel.ID)
            End If
        Next

        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
        End If
    End Sub

    ''' <summary>
    ''' Clears a fade by setting its length to 0 on every selected audio event. Any channel with a
    ''' selection is recorded for undo, whether or not the event had a fade.
    ''' </summary>
    Private Sub pvClearSelectedEventsFade(FadeIn As Boolean)
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "clear fade in"
        If Not FadeIn Then UR.Title = "clear fade out"

        For Each Channel As ChannelData In Channels
            If Not Channel.IsAudioChannel Then Continue For
            Dim Track As Project.AudioChannel = Channel.AudioChannel

            SelectedEventIDs = Track.AudioEngineEvents.GetSelectedEventsIDs

            Dim EventsChanged As Boolean = False
            If SelectedEventIDs.Count > 0 Then
                Dim newState As New Project.UndoState.EventsCopy
                newState.SaveState(wProject, Channel.ID)
                Track.AudioEngineEvents.LockEventList()
                For Each ID As Long In SelectedEventIDs
                    Dim Ret As Boolean = False
                    If FadeIn Then
                        wProject.Edit.Events.SetFadeIn(ID, 0, Channel.ID)
                    Else
                        wProject.Edit.Events.SetFadeOut(ID, 0, Channel.ID)
                    End If
                    If Not EventsChanged Then
                        EventsChanged = True
                        UR.States.Add(newState)
                    End If
                Next
                Track.AudioEngineEvents.UnLockEventList()
                UpdateChannelEvents(Channel.ID)
            End If
        Next

        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
        End If
    End Sub

    ''' <summary>
    ''' Applies a gain offset. In standard mode, each selected event gets its stored initial gain
    ''' plus NewGain, so repeated calls with the same ClipsInitialGain list never compound. For
    ''' example, initial -3 with NewGain 2 gives -1, and a later call with NewGain 4 gives 1, not 3.
    ''' SaveUndo False skips pushing the undo. The return value still reports whether any channel
    ''' was affected.
    ''' </summary>
    Public Function ChangeEventsGain(NewGain As Double, SaveUndo As Boolean, ClipsInitialGain As List(Of Project.SelectedClipsGain)) As Boolean
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "change event(s) gain"

        If wMode = TrackEditorModeENUM.Brush Then
            For Each Channel As ChannelData In Channels
                If Not Channel.TrackEventsCtrl.BrushArea.Empty Then
                    If Channel.TrackEventsCtrl.EventsEditable = False Then Continue For
                    Dim events As AudioEngine.iEventsCommonFunctions = wProject.Channel(Channel.ID).EventsObj
                    ' In brush mode the list is locked before the snapshot is taken, while the
                    ' standard branch snapshots first and then locks.
                    events.LockEventList()
                    Dim newState As New Project.UndoState.EventsCopy
                    newState.SaveState(wProject, Channel.ID)
                    ' 8 / ViewPixelsPerBeat is 8 screen pixels expressed in beats at the current
                    ' zoom. For example, 40 pixels per beat gives 0.2 beats.
                    If wProject.Edit.Events.Brush_SetEventsGain(Channel.ID, Channel.TrackEventsCtrl.BrushArea.StartBeatN, Channel.TrackEventsCtrl.BrushArea.EndBeatN, 8 / ViewPixelsPerBeat, NewGain, ClipsInitialGain) Then
                        UR.States.Add(newState)
                    End If
                    events.UnLockEventList()
                    UpdateChannelEvents(Channel.ID)
                End If
            Next
        Else
            'check if something changed, - then save undo state
            For Each Channel As ChannelData In Channels
                Dim Obj As AudioEngine.iEventsCommonFunctions = wProject.Channel(Channel.ID).EventsObj
                SelectedEventIDs = Obj.GetSelectedEventsIDs
                Dim EventsChanged As Boolean = False
                If SelectedEventIDs.Count > 0 Then
                    Dim newState As New Project.UndoState.EventsCopy
                    newState.SaveState(wProject, Channel.ID)
                    ' The standard branch records the snapshot for every channel with a selection,
                    ' before any gain is applied.
                    UR.States.Add(newState)

                    Obj.LockEventList()
                    For Each ID As Long In SelectedEventIDs
                        ' The initial gain is looked up by both event ID and channel ID, because
                        ' event IDs are handled per channel here.
                        Dim iGain As Double = Global.Project.SelectedClipsGain.GetInitialGain(ClipsInitialGain, ID, Channel.ID)

                        wProject.Edit.Events.SetEventGain(ID, iGain + NewGain, Channel.ID)
                    Next
                    Obj.UnLockEventList()
                    UpdateChannelEvents(Channel.ID)
                End If
            Next
        End If

        ' States may have been collected even when SaveUndo is False. In that case they are
        ' dropped, but the function still returns True.
        If UR.States.Count > 0 And SaveUndo Then
            wProject.Undo.AddUndo(UR)
        End If

        Return UR.States.Count > 0
    End Function

    ''' <summary>
    ''' Splits events. In brush mode, each editable channel's brush range is passed to
    ''' Brush_SplitEvents. Otherwise each selected event is split at the playback cursor, and a
    ''' channel is recorded on its first successful split.
    ''' </summary>
    Private Sub pvSplitSelectedEvents()
        Dim SelectedEventIDs As New List(Of Long)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "split event(s)"

        If wMode = TrackEditorModeENUM.Brush Then
            For Each Channel As ChannelData In Channels
                If Not Channel.TrackEventsCtrl.BrushArea.Empty Then
                    If Channel.TrackEventsCtrl.EventsEditable = False Then Continue For
                    Dim events As AudioEngine.iEventsCommonFunctions = wProject.Channel(Channel.ID).EventsObj
                    events.LockEventList()
                    Dim newState As New Project.UndoState.EventsCopy
                    newState.SaveState(wProject, Channel.ID)
                    If wProject.Edit.Events.Brush_SplitEvents(Channel.ID, Channel.TrackEventsCtrl.BrushArea.StartBeatN, Channel.TrackEventsCtrl.BrushArea.EndBeatN) Then
                        UR.States.Add(newState)
                    End If
                    events.UnLockEventList()
                    UpdateChannelEvents(Channel.ID)
                End If
            Next
        Else
            'check if something changed, - then save undo state
            For Each Channel As ChannelData In Channels
                Dim Obj As AudioEngine.iEventsCommonFunctions = wProject.Channel(Channel.ID).EventsObj
                SelectedEventIDs = Obj.GetSelectedEventsIDs
                Dim EventsChanged As Boolean = False
                If SelectedEventIDs.Count > 0 Then
                    Dim newState As New Project.UndoState.EventsCopy
                    newState.SaveState(wProject, Channel.ID)

                    Obj.LockEventList()
                    For Each ID As Long In SelectedEventIDs
                        If wProject.Edit.Events.SplitEvent(ID, Me.PlaybackCursor.Position, Channel.ID) Then
                            If Not EventsChanged Then
                                EventsChanged = True
                                UR.States.Add(newState)
                            End If
                        End If
                    Next
                    Obj.UnLockEventList()
                    UpdateChannelEvents(Channel.ID)
                End If
            Next
        End If

        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
            ' VST data is rescanned only after an undo entry was pushed, matching what
            ' DeleteSelectedEvents does after its own edits.
            wProject.Undo.ScanAndFillVstData()
        End If
    End Sub

    ''' <summary>
    ''' Searches only audio channels marked as music channels. It stops at the first control whose
    ''' SelectEvent returns True, so an event ID is only (de)selected on one channel.
    ''' </summary>
    Public Sub MusicTab_SelectEvent(EventID As Long, Selected As Boolean)
        For Each CH As ChannelData In Channels
            If Not CH.IsAudioChannel Then Continue For
            If Not CH.AudioChannel.IsMusicChannel Then Continue For
            If CH.TrackEventsCtrl.SelectEvent(EventID, Selected) Then Exit For
        Next
    End Sub


    Private Sub wProject_ClearEventSelection(ByVal Sender As Object) Handles wProject.ClearEventSelection
        evClearSelection()
    End Sub

    ''' <summary>
    ''' Area is ByRef. If no channel has this ID, the caller's value is left as it was.
    ''' </summary>
    Private Sub wProject_RequestBrushArea(ChannelID As Long, ByRef Area As Project.Defs.BrushAreaStruct) Handles wProject.RequestBrushArea
        For Each CH As ChannelData In Channels
            If CH.ID = ChannelID Then
                Area = CH.TrackEventsCtrl.BrushArea
                Exit For
            End If
        Next
    End Sub

    Private Sub util_SetTracksHighlight(HighlightSelected As Boolean)
        For Each CH As ChannelData In Channels
            'check if need to activate/deactivate highlight mode
            CH.TrackEventsCtrl.Highlight_Selected = HighlightSelected
        Next
    End Sub

    ''' <summary>
    ''' The flag is set on both the events control and its automation editor, so a drag copies or
    ''' moves the same way in either. Changing the cursor is optional and updates the container and
    ''' all three default controls together.
    ''' </summary>
    Private Sub util_SetTracksCopyMode(CopyMode As Boolean, ChangeCursor As Boolean)
        For Each Channel As ChannelData In Channels
            Channel.TrackEventsCtrl.Move_CopyMode = CopyMode
            Channel.TrackEventsCtrl.AutomationEditor.Move_CopyMode = CopyMode
        Next
        If ChangeCursor Then
            Dim NewCursor As Cursor
            If CopyMode Then
                NewCursor = frmTrackEditor.ArrowCopyCursor
            Else
                NewCursor = Cursors.Default
            End If
            GfControlContainer1.Cursor = NewCursor
            GFAudioTrackEventsCtrl.DefaultCursor = NewCursor
            GFMidiTrackEventsCtrl.DefaultCursor = NewCursor
            GFWaveformCtrl.DefaultCursor = NewCursor
        End If
    End Sub

    ''' <summary>
    ''' While a move drag is in progress, this polls the Ctrl key. Copy mode is toggled only when
    ''' Ctrl's state differs from the first track's flag. That comparison relies on
    ''' util_SetTracksCopyMode keeping every track's flag the same.
    ''' </summary>
    Private Sub Move_CheckKeysTimer_Tick(sender As Object, e As System.EventArgs) Handles Move_CheckKeysTimer.Tick
        If Me.MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents Then
            If MoveStarted Then
                Dim cpKeyPressed As Boolean = GlobalDefinitions.Util.IsCtrlKeyPressed
                'check if ctrl-key state is changed
                If util_GetFirstTrack_CopyMode() <> cpKeyPressed Then
                    'change copy mode
                    util_SetTracksCopyMode(cpKeyPressed, True)
                End If
                ' A call with sender Nothing updates copy mode without refreshing the events view.
                If sender IsNot Nothing Then wProject.Edit.UpdateEventsView(Nothing, -1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first channel's flag. With no channels the loop body never runs, and the
    ''' function returns the Boolean default, False.
    ''' </summary>
    Private Function util_GetFirstTrack_CopyMode() As Boolean
        For Each Channel As ChannelData In Channels
            Return Channel.TrackEventsCtrl.Move_CopyMode
        Next
    End Function

    ''' <summary>
    ''' Matches by object identity against each channel's controller, and returns -1 when no channel
    ''' owns it.
    ''' </summary>
    Private Function GetControllerChannelID(ByVal Controller As Object) As Long
        For Each Channel As ChannelData In Channels
            If Channel.Controller Is Controller Then Return Channel.ID
        Next
        Return -1
    End Function

#Region "Vertical Move Controller"
    ''' <summary>
    ''' State for dragging a channel controller up or down. PrevCursorY holds a screen Y taken from
    ''' Cursor.Position.
    ''' </summary>
    Private Structure ChannelCtrl_VerticalMove_STRUCT
        Dim Moving As Boolean
        Dim ChannelID As Long
        Dim PrevCursorY As Integer
    End Structure
    ''' <summary>
    ''' The channel ID is found by identity. It stays -1 if the sender is not a known controller.
    ''' </summary>
    Private Sub Handler_BeginVerticalMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Find controller ChannelID
        ChannelCtrl_VerticalMove.ChannelID = GetControllerChannelID(sender)
        ChannelCtrl_VerticalMove.Moving = True
        ChannelCtrl_VerticalMove.PrevCursorY = Cursor.Position.Y
        Me.GfControlContainer1.Cursor = Cursors.NoMoveVert
    End Sub
    ''' <summary>
    ''' The pen and brush are Static, so they are created once on first use and reused on every
    ''' paint. The method draws an 8-pixel, DPI-scaled band across the container's width at the top
    ''' of the controller under PrevCursorY, to mark the drop position.
    ''' </summary>
    Private Sub DrawCtrlVerticalMoveBox(ByVal e As Graphics)
        Static BorderPen As Pen
        Static FillBrush As SolidBrush
        If Not ChannelCtrl_VerticalMove.Moving Then Exit Sub
        If BorderPen Is Nothing Then BorderPen = New Pen(Color.DarkSlateBlue, BriteRel.DPI.ScaleY(2))
        If FillBrush Is Nothing Then FillBrush = New SolidBrush(Color.FromArgb(100, Color.DodgerBlue))

        For Each Channel As ChannelData In Channels
            Dim textRect As System.Drawing.Rectangle = CType(Channel.Controller, BriteRel.iChannelController).ControllerRect
            Dim rect As System.Drawing.Rectangle = textRect
            ' Testing at textRect.Left keeps X inside the rectangle, so only the Y range decides
            ' the match.
            If rect.Contains(textRect.Left, ChannelCtrl_VerticalMove.PrevCursorY) Then
                Dim Drect As Rectangle
                Drect.X = 0
                Drect.Y = textRect.Y - 1
                Drect.Height = DPI.ScaleY(8)
                Drect.Width = GfControlContainer1.ClientRectangle.Width
                e.ResetClip()
                e.FillRectangle(FillBrush, Drect)
                e.DrawRectangle(BorderPen, Drect)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' The target is the first channel whose controller rectangle contains PrevCursorY. NewID 0
    ''' means no controller was hit, and nothing moves.
    ''' </summary>
    Private Sub pvFinishMoveChannelVertical()
        Dim ID As Long = ChannelCtrl_VerticalMove.ChannelID
        Dim NewID As Long = 0
        For Each Channel As ChannelData In Channels
            Dim textRect As System.Drawing.Rectangle = CType(Channel.Controller, BriteRel.iChannelController).ControllerRect
            Dim rect As System.Drawing.Rectangle = textRect
            If rect.Contains(textRect.Left, ChannelCtrl_VerticalMove.PrevCursorY) Then
                NewID = Channel.ID
                Exit For
            End If
        Next
        If NewID = 0 Then Exit Sub
        ' The move distance is the difference in channel order positions. A positive Dif moves the
        ' channel toward later positions, and Dif 0 means it was dropped on itself.
        Dim Dif As Integer = Project.ChannelOrder(NewID) - Project.ChannelOrder(ID)
        If Dif = 0 Then Exit Sub

        Me.Project.FileChanged = True

        ' All selected channels are shifted by Dif, not only the dragged channel.
        Util_MoveSelectedChannels(Dif)

        Me.Project.RaiseEvent_UpdateTracksView(Me)
        Me.Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    ''' <summary>
    ''' Shifts every selected channel by AddOrder positions inside a copy of ChannelsOrder, then
    ''' writes the copy back.
    ''' </summary>
    Public Sub Util_MoveSelectedChannels(AddOrder As Integer)
        'resort tracks array
        If Project.ChannelsOrder.Count = 0 Then Exit Sub
        If AddOrder = 0 Then Exit Sub
        Dim LatestOrder(0 To Project.ChannelsOrder.Count - 1) As Long
        Project.ChannelsOrder.CopyTo(LatestOrder)
        Dim ChannelIndex, i As Integer
        Dim ChannelID As Long
        Dim Selected As Boolean
        ' Parse sets the scan direction. Moving toward later positions (AddOrder > 0) scans from
        ' the last index down with Parse -1. Moving earlier scans from index 0 up with Parse 1, so
        ' channels already moved are never revisited.
        Dim Parse As Integer = -1
        Dim ChangeIndex As Integer = 0
        Dim LastIndex As Integer = LatestOrder.Count - 1
        If AddOrder < 0 Then
            ChangeIndex = LastIndex
            LastIndex = 0
            Parse = 1
        End If
        For ChannelIndex = LastIndex To ChangeIndex Step Parse
            ChannelID = LatestOrder(ChannelIndex)
            Selected = Project.ChannelInfo(ChannelID).Selected
            If Selected Then
                ' NewIndex is the last index where a swap happens. For example, with 5 channels, a
                ' selected channel at index 1 and AddOrder 2, NewIndex is 2. Swaps 1↔2 and 2↔3
                ' leave the channel at index 3.
                Dim NewIndex As Integer = ChannelIndex + AddOrder + Parse
                If AddOrder < 0 Then
                    ' Clamping to 1 lets the last swap reach index 0. Clamping to LastIndex - 1 (n
                    ' - 2) lets the channel reach the last index without indexing past the array.
                    If NewIndex < 1 Then NewIndex = 1
                Else
                    If NewIndex > LastIndex - 1 Then NewIndex = LastIndex - 1
                End If

                ' Each step swaps the channel with its neighbor in the move direction. For
                ' AddOrder -2 at index 3, NewIndex is 2, and swaps 3↔2 and 2↔1 leave the channel
                ' at index 1.
                For i = ChannelIndex To NewIndex Step Parse * -1
                    ' The channel stops when its neighbor is also selected, so selected channels
                    ' keep their relative order and stack against each other instead of passing
                    ' through.
                    If Project.ChannelInfo(LatestOrder(i)).Selected AndAlso
                        Project.ChannelInfo(LatestOrder(i - 1 * Parse)).Selected Then
                        Exit For
                    End If
                    Dim tmp As Long = LatestOrder(i)
                    LatestOrder(i) = LatestOrder(i - 1 * Parse)
                    LatestOrder(i - 1 * Parse) = tmp
                Next
            End If
        Next
        Project.ChannelsOrder.Clear()
        Project.ChannelsOrder.AddRange(LatestOrder)
    End Sub
#End Region

#Region "Vertical Resize Controllers"
    ''' <summary>
    ''' State for a controller resize drag. StartY is the screen Y where the drag began, and Sender
    ''' is the controller being resized.
    ''' </summary>
    Private Structure ChannelCtrl_VerticalResize_STRUCT
        Dim Resizing As Boolean
        Dim Sender As Object
        Dim ChannelID As Integer
        Dim StartY As Integer
        Dim PrevCursorY As Integer
    End Structure
    Private Sub Handler_BeginVerticalResize(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ChannelCtrl_VerticalResizingInfo.StartY = Cursor.Position.Y
        ChannelCtrl_VerticalResizingInfo.PrevCursorY = Cursor.Position.Y
        ChannelCtrl_VerticalResizingInfo.Sender = sender
        ChannelCtrl_VerticalResizingInfo.Resizing = True
        ChannelCtrl_VerticalResizingInfo.ChannelID = GetControllerChannelID(sender)
    End Sub
    ''' <summary>
    ''' The preview height is the controller's height plus the vertical cursor travel since StartY,
    ''' never below MinimumHeight. For example, with height 60 and StartY 500, a cursor at 530 gives
    ''' 90, and a cursor at 440 gives 0, which is raised to MinimumHeight.
    ''' </summary>
    Private Sub DrawCtrlVerticalResizeBox(ByVal e As Graphics)
        Static FillBrush As SolidBrush
        If ChannelCtrl_VerticalResizingInfo.Resizing = False Then Exit Sub
        ' The stored sender is used as an iChannelController to read its rectangle and minimum
        ' height.
        Dim DictatorSender As BriteRel.iChannelController = ChannelCtrl_VerticalResizingInfo.Sender
        Dim rect As System.Drawing.Rectangle = DictatorSender.ControllerRect
        Dim MinHeight As Integer = DictatorSender.MinimumHeight
        rect.Height += Cursor.Position.Y - ChannelCtrl_VerticalResizingInfo.StartY
        If rect.Height < MinHeight Then rect.Height = MinHeight
        ' The width stretches from the controller's left edge to the container's right edge.
        rect.Width = GfControlContainer1.Width - rect.Left

        e.ResetClip()
        If FillBrush Is Nothing Then FillBrush = New SolidBrush(Color.FromArgb(100, Color.DodgerBlue))
        e.FillRectangle(FillBrush, rect)
        e.DrawRectangle(Pens.DarkSlateBlue, rect)
    End Sub
#End Region

    ''' <summary>
    ''' Nudges the selected clips of each audio channel left or right. Every channel is snapshotted,
    ''' but a snapshot is kept only when the move call returns True. The view is refreshed once,
    ''' after all channels.
    ''' </summary>
    Public Sub MoveNexto_Events(MoveLeft As Boolean)
        Dim UR As New Project.UndoClass
        UR.ChannelID = 0
        UR.UndoType = BriteRel.UndoStateTypeENUM.Events
        UR.Title = "move event(s)"

        For Each Track As Project.AudioChannel In wProject.AudioChannels
            Dim newState As New Project.UndoState.EventsCopy
            newState.SaveState(wProject, Track.ID)
            Dim Ret As Boolean = False
            If MoveLeft Then
                Ret = wProject.Edit.Events.Move_SelectedClips_Left(Track.ID)
            Else
                Ret = wProject.Edit.Events.Move_SelectedClips_Right(Track.ID)
            End If
            If Ret Then
                UR.States.Add(newState)
            End If
        Next

        If UR.States.Count > 0 Then
            wProject.Undo.AddUndo(UR)
            wProject.Edit.UpdateEventsView(Nothing, -1)
        End If
    End Sub

#Region "PlaybackCursor"
#End Region

#Region "Stop"
    ''' <summary>
    ''' Starting playback resets PrevTempoMap to 0.
    ''' </summary>
    Private Sub wProject_evStartPlayback(Cursor As Project.PlaybackCursor) Handles wProject.evStartPlayback
        PrevTempoMap = 0
    End Sub
#End Region

End Class
