' Starts and tracks mouse operations on the track editor's events, and handles middle-button
' scrolling. Each evStart handler stores the press position with pvSaveMouseDownStatus, resets the
' drag deltas and sets MouseHandlingMode, which the shared mouse handlers read to decide what a
' drag does. The zone helpers turn selected audio or MIDI events into start and end automation
' points, so automation editors can mark the beat ranges that move with those events.
' Middle-button scrolling has three steps: mouse down records the start point and a reference
' size, mouse move picks the axis and speed, and a timer applies the scroll steps.
Imports Project
Imports Project.Defs
Imports BriteRel
Imports GlobalDefinitions
Imports GlobalDefinitions.Util


Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

    'Used for moving


    Public Sub UpdateChannelEvents(ByVal ChannelID As Long) Implements Project.ProjectInterfaces.iTrackEditorForm.UpdateChannelEvents
        Dim ChnData As ChannelData = GetChannelData(ChannelID)

        ' The control's event data is refreshed before the invalidation, so the repaint draws the
        ' current events. RedrawChannelEvents only repaints.
        ChnData.TrackEventsCtrl.UpdateEvents()

        Dim ChannelR = ChnData.TrackEventsCtrl.Rect
        ' Non-audio channels have their rectangle shifted right by 45 logical pixels scaled for
        ' DPI, and every channel is shifted one more pixel. RedrawChannelEvents computes the same
        ' rectangle, so the two must be changed together.
        If Not ChnData.IsAudioChannel Then
            ChannelR.Offset(DPI.ScaleX(45), 0)
        End If
        ChannelR.X += 1
        GfControlContainer1.Invalidate(ChannelR)

    End Sub
    ''' <summary>
    ''' Repaints a channel's event area without refreshing its event data first.
    ''' </summary>
    Public Sub RedrawChannelEvents(ByVal ChannelID As Long) Implements Project.ProjectInterfaces.iTrackEditorForm.RedrawChannelEvents
        Dim ChnData As ChannelData = GetChannelData(ChannelID)
        Dim ChannelR = ChnData.TrackEventsCtrl.Rect
        If Not ChnData.IsAudioChannel Then
            ChannelR.Offset(DPI.ScaleX(45), 0)
        End If
        ChannelR.X += 1

        GfControlContainer1.Invalidate(ChannelR)
    End Sub

    ''' <summary>
    ''' Reacts only to wave events from a track events control whose channel is in EditMode All. It
    ''' selects or unselects the automation points under the event's beat span, so those points move
    ''' together with the event.
    ''' </summary>
    Private Sub evSelectionChanged(ByVal Sender As Object, ByVal SelectedEvent As Object)
        If SelectedEvent Is Nothing OrElse Not TypeOf (SelectedEvent) Is AudioEngine.WaveEventClass Then Return
        If Sender Is Nothing OrElse Not TypeOf (Sender) Is GFTrackEventsCtrlParentClass Then Return


        Dim SrcCtrl As GFTrackEventsCtrlParentClass = CType(Sender, GFTrackEventsCtrlParentClass)
        Dim ChannelID As Long = SrcCtrl.SourceChannelID

        ' This return comes before RaiseEvent, so no Editor_SelectionChanged is raised for
        ' channels in other edit modes.
        If Project.AudioChannel(ChannelID).EditMode <> Definitions.EditModeENUM.All Then Return

        Dim SelectPointFlag = True

        If IsCtrlKeyPressed() OrElse IsShiftKeyPressed() Then
            SelectPointFlag = False
        End If


        Dim wEvent As AudioEngine.WaveEventClass = DirectCast(SelectedEvent, AudioEngine.WaveEventClass)

        'Automation -> create REC events
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        If Chn Is Nothing Then Exit Sub
        ' Only visible automation lanes are changed. The span runs from the event's BeatPos to its
        ' end beat, computed with the engine's MIDI clock.
        For Each Aut In Chn.Automation
            If Aut.Visible Then
                'To je potrebno posto se pomijeraju tacke
                If wEvent.Selected Then
                    Project.Edit.Automation.SelectPoints(Aut, wEvent.BeatPos, wEvent.GetEndBeatN(Project.AudioEngineOBJ.MidiClock), SelectPointFlag)
                Else
                    Project.Edit.Automation.UnSelectPoints(Aut, wEvent.BeatPos, wEvent.GetEndBeatN(Project.AudioEngineOBJ.MidiClock), SelectPointFlag)
                End If

            End If
        Next


        RaiseEvent Editor_SelectionChanged()
    End Sub


    ''' <summary>
    ''' Starts a fade drag from the clicked waveform. If that waveform is not selected, the
    ''' selection in every channel is cleared first, so only the clicked event is selected, in both
    ''' the engine event and the control.
    ''' </summary>
    Private Sub evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        EvHandling_CancelAutoScroll = True

        pvSaveMouseDownStatus(X)

        ' Resetting the previous delta and X makes the first mouse move measure from the press
        ' point.
        PrevDifX = 0
        PrevMouseX = X

        MouseHandlingMode = MouseHandlingMode_Enum.SetFadeIn


        If Sender.Selected = False Then
            'Deselektuj sve eventove
            For Each Chn As ChannelData In Channels
                Chn.TrackEventsCtrl.ClearSelection()
            Next

            'Selektuj clikanog
            Dim wEvent As AudioEngine.WaveEventClass = CType(wProject.Util.FindEvent(Sender.EventID, 0), AudioEngine.WaveEventClass)
            wEvent.Selected = True

            Sender.Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Reuses the fade-in setup, including the selection change. The mode is set after that call
    ''' because evStartFadeIn sets SetFadeIn, and calling it in the other order would leave the drag
    ''' as a fade-in.
    ''' </summary>
    Private Sub evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
        evStartFadeIn(Sender, X)

        EvHandling_CancelAutoScroll = True

        MouseHandlingMode = MouseHandlingMode_Enum.SetFadeOut
    End Sub


    ''' <summary>
    ''' Rebuilds the move zones on every channel, choosing the audio or the MIDI rule by channel
    ''' type.
    ''' </summary>
    Private Sub pvUtil_CreateZoneAutoPoints_ForAllChannels()
        For Each Chn As ChannelData In Channels
            If Chn.IsAudioChannel Then
                pvUtil_CreateZoneAutoPoints_ForAudio(Chn)
            Else
                pvUtil_CreateZoneAutoPoints_ForMidi(Chn)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each selected wave event adds a start point (Flag 1) and an end point (Flag 2). For example,
    ''' selected events spanning beats 0-4 and 8-10 give points 0, 4, 8 and 10, in list order, to
    ''' GenerateZoneList.
    ''' </summary>
    Private Sub pvUtil_CreateZoneAutoPoints_ForAudio(Chn As ChannelData)
        Dim Channel As AudioChannel = Chn.AudioChannel
        'Export this funcion zato sto se cija funkcija zove na vise lokacija

        'Kreira zone tacke za selektovane audio eventove
        Dim Result As New List(Of AudioEngine.AutomationClass.AutomationPointClass)

        For Each wEvent As AudioEngine.WaveEventClass In Channel.AudioEngineEvents.EventsList
            If wEvent.Selected Then
                Dim BeatN = wEvent.BeatPos
                Dim EndBeatN = wEvent.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                Dim P As New AudioEngine.AutomationClass.AutomationPointClass
                P.BeatN = BeatN
                P.Flag = 1 'Zone start
                Result.Add(P)
                P = New AudioEngine.AutomationClass.AutomationPointClass
                P.BeatN = EndBeatN
                P.Flag = 2 'Zone end
                Result.Add(P)
            End If
        Next


        ' With no selected events, an existing zone list is cleared in place. The list may be
        ' Nothing after pvClearAllAutoEditor_MovePointsList, hence the check.
        If Result.Count = 0 Then
            If Not Chn.TrackEventsCtrl.AutomationEditor.MovePointZones Is Nothing Then Chn.TrackEventsCtrl.AutomationEditor.MovePointZones.Clear()
        Else
            Chn.TrackEventsCtrl.AutomationEditor.MovePointZones = MovePointZone.GenerateZoneList(Result)
        End If

    End Sub
    ''' <summary>
    ''' A MIDI channel gets at most one zone. It spans from the first selected note-on met in list
    ''' order to the largest end beat among the selected notes.
    ''' </summary>
    Private Sub pvUtil_CreateZoneAutoPoints_ForMidi(Chn As ChannelData)
        'Kreira zone tacke za selektovane midi eventove

        Dim MidiChn As MidiChannel = Chn.MidiChannel

        Dim P As AudioEngine.AutomationClass.AutomationPointClass
        Dim Result As New List(Of AudioEngine.AutomationClass.AutomationPointClass)



        ' Minus one marks that no selected note-on has been seen yet.
        Dim TmpStartBeatN As Double = -1
        Dim TmpEndBeatN As Double = -1
        For Each wEvent As AudioEngine.MidiEvent In MidiChn.AudioEngineEvents.MidiEvents
            If wEvent.Selected AndAlso wEvent.IsNoteOnEvent Then
                If TmpStartBeatN = -1 Then TmpStartBeatN = wEvent.BeatN
                ' The end is the largest end among the selected notes. Notes 0-2 then
                ' 1-1.5 give a zone from 0 to 2.
                If wEvent.EndBeatN > TmpEndBeatN Then TmpEndBeatN = wEvent.EndBeatN
            End If
        Next

        ' When no note-on is selected, both values stay at -1 and are equal, so the zones are
        ' cleared. A selection whose start equals its end is cleared in the same way.
        If TmpStartBeatN = TmpEndBeatN Then
            If Not Chn.TrackEventsCtrl.AutomationEditor.MovePointZones Is Nothing Then Chn.TrackEventsCtrl.AutomationEditor.MovePointZones.Clear()
        Else
            P = New AudioEngine.AutomationClass.AutomationPointClass
            P.BeatN = TmpStartBeatN
            P.Flag = 1 'Zone start
            Result.Add(P)
            P = New AudioEngine.AutomationClass.AutomationPointClass
            P.BeatN = TmpEndBeatN
            P.Flag = 2 'Zone end
            Result.Add(P)


            Chn.TrackEventsCtrl.AutomationEditor.MovePointZones = MovePointZone.GenerateZoneList(Result)
        End If
    End Sub

    ''' <summary>
    ''' Ignored while another mouse operation is running. For an audio control it records the source
    ''' channel, and the clicked event's X and beat position in AlignToClipsData, as reference
    ''' values for aligning to clips.
    ''' </summary>
    Private Sub evStartMove(ByVal sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        If MouseHandlingMode <> MouseHandlingMode_Enum.None Then Exit Sub

        EvHandling_CancelAutoScroll = True

        If TypeOf (sender) Is GFAudioTrackEventsCtrl Then
            Dim SenderCtrl As GFAudioTrackEventsCtrl = CType(sender, GFAudioTrackEventsCtrl)

            VerticalMoveMode = WorkMode_Enum.Audio

            MoveStartTrackID = SenderCtrl.SourceChannelID
            Dim clickEventX = SenderCtrl.GetEventXPos(EventID)

            'Restrtkuje
            Dim Evn As AudioEngine.WaveEventClass = CType(wProject.Util.FindEvent(EventID, MoveStartTrackID), AudioEngine.WaveEventClass)
            AlignToClipsData.SrcEventX = clickEventX
            AlignToClipsData.SrcEventBeatPos = Evn.BeatPos
        Else
            VerticalMoveMode = WorkMode_Enum.Midi
            Throw New Exception("TODO: Implement Midi move - Align to clip correction X")
        End If

        pvSaveMouseDownStatus(X, Y)

        ' Minus one means no automation point was clicked, since this is an event move and not a
        ' point move.
        MoveAutomation_ClickedPointID = -1

        MouseHandlingMode = MouseHandlingMode_Enum.MoveEvents

        MoveStarted = False
        MouseDownSender_HashCode = sender.GetHashCode
        MoveClickedEventID = EventID

        PrevDifX = 0
        PrevDifY = 0
    End Sub

    ''' <summary>
    ''' Starts a brush drag. Brush_SelectAllTracks and MouseDownStartTrackID are set only when the
    ''' sender is a track events control. Otherwise they keep their earlier values.
    ''' </summary>
    Private Sub evStartBrush(ByVal Sender As Object, ByVal X As Integer, ByVal Y As Integer)
        pvSaveMouseDownStatus(X, Y)

        EvHandling_CancelAutoScroll = True

        MouseHandlingMode = MouseHandlingMode_Enum.Brush

        PrevMouseX = -10000


        If TypeOf (Sender) Is GFTrackEventsCtrlParentClass Then
            Brush_SelectAllTracks = False
            MouseDownStartTrackID = CType(Sender, GFTrackEventsCtrlParentClass).SourceChannelID
        End If

        PrevDifX = 0
    End Sub
    ''' <summary>
    ''' Clears the selection on every channel and then reports one selection change.
    ''' </summary>
    Private Sub evClearSelection()
        For Each Chn As ChannelData In Channels
            Chn.TrackEventsCtrl.ClearSelection()
        Next

        RaiseEvent Editor_SelectionChanged()
    End Sub

    ''' <summary>
    ''' Records the press position together with the view's beat position and the vertical offset
    ''' AddY at that moment, so later deltas can be measured against the view as it was at the
    ''' press. Callers that track only X, such as the fade handlers, get Y = 0.
    ''' </summary>
    Private Sub pvSaveMouseDownStatus(ByVal X As Integer, Optional ByVal Y As Integer = 0)
        MouseDownX = X
        MouseDownY = Y
        MouseDownBeatPos = ViewBeatPos
        MouseDownAddY = AddY
    End Sub


    Private Sub evStartResizeRight(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True

        MouseHandlingMode = MouseHandlingMode_Enum.ResizeRight
        pvResizeInit(EventID, X, Y)
    End Sub
    ''' <summary>
    ''' Shared by left and right resizing. The caller sets MouseHandlingMode before calling it.
    ''' </summary>
    Private Sub pvResizeInit(ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        pvSaveMouseDownStatus(X, Y)

        MoveStarted = False
        MoveClickedEventID = EventID


        PrevDifX = 0
    End Sub
    Private Sub evStartResizeLeft(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True

        MouseHandlingMode = MouseHandlingMode_Enum.ResizeLeft
        pvResizeInit(EventID, X, Y)
    End Sub


    Private Sub evStartSelection(ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True

        MouseHandlingMode = MouseHandlingMode_Enum.SelectionBox

        pvSaveMouseDownStatus(X, Y)
    End Sub



    ''' <summary>
    ''' Sets the zone lists to Nothing instead of clearing them. This is why the zone helpers check
    ''' for Nothing before calling Clear.
    ''' </summary>
    Private Sub pvClearAllAutoEditor_MovePointsList()
        'Removes markers for moved points 
        'Used only in evStartAutomationMove and temporary allocated so we can free the resources

        For Each Chn As ChannelData In Channels
            With Chn.TrackEventsCtrl
                .AutomationEditor.MovePointZones = Nothing
            End With
        Next
    End Sub

    Private Sub evStartAutomationMove(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        EvHandling_CancelAutoScroll = True

        ' Zone markers from an earlier event selection are removed on all channels before points
        ' are moved.
        pvClearAllAutoEditor_MovePointsList()

        MouseHandlingMode = MouseHandlingMode_Enum.AutomationMovePoints


        pvSaveMouseDownStatus(X, Y)

        MoveStarted = False

        MoveAutomation_PrevValue = 0
        MoveAutomation_ClickedPointID = PointID


        ' Converts a vertical pixel drag into a fraction of the lane height. With a lane 200
        ' pixels high the factor is 0.005, so a 40-pixel drag is 0.2.
        MoveAutomation_Factor = 1 / Sender.Rect.Height

        PrevDifX = 0
        PrevDifY = 0

    End Sub

    ''' <summary>
    ''' A middle press turns on drag scrolling. Half the primary screen's width and height become
    ''' the reference sizes for the dead zone and the speed in the mouse-move handler.
    ''' </summary>
    Private Sub GfControlContainer1_Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseDown
        If e.Button = MouseButtons.Middle Then
            With MiddleButtonScroll
                .Enabled = True
                .StartX = e.X
                .StartY = e.Y
                .Started = False

                Dim W = Screen.PrimaryScreen.Bounds

                .Width = W.Width \ 2
                .Height = W.Height \ 2
            End With
            GfControlContainer1.Invalidate()
        End If

        ' A press of any button while an operation is running ends that operation through the
        ' mouse-up path, with no button at the press position, and then resets the mode.
        If MouseHandlingMode = MouseHandlingMode_Enum.None Then Exit Sub

        'End of moving, resizing, etc.
        GfControlContainer1_Preview_MouseUp(Nothing, New MouseEventArgs(MouseButtons.None, 0, e.X, e.Y, 0), False)
        ' The mode is reset after the synthetic mouse-up, so that handler still sees the operation
        ' that was running.
        MouseHandlingMode = MouseHandlingMode_Enum.None
    End Sub

    ''' <summary>
    ''' Applies one scroll step per tick while a middle drag is active. CurStepIndex carries the
    ''' direction through its sign. The horizontal axis steps by SmallChange and the vertical axis
    ''' by LargeChange, and FixBound keeps the value inside the scroll bar's range.
    ''' </summary>
    Private Sub tmrMouseMiddleButton_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrMouseMiddleButton.Tick
        With MiddleButtonScroll
            If Not .Started Then Exit Sub
            If .Mode = MiddleButtonScrollClass.ModeEnum.Horizontal Then
                HScrollBar1.Value = FixBound(HScrollBar1.Value + HScrollBar1.SmallChange * .CurStepIndex, HScrollBar1.Minimum, HScrollBar1.Maximum)
            Else
                VScrollBar1.Value = FixBound(VScrollBar1.Value + VScrollBar1.LargeChange * .CurStepIndex, VScrollBar1.Minimum, VScrollBar1.Maximum)
            End If
        End With
    End Sub

    Private Sub GfControlContainer1_Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByRef Cancel As Boolean) Handles GfControlContainer1.Preview_MouseMove
        If e.Button = MouseButtons.Middle And MiddleButtonScroll.Enabled Then
            'Shift
            Dim DX = e.X - MiddleButtonScroll.StartX
            Dim DY = e.Y - MiddleButtonScroll.StartY

            With MiddleButtonScroll
                If Not .Started Then
                    ' The dead zone is 5% of the reference size. The horizontal test runs first,
                    ' so a diagonal drag past both limits scrolls horizontally. The axis stays
                    ' fixed until the drag comes back inside the dead zone.
                    If Math.Abs(DX) > .Width * 0.05 Then
                        .Mode = MiddleButtonScrollClass.ModeEnum.Horizontal
                        .Started = True
                    ElseIf Math.Abs(DY) > .Height * 0.05 Then
                        .Mode = MiddleButtonScrollClass.ModeEnum.Vertical
                        .Started = True
                    End If
                End If


                If MiddleButtonScroll.Started Then
                    Dim DMain = DX
                    Dim DMainMax = .Width

                    If .Mode = MiddleButtonScrollClass.ModeEnum.Vertical Then
                        DMain = DY
                        DMainMax = .Height
                    End If


                    Dim Res As Boolean = False 'Start or stop the timer

                    Dim Sign1 = Math.Sign(DMain)
                    Dim Abs1 = Math.Abs(DMain)

                    ' Speed grows linearly with the distance beyond the dead zone, over 80% of the
                    ' reference size. Just past the dead zone the step is 1. At 85% of the size or
                    ' further, Ind is capped at 1 and the step is 12.
                    If Abs1 > DMainMax * 0.05 Then
                        Dim Abs2 = CInt(Abs1 - DMainMax * 0.05)

                        Dim Ind = Abs2 / (DMainMax * 0.8) '0to 1
                        If Ind > 1 Then Ind = 1
                        .CurStepIndex = 11 * Ind + 1
                        .CurStepIndex *= Sign1

                        Res = True
                    Else
                        ' Coming back inside the dead zone stops scrolling and resets Started, so
                        ' the next drag can choose a new axis. The timer is turned off below.
                        .CurStepIndex = 0
                        .Started = False
                        GfControlContainer1.Invalidate()
                    End If


                    ' The timer is only turned on when it is off, so it is not restarted on every
                    ' mouse move.
                    If Res AndAlso Not tmrMouseMiddleButton.Enabled Then
                        tmrMouseMiddleButton.Enabled = True
                    ElseIf Not Res Then
                        tmrMouseMiddleButton.Enabled = False
                    End If

                End If
            End With


            Cancel = True

        ElseIf ChannelCtrl_VerticalResizingInfo.Resizing Then
            If Cursor.Position.Y <> ChannelCtrl_VerticalResizingInfo.PrevCursorY Then
                GfControlContainer1.Invalidate()
                ChannelCtrl_VerticalResizingInfo.PrevCursorY = Cursor.Position.Y
            End If
            Cancel = True
        ElseIf ChannelCtrl_VerticalMove.Moving Then
            If e.Y <> ChannelCtrl_VerticalMove.PrevCursorY Then
                ChannelCtrl_VerticalMove.PrevCursorY = e.Y
                GfControlContainer1.Invalidate()
            End If
            Cancel = True
        Else
            ' Every other move is handled by the regular event handling.
            EvHandling_MouseMove(sender, e, Cancel)
        End If

    End Sub

    ''' <summary>
    ''' Auto-scrolls while the mouse is outside the events area: one step horizontally past either
    ''' side, and four steps vertically above the top or below the area over Panel3.
    ''' </summary>
    Private Sub pvScrollIfOutsideBounds(ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.X > GfControlContainer1.ClientRectangle.Width Then
            HScrollBar1.Value = FixBound(HScrollBar1.Value + 1, 0, HScrollBar1.Maximum)
        End If
        If e.X < EventsStartX Then
            HScrollBar1.Value = FixBound(HScrollBar1.Value - 1, 0, HScrollBar1.Maximum)
        End If
        If e.Y > GfControlContainer1.ClientRectangle.Height - Panel3.Height Then
            VScrollBar1.Value = FixBound(VScrollBar1.Value + 4, VScrollBar1.Minimum, VScrollBar1.Maximum)
            ' WinForms raises Scroll only for user actions, not when Value is set in code. The
            ' Scroll handler is therefore called directly so the view follows the new value.
            VScrollBar1_Scroll(Me, Nothing)
        End If

        If e.Y < 0 Then
            VScrollBar1.Value = FixBound(VScrollBar1.Value - 4, VScrollBar1.Minimum, VScrollBar1.Maximum)
            VScrollBar1_Scroll(Me, Nothing)
        End If
    End Sub

End Class
