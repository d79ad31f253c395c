' Turns mouse drags over the track editor into live edits: the current handling mode decides
' whether a drag moves automation points, sets audio fades, paints a brush range, rubber-bands a
' selection, or moves or resizes events. Every drag offset is measured from the mouse-down
' position and also counts any scrolling since then, so auto-scroll during a drag keeps the offset
' right. The offsets are pushed into each channel's track events control, which previews the edit
' until release. The vertical move helpers turn a cursor track into a distance in input audio
' tracks and hand the selected wave events to the target tracks' controls to draw. Mouse-up
' handling first ends middle-button scrolling, channel height resizing or channel reordering, and
' only otherwise passes the event on.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Imports RendererTracks.DisplaysData

Imports Project.ProjectInterfaces

Imports Project

Imports GlobalDefinitions
Imports GlobalDefinitions.Util

Imports TrackEditor.ChannelCtrl

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements iTrackEditorForm


#Region "Mouse Move"

    ''' <summary>
    ''' Called for each mouse move; the mode and the MouseDown fields it reads must already be set
    ''' by the mouse-down handling.
    ''' </summary>
    Private Sub EvHandling_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean)
        ' Any active drag auto-scrolls the view when the cursor leaves the events area, which is
        ' why the offsets below add the scroll change.
        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then
            pvScrollIfOutsideBounds(e)
        End If
        Select Case MouseHandlingMode
            Case MouseHandlingMode_Enum.AutomationMovePoints
                ' Horizontal offset in pixels, including scrolling: a 40 px move while the view
                ' scrolled 2 beats at 20 px per beat gives 40 + 40 = 80.
                Dim difX As Double = (e.X - MouseDownX) + (ViewBeatPos - MouseDownBeatPos) * ViewPixelsPerBeat
                Dim difY As Integer = (e.Y - MouseDownY)

                ' Nothing moves until the pointer has left a small dead zone, so a plain click
                ' doesn't shift points.
                If Not MoveStarted AndAlso (Math.Abs(difX) > MoveTolerancePixels Or Math.Abs(difY) > MoveTolerancePixels) Then
                    MoveStarted = True
                End If
                If MoveStarted Then
                    If difX <> PrevDifX Or difY <> PrevDifY Then
                        Dim multiplier As Double = 1
                        ' Holding Ctrl gives a finer vertical step by dividing each pixel change
                        ' by 3.
                        If Util.IsCtrlKeyPressed Then multiplier = 3

                        ' Only the change since the previous move is used, so PrevDifY must be
                        ' kept in step below; with Ctrl, going from difY 0 to 6 subtracts 2.
                        Dim yy As Double = ((difY - PrevDifY)) / multiplier

                        ' Subtracted because screen Y grows downward, so dragging up raises the
                        ' accumulated value.
                        MoveAutomation_PrevValue = MoveAutomation_PrevValue - yy

                        For Each xData As ChannelData In Channels
                            If xData.TrackEventsCtrl.AutomationEditable And xData.TrackEventsCtrl.AutomationVisible Then
                                ' The same offsets go to every editable, visible automation lane,
                                ' which applies them while redrawing.
                                xData.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = MoveAutomation_PrevValue * MoveAutomation_Factor
                                xData.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = difX / ViewPixelsPerBeat
                                xData.TrackEventsCtrl.AutomationEditor.MoveVertical_CaptionPointID = MoveAutomation_ClickedPointID
                                xData.TrackEventsCtrl.Redraw()
                            End If
                        Next
                        PrevDifX = difX
                        PrevDifY = difY
                    End If
                End If


            Case MouseHandlingMode_Enum.SetFadeIn, MouseHandlingMode_Enum.SetFadeOut
                If PrevMouseX <> e.X Then
                    ' Here the offset is computed in beats directly: pixel change divided by
                    ' pixels per beat, plus the scrolled beats.
                    Dim difX As Double = (e.X - MouseDownX) / ViewPixelsPerBeat + (ViewBeatPos - MouseDownBeatPos)
                    For Each xData As ChannelData In Channels
                        If xData.IsAudioChannel Then
                            If MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn Then
                                xData.TrackEventsCtrl.FadeIn_AddBeats = difX
                            Else
                                ' The fade-out offset is negated, so dragging left gives a
                                ' positive value.
                                xData.TrackEventsCtrl.FadeOut_AddBeats = -difX
                            End If
                            xData.TrackEventsCtrl.UpdateEvents()
                            xData.TrackEventsCtrl.Redraw()
                        End If
                    Next
                    PrevDifX = difX
                    PrevMouseX = e.X
                End If

            Case MouseHandlingMode_Enum.Brush

                ' The start beat comes from the mouse-down position and view, the end from the
                ' current ones; with EventsStartX 100, 20 px per beat, a press at 300 with view at
                ' beat 4 gives 14, and a cursor at 200 gives 9.
                Dim SelStartBeatN As Double = (MouseDownX - EventsStartX) / ViewPixelsPerBeat + MouseDownBeatPos
                Dim SelEndBeatN As Double = (e.X - EventsStartX) / ViewPixelsPerBeat + ViewBeatPos
                ' A leftward drag is swapped into an ordered range (9 to 14 in the example), and
                ' the start can't go before beat 0.
                If SelStartBeatN > SelEndBeatN Then Swap(SelStartBeatN, SelEndBeatN)
                If SelStartBeatN < 0 Then SelStartBeatN = 0

                If Brush_SelectAllTracks Then
                    For Each xdata As ChannelData In Channels
                        xdata.TrackEventsCtrl.BrushArea.StartBeatN = SelStartBeatN
                        xdata.TrackEventsCtrl.BrushArea.EndBeatN = SelEndBeatN
                        xdata.TrackEventsCtrl.Redraw()
                    Next
                Else

                    ' Finds the track whose row is under the cursor height; if none is, the range
                    ' covers only the start track.
                    Dim EndData As ChannelData = Nothing
                    For Each xdata As ChannelData In Channels
                        With xdata.TrackEventsCtrl
                            If .Rect.Contains(.Rect.X, e.Y) Then
                                EndData = xdata
                                Exit For
                            End If
                        End With
                    Next
                    Dim StartTrackID As Long = MouseDownStartTrackID
                    Dim EndTrackID As Long = MouseDownStartTrackID
                    If EndData IsNot Nothing Then EndTrackID = EndData.ID
                    Dim TotList As New List(Of Long)
                    Dim AfterList As Boolean = False
                    ' Collects every channel from whichever of the two IDs comes first in display
                    ' order through the other, inclusive; for order 7, 3, 9, 5 with start 9 and
                    ' end 3 the list is 3, 9. The end ID is added by the AfterList branch before
                    ' the loop exits on it.
                    For i As Integer = 0 To wProject.ChannelsOrder.Count - 1
                        If AfterList Then
                            TotList.Add(wProject.ChannelsOrder(i))
                        End If
                        If wProject.ChannelsOrder(i) = StartTrackID OrElse wProject.ChannelsOrder(i) = EndTrackID Then
                            If AfterList Then
                                Exit For
                            Else
                                TotList.Add(wProject.ChannelsOrder(i))
                                If StartTrackID = EndTrackID Then Exit For
                                AfterList = True
                            End If
                        End If
                    Next

                    ' Tracks outside the range have their brush area cleared, so shrinking the
                    ' drag back removes the range from them.
                    For Each xdata As ChannelData In Channels
                        If TotList.Contains(xdata.ID) Then
                            xdata.TrackEventsCtrl.BrushArea.StartBeatN = SelStartBeatN
                            xdata.TrackEventsCtrl.BrushArea.EndBeatN = SelEndBeatN
                        Else
                            xdata.TrackEventsCtrl.BrushArea.Clear()
                        End If
                        xdata.TrackEventsCtrl.Redraw()
                    Next
                End If


            Case MouseHandlingMode_Enum.SelectionBox
                ' The rubber-band box only needs a repaint; the method returns with Cancel set,
                ' skipping everything after the Select.
                InvalidateAllEventsView()
                Cancel = True
                Exit Sub

            Case MouseHandlingMode_Enum.MoveEvents, MouseHandlingMode_Enum.ResizeLeft, MouseHandlingMode_Enum.ResizeRight

                Dim difX As Double = (e.X - MouseDownX) + (ViewBeatPos - MouseDownBeatPos) * ViewPixelsPerBeat
                Dim difY As Integer = (e.Y - MouseDownY)

                ' The block below runs once per drag, on the first move past the dead zone, and
                ' sets up the state the later moves use.
                If Not MoveStarted AndAlso (Math.Abs(difX) > MoveTolerancePixels Or Math.Abs(difY) > MoveTolerancePixels) Then
                    MoveStarted = True

                    RaiseEvent StartClipMovement(AlignXValue)

                    ' A move picks its axis once from the larger of the two offsets, e.g. 10 px
                    ' across and 4 px down is horizontal; a resize is always horizontal.
                    If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents Then
                        If Math.Abs(difX) > Math.Abs(difY) Then
                            MoveEventsVertically = False
                        Else
                            MoveEventsVertically = True
                        End If
                    Else
                        MoveEventsVertically = False
                    End If


                    ' Dragging an unselected event, or any event in shuffle mode, replaces the
                    ' selection with just that event. In a vertical move only the channels
                    ' matching the vertical work mode are cleared.
                    If Not wProject.Util.IsEventSelected(MoveClickedEventID) OrElse ShuffleMode Then
                        For Each xData As ChannelData In Channels
                            If MoveEventsVertically Then
                                If xData.IsAudioChannel And VerticalMoveMode = WorkMode_Enum.Audio Then
                                    xData.TrackEventsCtrl.ClearSelection()
                                ElseIf Not xData.IsAudioChannel And VerticalMoveMode = WorkMode_Enum.Midi Then
                                    xData.TrackEventsCtrl.ClearSelection()
                                End If
                            Else
                                xData.TrackEventsCtrl.ClearSelection()
                            End If
                        Next

                        Dim xev As Object = wProject.Util.FindEvent(MoveClickedEventID, 0, False)
                        If TypeOf xev Is AudioEngine.WaveEventClass Then
                            CType(xev, AudioEngine.WaveEventClass).Selected = True
                        ElseIf TypeOf xev Is AudioEngine.MidiEvent Then
                            CType(xev, AudioEngine.MidiEvent).Selected = True
                        End If

                        UpdateAllChannelsEvents(False)
                    End If

                    Move_CheckKeysTimer.Enabled = True
                    ' Ticked once right away so the key state is checked before the first timer
                    ' interval.
                    Move_CheckKeysTimer_Tick(Nothing, Nothing)

                    util_SetTracksHighlight(True)

                    If Not MoveEventsVertically Then
                        ' Clip-edge snapping needs the dragged event's source X; without it no
                        ' borders are gathered and a beep signals that snapping is off.
                        If AlignToClipsData.SrcEventX <> Integer.MinValue Then
                            Dim ClipBorders As New List(Of GFTrackEventsCtrlParentClass.EventXClass)
                            For Each xData As ChannelData In Channels
                                ClipBorders.AddRange(xData.TrackEventsCtrl.GetEventsBordersList())
                            Next
                            AlignToClipsData.ClipsBordersX = ClipBorders
                        Else
                            AlignToClipsData.ClipsBordersX = Nothing
                            Beep()
                        End If
                        pvUtil_CreateZoneAutoPoints_ForAllChannels()
                        pvUtil_SelectAutoPoints_InsideMidiZones()
                    End If
                End If

                If Not MoveEventsVertically Then

                    ' The pixel offset is kept for the snap tests, while difX becomes the offset
                    ' in beats.
                    Dim difXX As Integer = difX
                    difX = difX / ViewPixelsPerBeat


                    Dim FoundAlign As Boolean = False
                    ' Reset every move so a border index from an earlier move doesn't remain when
                    ' nothing snaps now.
                    AlignToClipsData.LastAlignToIndex = -1

                    If wAlignToClips Then
                        ' ClipX is where the dragged edge would be now; the first border within
                        ' the pixel tolerance of it wins.
                        Dim ClipX As Integer = AlignToClipsData.SrcEventX + difXX

                        If AlignToClipsData.ClipsBordersX IsNot Nothing Then
                            Dim ind As Integer = 0
                            For Each xb As GFTrackEventsCtrlParentClass.EventXClass In AlignToClipsData.ClipsBordersX
                                Dim xxx As Integer = xb.X
                                If ClipX >= xxx - wAlignToClip_TolerancePixels And ClipX <= xxx + wAlignToClip_TolerancePixels Then
                                    ' Rebuilds the offset so the edge lands exactly on the border,
                                    ' adding the scroll change in pixels before converting to
                                    ' beats.
                                    Dim ddd As Double = (xb.X - AlignToClipsData.SrcEventX) + (ViewBeatPos - MouseDownBeatPos) * ViewPixelsPerBeat
                                    difX = ddd / ViewPixelsPerBeat

                                    AlignToClipsData.LastAlignToIndex = ind
                                    FoundAlign = True
                                    Exit For
                                End If
                                ind = ind + 1
                            Next
                        End If
                    End If


                    If Not FoundAlign And AlignXValue <> 0 Then
                        ' With no clip snap, the beat offset is rounded to the nearest grid step
                        ' and kept only if that lands within twice the tolerance in pixels. At 20
                        ' px per beat, step 1 and tolerance 5, an offset of 2.3 beats (46 px)
                        ' rounds to 2 beats (40 px); 6 ≤ 10, so it snaps to 2.
                        Dim yy As Double = Math.Round(difX / AlignXValue) * AlignXValue
                        Dim yyy As Integer = yy * ViewPixelsPerBeat
                        If Math.Abs(yyy - difXX) <= wAlignToClip_TolerancePixels * 2 Then
                            difX = yy
                        End If
                    End If


                    ' Controls are only updated when the snapped beat offset changes, which keeps
                    ' repaints to real changes.
                    If MoveStarted AndAlso difX <> PrevDifX Then
                        For Each xData As ChannelData In Channels
                            ' In a move, visible editable automation lanes shift by the same beats
                            ' so points travel with the events.
                            If MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents AndAlso (xData.TrackEventsCtrl.AutomationEditable And xData.TrackEventsCtrl.AutomationVisible) Then
                                xData.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = difX
                            End If

                            Select Case MouseHandlingMode
                                Case MouseHandlingMode_Enum.MoveEvents : xData.TrackEventsCtrl.MoveHorizonal_AddBeats = difX
                                Case MouseHandlingMode_Enum.ResizeRight : xData.TrackEventsCtrl.ResizeRight_AddBeats = difX
                                Case MouseHandlingMode_Enum.ResizeLeft : xData.TrackEventsCtrl.ResizeLeft_AddBeats = difX
                            End Select

                            xData.TrackEventsCtrl.UpdateEvents()
                        Next
                        PrevDifX = difX


                        With GfControlContainer1
                            ' Only the events area, from EventsStartX rightward, is repainted; the
                            ' channel controls to its left don't change during a move.
                            .Invalidate(New Rectangle(EventsStartX, 0, .Width, .Height))
                        End With
                    End If

                ElseIf VerticalMoveMode = WorkMode_Enum.Audio Then

                    ' The target track is taken from input audio channels only, and with no such track
                    ' under the cursor nothing changes.
                    Dim OutputChannel As Long = -1
                    For Each xData As ChannelData In Channels
                        If xData.IsAudioChannel AndAlso wProject.AudioChannel(xData.ID).Type = AudioChannel.AudioChannelType.Input Then
                            With xData.TrackEventsCtrl
                                If .Rect.Contains(.Rect.X, e.Y) Then
                                    OutputChannel = xData.ID
                                    Exit For
                                End If
                            End With
                        End If
                    Next

                    If OutputChannel <> -1 Then

                        ' The offset is re-expressed as a count of input tracks between the start
                        ' track and the one under the cursor, replacing the pixel difference.
                        difY = pvGetTrackDistances(MoveStartTrackID, OutputChannel)

                        ' The preview is rebuilt only when that count changes.
                        If PrevDifY <> difY Then
                            pvMoveSelectedEventsVertical(difY)
                            PrevDifY = difY
                        End If

                    End If
                ElseIf VerticalMoveMode = WorkMode_Enum.Midi Then
                    Throw New Exception("TODO: VerticalMoveMode MIDI")
                End If

        End Select

    End Sub


    ''' <summary>
    ''' Selects the AutoPoints inside the Move Points Zones
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pvUtil_SelectAutoPoints_InsideMidiZones()
        ' Only the first move-points zone of each non-audio channel is used, and points between
        ' its two beats are selected in each automation of that channel.
        For Each xData As ChannelData In Channels
            If Not xData.IsAudioChannel AndAlso xData.TrackEventsCtrl.AutomationEditor.MovePointZones IsNot Nothing AndAlso xData.TrackEventsCtrl.AutomationEditor.MovePointZones.Count > 0 Then
                Dim xZone As Defs.MovePointZone = xData.TrackEventsCtrl.AutomationEditor.MovePointZones(0)

                For Each xAuto As AudioEngine.AutomationClass In xData.TrackEventsCtrl.Automation
                    Me.Project.Edit.Automation.SelectPoints(xAuto, xZone.BeatN1, xZone.BeatN2, True)
                Next

            End If
        Next
    End Sub

#End Region

#Region "Events In Main Control moving Vertically"

    ''' <summary>
    ''' Moves all selected Audio Events from Track A to Track B
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub pvMoveSelectedEventsVertical(ByVal DifY As Integer)

        ' Every audio control is reset before any events are handed out, so events from several
        ' source channels aimed at the same target all stay in its list.
        For Each xChan As ChannelData In Channels
            If xChan.IsAudioChannel Then
                Dim xCtrl As GFAudioTrackEventsCtrl = CType(xChan.TrackEventsCtrl, GFAudioTrackEventsCtrl)
                xCtrl.MoveVertical_ExtraEvents.Clear()
                xCtrl.MoveVertical_AddValue = DifY
            End If
        Next

        For Each xChan As AudioChannel In wProject.AudioChannels
            Dim SelectedAudioEventIDList As List(Of Long) = xChan.AudioEngineEvents.GetSelectedEventsIDs()
            If SelectedAudioEventIDList.Count > 0 Then

                ' The source track's index among input audio tracks in display order.
                Dim n As Integer = pvGetAudioTrackNumber(xChan.ID, True)

                ' The target index is clamped to the existing input tracks: index 2 moved by -5
                ' becomes 0, so events pile onto the edge track rather than vanishing.
                Dim newn As Integer = n + DifY
                If newn < 0 Then newn = 0
                If newn >= wProject.TotalAudioInputChannels Then newn = wProject.TotalAudioInputChannels - 1
                Dim id1 As Long = pvGetIDFromAudioTrackNumber(newn)

                Dim cData As ChannelData = GetChannelData(id1)
                Dim mainCtrl As GFAudioTrackEventsCtrl = CType(cData.TrackEventsCtrl, GFAudioTrackEventsCtrl)

                Dim engData As AudioEngine.AudioEventsData = xChan.AudioEngineEvents
                For Each evID As Long In SelectedAudioEventIDList
                    Dim xEv As AudioEngine.WaveEventClass = DirectCast(engData.GetEvent(evID), AudioEngine.WaveEventClass)
                    ' The events are only added to the target control's list for drawing; their
                    ' own channel isn't changed here.
                    mainCtrl.MoveVertical_ExtraEvents.Add(xEv)
                Next

            End If
        Next

        ' Redraws all channels so the new offsets and extra events show.
        UpdateAllChannelsEvents(False)
    End Sub

    ''' <summary>
    ''' Returns the number of tracks difference from channelID1 and channelID2
    ''' </summary>
    ''' <remarks></remarks>
    Private Function pvGetTrackDistances(ByVal channelID1 As Long, ByVal channelID2 As Long) As Integer
        ' The distance counts only Normal audio channels in display order.
        Dim n1 As Integer = pvGetAudioTrackNumber(channelID1, True)
        ' Positive when the second channel comes later in display order; indexes 1 and 3 give 2.
        Dim n2 As Integer = pvGetAudioTrackNumber(channelID2, True)
        Return n2 - n1
    End Function

    ''' <summary>
    ''' Returns the track number (absolute/index based) of the specified ChannelID.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function pvGetAudioTrackNumber(ByVal ChannelID As Long, ByVal OnlyInputChannels As Boolean) As Integer
        Dim counter As Integer = 0
        For i As Integer = 0 To wProject.ChannelsOrder.Count - 1
            Dim xChan As Object = wProject.Channel(wProject.ChannelsOrder(i))
            If TypeOf xChan Is AudioChannel Then
                Dim xteChan As AudioChannel = CType(xChan, AudioChannel)
                If Not OnlyInputChannels OrElse xteChan.Type = AudioChannel.AudioChannelType.Input Then
                    If xteChan.ID = ChannelID Then Return counter
                    counter += 1
                End If
            End If
        Next
        Return counter - 1
    End Function

    ''' <summary>
    ''' Returns the ID of the specified Audio Track Number (indexed base).
    ''' Returns -1 if not found
    ''' </summary>
    ''' <remarks></remarks>
    Private Function pvGetIDFromAudioTrackNumber(ByVal TrackNumber As Integer) As Long
        Dim counter As Integer = 0
        For i As Integer = 0 To wProject.ChannelsOrder.Count - 1
            Dim xChan As Object = wProject.Channel(wProject.ChannelsOrder(i))
            If TypeOf xChan Is AudioChannel Then
                Dim xteChan As AudioChannel = CType(xChan, AudioChannel)
                If xteChan.Type = AudioChannel.AudioChannelType.Input Then
                    If counter = TrackNumber Then Return xteChan.ID
                    counter += 1
                End If
            End If
        Next
        Return -1
    End Function


#End Region

    ''' <summary>
    ''' The checks run in priority order, and each handled case sets Cancel and returns before the
    ''' general mouse-up handling.
    ''' </summary>
    Private Sub GfControlContainer1_Preview_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseUp
        ' Releasing the middle button ends its scroll mode and stops its timer.
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            MiddleButtonScroll.Enabled = False
            tmrMouseMiddleButton.Enabled = False
            Cancel = True
            GfControlContainer1.Invalidate()
            Exit Sub
        End If


        If ChannelCtrl_VerticalResizingInfo.Resizing Then
            GfControlContainer1.Cursor = Cursors.Default
            ChannelCtrl_VerticalResizingInfo.Resizing = False
            Cancel = True
            ' The height change is taken from the screen cursor position, as the resize start
            ' point is compared against it.
            Dim dify As Integer = Cursor.Position.Y - ChannelCtrl_VerticalResizingInfo.StartY
            Dim xCtrl As BriteRel.iChannelController = CType(ChannelCtrl_VerticalResizingInfo.Sender, BriteRel.iChannelController)
            Dim xRect As Rectangle = xCtrl.ControllerRect
            ' The new height is kept between the controller's minimum and a DPI-scaled 2000.
            xRect.Height = FixBound(xRect.Height + dify, xCtrl.MinimumHeight, BriteRel.DPI.ScaleY(2000))
            ' The height is stored on the project channel first; the control rebuild, event update
            ' and resize call then lay everything out from it.
            CType(Project.Channel(ChannelCtrl_VerticalResizingInfo.ChannelID), iChannelCommonProperties).SetHeight(xRect.Height)
            UpdateChannelsControls()
            UpdateAllChannelsEvents(False)
            Me.GfControlContainer1.Refresh()
            frmTrackEditor_Resize(Nothing, Nothing)
            Exit Sub
        End If

        If ChannelCtrl_VerticalMove.Moving Then
            GfControlContainer1.Cursor = Cursors.Default
            ChannelCtrl_VerticalMove.Moving = False
            ' The final cursor Y is stored before finishing so the channel reorder uses the
            ' release position.
            ChannelCtrl_VerticalMove.PrevCursorY = e.Y
            pvFinishMoveChannelVertical()
            Cancel = True
            Exit Sub
        End If

        EvHandling_MouseUp(sender, e, Cancel)
    End Sub

End Class
