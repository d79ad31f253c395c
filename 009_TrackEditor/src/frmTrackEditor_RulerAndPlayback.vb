' Handles the track editor's timeline: it opens and closes per-track recording takes, updates VU
' meters and automation on a timer, paints the beat ruler, turns mouse positions into playback
' cursor moves, and manages zoom and horizontal scrolling. Beats and pixels are converted with
' ViewBeatPos, ViewPixelsPerBeat and EventsStartX. UpdateRuler fills ViewGridXPos with a grid
' level per pixel that evPaintGrid reads when tracks paint, so the ruler must be painted first for
' the grids to match. The zoom trackbar indexes a generated list of pixels-per-beat values, and
' its Tag and UpdateZoom_IgnoreTrackBarFLAG stop the two sides from re-triggering each other.
#Region "Imports"

Imports GlobalDefinitions
Imports GlobalDefinitions.Util
Imports AudioEngine
Imports Project
Imports System.Drawing.Drawing2D
Imports BriteRel

Imports WMFLib

#End Region

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

#Region "Project Recording"

    ''' <summary>
    ''' For every record-armed audio track, this closes the take left by a previous start and opens
    ''' a new one. If the engine snapshot already holds data, a clone of it goes into the newest
    ''' recording event, so that event keeps its own snapshot once the live one is reset for the new
    ''' take. This relies on the event list already holding the event that was created when that
    ''' data was recorded.
    ''' </summary>
    Private Sub wProject_evStartRecording(ByVal Cursor As Project.PlaybackCursor) Handles wProject.evStartRecording
        For Each tmpChannelData As ChannelData In Channels
            If tmpChannelData.IsAudioChannel Then
                Dim tmpChannel As Project.AudioChannel = wProject.AudioChannel(tmpChannelData.ID)
                If tmpChannel.Record Then
                    Dim tmpEvCtrl As GFAudioTrackEventsCtrl = tmpChannelData.TrackEventsCtrl
                    With tmpChannel.AudioEngineChannel
                        .RecordingSnapshot.Enabled = True
                        If .RecordingSnapshot.TotalData > 0 Then
                            Dim tmpSnapshot As AudioEngine.AudioChannel.WaveSnapshot = CType(tmpChannel.AudioEngineChannel.RecordingSnapshot.Clone, AudioEngine.AudioChannel.WaveSnapshot)
                            With tmpEvCtrl.recordingEvents(tmpEvCtrl.recordingEvents.Count - 1)
                                .EngineSnapshot = tmpSnapshot
                                CType(.WaveSnapshot, Project.RecWavesnapshot).SourceSnapshot = tmpSnapshot
                            End With
                        End If
                        ' The clone above has to be made before this call, which restarts the data
                        ' counter of the same live snapshot using the engine's current playback
                        ' sample.
                        .RecordingSnapshot.ResetDataCounter(wProject.AudioEngineOBJ.PlaybackSamplePos)
                        Dim NewRecEvent As New GFAudioTrackEventsCtrl.RecordingEvent
                        ' Any non-zero RecordMode marks the new event as punch-in.
                        If wProject.Settings.RecordMode <> 0 Then
                            'punch-in mode: the recorded event start is increased by the sample data issued to the 
                            NewRecEvent.PunchInMode = True
                        End If

                        ' The new event points at the live snapshot, so it follows the data while
                        ' recording goes on. It gets a clone of its own only at the next start.
                        NewRecEvent.EngineSnapshot = .RecordingSnapshot
                        ' The take begins at the cursor's beat at the moment recording starts.
                        NewRecEvent.StartBeatN = Cursor.Position
                        NewRecEvent.Project = wProject
                        NewRecEvent.RecordingNumber = wProject.Settings.RecordingCounter
                        NewRecEvent.WaveSnapshot = New Project.RecWavesnapshot(.RecordingSnapshot)
                        ' The And is a bit test on InputDeviceID. Any non-zero result counts as
                        ' True and gives the wave snapshot two channels; otherwise it gets one.
                        If tmpChannel.InputDeviceID And &H100000000000L Then
                            NewRecEvent.WaveSnapshot.Channels = 2
                        Else
                            NewRecEvent.WaveSnapshot.Channels = 1
                        End If
                        tmpEvCtrl.recordingEvents.Add(NewRecEvent)
                    End With
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' This only stops data capture on each armed track's snapshot. The recording events stay in
    ''' place; the next start freezes them, or the end of playback drops them.
    ''' </summary>
    Private Sub wProject_evStopRecording(ByVal Cursor As Project.PlaybackCursor) Handles wProject.evStopRecording
        For Each tmpChannelData As ChannelData In Channels
            If tmpChannelData.IsAudioChannel Then
                Dim tmpChannel As Project.AudioChannel = wProject.AudioChannel(tmpChannelData.ID)
                If tmpChannel.Record Then
                    Dim tmpEvCtrl As GFAudioTrackEventsCtrl = tmpChannelData.TrackEventsCtrl
                    With tmpChannel.AudioEngineChannel
                        .RecordingSnapshot.Enabled = False
                    End With

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' When playback ends, current automation values are pushed into every track's controller.
    ''' Audio tracks also drop their in-progress recording events, both from the list and through
    ''' RemoveRecordingEvents, and redraw so the temporary takes disappear.
    ''' </summary>
    Private Sub wProject_evStopPlayback(ByVal Cursor As Project.PlaybackCursor) Handles wProject.evStopPlayback
        For Each ChannelData As ChannelData In Channels
            If ChannelData.IsAudioChannel Then
                ChannelData.AudioController.UpdateAutomatedProperties()
                With CType(ChannelData.TrackEventsCtrl, GFAudioTrackEventsCtrl)
                    .recordingEvents.Clear()
                End With
                ChannelData.TrackEventsCtrl.RemoveRecordingEvents()
                ChannelData.TrackEventsCtrl.Redraw()
            Else
                ChannelData.MidiController.UpdateAutomatedProperties()
            End If
        Next
    End Sub

#End Region

#Region "Timers"

    ''' <summary>
    ''' This runs on the VU meter timer. Each tick turns each audio track's averaged levels into dB
    ''' for the meters, grows recording events while recording, and re-applies automation while the
    ''' project plays and is not idle.
    ''' </summary>
    Private Sub PlaybackTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles VUMeterTimer.Tick
        If wProject IsNot Nothing Then
            Dim IsPlaying As Boolean = wProject.IsPlayingOrRecording And Not wProject.IsIdle 'Disable Automazione quando E' IDLE
            Dim IsRecording As Boolean = wProject.IsRecording

            For Each ChannelData As ChannelData In Channels
                Dim dBL As Double
                Dim dBR As Double
                If ChannelData.IsAudioChannel Then
                    With wProject.AudioChannel(ChannelData.ID).AudioEngineChannel
                        dBL = dB_Functions.Get_dB_from_Value(.AverageLevel_Left)
                        dBR = dB_Functions.Get_dB_from_Value(.AverageLevel_Right)
                        ' Falling levels only move halfway toward the new value each tick, while
                        ' rising levels jump straight up. For example, a previous -10 dB and a
                        ' steady new -30 dB show -20, then -25, then -27.5 on the following ticks.
                        If dBL < ChannelData.prev_dBL Then
                            'Questo effetto "caduta" funziona solo quando il grafico viene visualizzato alla velocità nominale (1 campione = 1 frame). Per per ora funziona.
                            dBL = (ChannelData.prev_dBL + dBL) / 2 'Incrementa VELOCITA caduta meter solo se dBL è al minimo.. Così se c'è un suono sostenuto la decrementazione non viene incrementata.
                        End If
                        If dBR < ChannelData.prev_dBR Then
                            dBR = (ChannelData.prev_dBR + dBR) / 2
                        End If
                        ChannelData.prev_dBL = dBL
                        ChannelData.prev_dBR = dBR
                        ' The averaged levels are cleared after reading, so the next tick's values
                        ' are measured from scratch.
                        .Clear_AverageLevel()
                    End With
                    ' Tracks that are not record-armed send -100 dB to the recording meters.
                    Dim dB_Rec_L As Double = -100
                    Dim dB_Rec_R As Double = -100


                    'Automatic Track - RECORDING
                    If ChannelData.AudioChannel.Record Then
                        If IsRecording Then
                            ' On-screen recording events grow only while the project records, but
                            ' input levels are metered for any armed track.
                            ChannelData.TrackEventsCtrl.UpdateRecordingEvents()
                        End If
                        With wProject.AudioChannel(ChannelData.ID).AudioEngineChannel
                            dB_Rec_L = dB_Functions.Get_dB_from_Value(.REC_AverageLevel_Left)
                            dB_Rec_R = dB_Functions.Get_dB_from_Value(.REC_AverageLevel_Right)
                            If dB_Rec_L < ChannelData.prev_RECdBL Then
                                dB_Rec_L = (ChannelData.prev_RECdBL + dB_Rec_L) / 2
                            End If
                            If dB_Rec_R < ChannelData.prev_RECdBR Then
                                dB_Rec_R = (ChannelData.prev_RECdBR + dB_Rec_R) / 2
                            End If
                            ChannelData.prev_RECdBL = dB_Rec_L
                            ChannelData.prev_RECdBR = dB_Rec_R
                            .Clear_RecAverageLevel()
                        End With
                    End If
                    ChannelData.AudioController.SetVUMeterValue(dBL, dBR, dB_Rec_L, dB_Rec_R)
                End If ' IsAudioChannel

                'UpdateAutomatedProperties deve far anche il refresh degli eventi nella traccia (BARRE VOLUME). 
                'Attualmente il calcolo delle barre è fatto all'interno di UpdateAutomatedProperties dai vari controlli Channel
                If IsPlaying Then
                    ' While playing, automation follows the playhead on every tick. MIDI tracks
                    ' reach this step as well, though they get no meter values above.
                    If ChannelData.IsAudioChannel Then
                        ChannelData.AudioController.UpdateAutomatedProperties()
                    Else
                        ChannelData.MidiController.UpdateAutomatedProperties()
                    End If
                End If

            Next
        End If
    End Sub

#End Region

#Region "Rules"

    ''' <summary>
    ''' Rebuilds both ruler fonts in pixel units at the DPI-scaled size, and scales the pen width.
    ''' Each call scales the current font size again, so repeated calls compound. If an exception
    ''' occurs, any font not yet replaced stays as it was.
    ''' </summary>
    Private Sub ScaleToDPI_Ruler()

        Try
            RulerTimeCaptionFont = New Font(RulerTimeCaptionFont.Name.ToString, DPI.ScaleY(RulerTimeCaptionFont.Size), RulerTimeCaptionFont.Style, GraphicsUnit.Pixel)
            RulerTimeCaptionFontBold = New Font(RulerTimeCaptionFontBold.Name.ToString, DPI.ScaleY(RulerTimeCaptionFontBold.Size), RulerTimeCaptionFontBold.Style, GraphicsUnit.Pixel)
        Catch ex As Exception

        End Try

        RulerPen.Width = DPI.ScaleX(1)
    End Sub

    ''' <summary>
    ''' Paints the ruler's tick lines and captions. As a side effect it fills ViewGridXPos, one byte
    ''' per pixel from EventsStartX: 0 for no line, or the level 1 to 3 of the line at that pixel.
    ''' The view is split into segments at each time signature change after the starting one, and
    ''' each segment uses its own TimeSignatureView.
    ''' </summary>
    Private Sub UpdateRuler(ByVal e As PaintEventArgs)
        ' Every paint starts from an empty map, so grid positions from an earlier scroll or zoom
        ' never remain.
        Array.Clear(ViewGridXPos, 0, ViewGridXPos.Count)

        Dim StartDrawX As Integer = EventsStartX
        Dim StartBeat As Double = 0
        Dim pvTimeSignatureView As Project.Project_Settings.TimeSignatureView = Nothing
        Dim t As Integer

        With wProject.TimeSignatureList
            ' Takes the first entry whose BeatN is at or before ViewBeatPos. Raising t inside the
            ' For and leaving at once leaves t on the entry after it, where the segment loop below
            ' continues.
            For t = 0 To .Count - 1
                If .Item(t).BeatN <= ViewBeatPos Then
                    StartBeat = .Item(t).BeatN
                    pvTimeSignatureView = wProject.Settings.TimeSignatureViewSettings(.Item(t).ID)
                    t += 1
                    Exit For
                End If
            Next
        End With

        ' If no entry starts at or before the view, there is no signature to draw with, so
        ' painting throws.
        If pvTimeSignatureView Is Nothing Then
            Throw New Exception("UpdateRuler::TimeSignatureList is empty")
        End If
        Dim pvLstCaptionCoordinates As New List(Of pvRulerCaptionData)
        ' Last visible beat: the event area width divided by pixels per beat, plus the first
        ' visible beat. For example, a width of 900, EventsStartX 100, 20 pixels per beat and a
        ' view at beat 8 give 48.
        Dim EndBeatPos As Double = ViewBeatPos + ((CType(GfControlContainer1, Control).Width - EventsStartX) / ViewPixelsPerBeat)

        Dim pvSampleFromBeatN As Int32 = 0

        Dim PrevRectX As Integer = -1000
        With wProject.TimeSignatureList
            ' The loop runs once per remaining time signature entry, plus a final pass when t
            ' equals Count; that pass ends its segment one beat past the visible end.
            Do While t <= .Count
                Dim NextBeatPos As Double = EndBeatPos + 1
                ' This holds the view of the entry where the next segment begins. It is swapped in
                ' once the current segment has been drawn.
                Dim PrevTimeSignatureView As Project.Project_Settings.TimeSignatureView
                If t < .Count Then
                    NextBeatPos = .Item(t).BeatN
                    PrevTimeSignatureView = wProject.Settings.TimeSignatureViewSettings(.Item(t).ID)
                End If

                ' Levels are drawn from coarsest (3) to finest (1). A map slot is written only
                ' while it is still 0, so when two levels fall on the same pixel the coarser one
                ' is kept.
                For I As Integer = 3 To 1 Step -1
                    Dim BeatStep As Double
                    Dim StartY As Integer
                    Select Case I
                        Case 1 'Beat
                            BeatStep = ViewGridStepBeats
                            StartY = CInt(RulerPanel.ClientRectangle.Height * 0.8)
                            If (ViewGridStepBeats * ViewPixelsPerBeat) < 4 Then
                                BeatStep = 0 'disable view if distance <4 pixels
                            End If
                        Case 2 'Misure grandi
                            BeatStep = pvTimeSignatureView.HPenBeats
                            StartY = CInt(RulerPanel.ClientRectangle.Height * 0.7)
                            If (pvTimeSignatureView.HPenBeats * ViewPixelsPerBeat) < 4 Then
                                BeatStep = 0 'disable view if distance <4 pixels
                            End If
                        Case 3 'Pen3
                            BeatStep = pvTimeSignatureView.HPen2Beats
                            StartY = CInt(RulerPanel.ClientRectangle.Height * 0.5)
                    End Select
                    ' A step of 0 means the level is off in this segment, which also keeps the For
                    ' below from stepping by zero.
                    If BeatStep <> 0 Then
                        Dim Beat1 As Double
                        If ViewBeatPos > StartBeat Then
                            ' The first line is aligned to this segment's grid: the last multiple
                            ' of BeatStep, counted from StartBeat, at or before the view start.
                            ' For example, StartBeat 0, BeatStep 4 and ViewBeatPos 10.5 give
                            ' Int(2.625) * 4 = 8. Its pixel is negative and is skipped, so drawing
                            ' starts at beat 12.
                            Beat1 = Int((ViewBeatPos - StartBeat) / BeatStep) * BeatStep
                            Beat1 += StartBeat
                        Else
                            Beat1 = StartBeat
                        End If
                        PrevRectX = -100000
                        ' The upper bound is the beat where the next segment starts, or one beat
                        ' past the view for the last segment.
                        For LineBeat As Double = Beat1 To NextBeatPos Step BeatStep 'Disegna Linee verticali
                            Dim X1 As Integer = CInt((LineBeat - ViewBeatPos) * ViewPixelsPerBeat)
                            If X1 >= 0 Then
                                ' Once a line passes the end of the pixel map, every later line of
                                ' this level would too, so this level stops here.
                                If X1 > ViewGridXPos.GetUpperBound(0) Then
                                    Exit For
                                End If
                                If ViewGridXPos(X1) = 0 Then
                                    ViewGridXPos(X1) = CByte(I)
                                End If
                                X1 += StartDrawX
                                ' Within one level, a line less than 5 pixels after the last drawn
                                ' one is not drawn, but its map slot and caption are still
                                ' recorded.
                                If (X1 - PrevRectX) > 4 Then
                                    e.Graphics.DrawLine(RulerPen, X1, StartY, X1, RulerPanel.ClientRectangle.Height)
                                    PrevRectX = X1
                                End If
                                ' Only levels 2 and 3 get captions. In minutes-seconds format the
                                ' caption's time is worked out now: the MIDI clock's sample
                                ' position for the beat, divided by AE.SampleRate.
                                If I > 1 Then
                                    'Caption Text
                                    Dim pvCurrCoord As New pvRulerCaptionData(X1, LineBeat, I)

                                    If wProject.TrackEditorSettings.RulerFormat = frmTrackEditorSettings.RulerFormatEnum.MinutesSecs Then
                                        pvCurrCoord.Secs = wProject.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(LineBeat, pvSampleFromBeatN) / AE.SampleRate
                                    End If

                                    pvLstCaptionCoordinates.Add(pvCurrCoord)

                                End If
                            End If
                        Next
                    End If
                Next
                pvTimeSignatureView = PrevTimeSignatureView
                StartBeat = NextBeatPos
                t += 1
            Loop
        End With
        ' Sorting uses the caption type's own comparison, so the overlap check below walks the
        ' captions in that fixed order rather than in drawing order.
        pvLstCaptionCoordinates.Sort()
        For t = 0 To pvLstCaptionCoordinates.Count - 1
            Dim cD As pvRulerCaptionData = pvLstCaptionCoordinates.Item(t)
            Dim RulerFont As Font = RulerTimeCaptionFont
            Dim Caption As String
            If Me.wProject.TrackEditorSettings.RulerFormat = frmTrackEditorSettings.RulerFormatEnum.BarBeats Then
                Dim strBold As Boolean
                Caption = wProject.Util.GetBarBeatsCaption(cD.Value, strBold)
                If strBold Then
                    RulerFont = RulerTimeCaptionFontBold
                End If
                ' In bar-beat format, the bold flag from GetBarBeatsCaption both picks the font
                ' and sizes the caption with it. Minutes-seconds captions always use the regular
                ' font.
                cD.TextSize = e.Graphics.MeasureString(Caption, RulerFont)

            Else
                Caption = GetMinutesSecsCaption(cD.Secs, False, False)
                cD.TextSize = e.Graphics.MeasureString(Caption, RulerTimeCaptionFont)
            End If
            Dim tmpDisplayText As Boolean = True


            ' A caption is shown only if it overlaps none of the captions already shown before it
            ' in sorted order. Captions that were skipped do not block later ones.
            For tCheck As Integer = t - 1 To 0 Step -1 'Il PROBLEMA è che intersect, senza ordine ritorna un risultato che dipende dall'ordine in cui elabora la lista di elementi. 
                'Controllo dall'elemento attuale alla lista, perchè le strutture successive potrebbero non essere già state visualizzate, in quanto possono presentare al loro interno strutture visualizzate prima, ma Non Dopo.
                Dim currCoord = pvLstCaptionCoordinates.Item(tCheck)
                If currCoord.Displayed Then
                    If cD.Intersects(currCoord) Then
                        tmpDisplayText = False
                        Exit For
                    End If
                End If
            Next

            If tmpDisplayText Then
                ' Captions sit at the top of the ruler. Tick lines fill the lower part, starting
                ' at 50%, 70% or 80% of its height.
                e.Graphics.DrawString(Caption, RulerFont, Brushes.Black, cD.X, 2)
                cD.Displayed = True
            End If

        Next

    End Sub

    ''' <summary>
    ''' The ruler content is drawn first, then a gold frame and a gray line one pixel above the
    ''' bottom edge are drawn over it.
    ''' </summary>
    Private Sub RulerPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RulerPanel.Paint

        UpdateRuler(e)

        e.Graphics.DrawRectangle(Pens.Gold, RulerPanel.ClientRectangle)
        e.Graphics.DrawLine(Pens.DimGray, 0, RulerPanel.ClientRectangle.Height - 1, RulerPanel.ClientRectangle.Width, RulerPanel.ClientRectangle.Height - 1)

    End Sub

#End Region

#Region "Syncro"

    ''' <summary>
    ''' Clicks on the container's own background move the playback cursor; a click inside any child
    ''' control's rectangle is left to that control.
    ''' </summary>
    Private Sub GfControlContainer1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GfControlContainer1.MouseDown
        For Each CurrControl As GFControlClass In GfControlContainer1.ChildControls
            If CurrControl.Rect.Contains(e.X, e.Y) Then
                Exit Sub
            End If
        Next
        evClickPlaybackCursor(Nothing, e.X)
    End Sub

    ''' <summary>
    ''' Paints a track's vertical grid lines inside the clip rectangle, reading ViewGridXPos as
    ''' filled by the last ruler paint. A line is drawn only where the map holds a level that
    ''' GridView enables, and at least 9 pixels after the last line drawn here, so dense grids thin
    ''' out.
    ''' </summary>
    Private Sub evPaintGrid(Sender As GFTrackEventsCtrlParentClass, e As PaintEventArgs)
        Dim LastPaintX As Integer = -1000
        Dim StartY As Integer = Sender.Rect.Y + 1
        Dim EndY As Integer = Sender.Rect.Bottom
        Dim StartX As Integer = e.ClipRectangle.X
        ' Pixels left of the event area have no map entry, so scanning starts at EventsStartX.
        If (StartX - EventsStartX) < 0 Then StartX = EventsStartX
        For X As Integer = StartX To e.ClipRectangle.Right
            Dim I As Integer = X - EventsStartX
            If (ViewGridXPos(I) > 0) _
                AndAlso ((wProject.Settings.GridView(ViewGridXPos(I))) _
                    AndAlso ((X - LastPaintX) > 8)) Then 'altrimenti <10 è meglio
                e.Graphics.DrawLine(ViewGridPens(ViewGridXPos(I)), X, StartY, X, EndY)
                LastPaintX = X
            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns a control X into a beat and, when AlignXValue is non-zero, snaps it down to a multiple
    ''' of AlignXValue. For example, EventsStartX 100, 20 pixels per beat, a view at beat 8 and X
    ''' 170 give 11.5, which an AlignXValue of 4 snaps to 8.
    ''' </summary>
    Private Sub evClickPlaybackCursor(ByVal Sender As Object, ByVal X As Integer)
        Dim NewPos As Double = ((X - EventsStartX) / ViewPixelsPerBeat) + ViewBeatPos
        If AlignXValue <> 0 Then
            NewPos = Int(NewPos / AlignXValue) * AlignXValue
        End If
        PlaybackCursor.SetPosition(NewPos)
    End Sub

    ''' <summary>
    ''' While the project plays or records, presses on the ruler are ignored, so the cursor can only
    ''' be placed from here when the transport is stopped.
    ''' </summary>
    Private Sub RulerPanel_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RulerPanel.MouseDown
        If Project.IsPlayingOrRecording Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' Moving with the left button held keeps placing the cursor under the mouse, so the cursor can
    ''' be dragged along the ruler.
    ''' </summary>
    Private Sub RulerPanel_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RulerPanel.MouseMove
        If Project.IsPlayingOrRecording Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' Releasing the button sets the position once more at the release point. Unlike press and
    ''' move, this step does not check the transport state.
    ''' </summary>
    Private Sub RulerPanel_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RulerPanel.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Left Then
            evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' When follow-cursor is on and auto-scroll is not suspended, a cursor that leaves the visible
    ''' beat range asks the timer thread to scroll, through a command written into
    ''' frmThreadTimer.Tag under frmThreadTimer_Lock. Otherwise the tracks are refreshed in place.
    ''' Every change is also sent to the video side as a position in seconds.
    ''' </summary>
    Private Sub PlaybackCursor_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean) Handles PlaybackCursor.PositionChanged

        If wProject.TrackEditorSettings.FollowCursor And Not EvHandling_CancelAutoScroll Then
            SyncLock frmThreadTimer_Lock
                If (NewPos < ViewBeatPos) _
                    Or (NewPos > (ViewBeatPos + ((CType(GfControlContainer1, Control).Width - EventsStartX) / ViewPixelsPerBeat))) Then
                    ' An off-screen cursor with scrolling disabled and no recording in progress
                    ' causes neither a scroll nor a track refresh.
                    If HScrollBar1.Enabled Or Project.IsRecording Then
                        ' The view is placed two beats before the cursor, and CInt rounds the
                        ' beat. For example, a cursor at 34.7 asks for scroll value 33.
                        Dim NewBeat As Double = NewPos - 2
                        frmThreadTimer.Tag = "ChangeHScrollValue/" & CInt(NewBeat)
                    End If
                Else

                    UpdateAllChannelsEvents(True)

                End If
            End SyncLock
        Else
            UpdateAllChannelsEvents(True)
        End If

        Dim TEMP_SampleDiff As Integer = 0
        ' Beats become seconds through the MIDI clock's sample position divided by AE.SampleRate.
        ' The value returned in the second argument is not used here.
        Dim NewPosSecs As Double = wProject.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(NewPos, TEMP_SampleDiff) / AE.SampleRate
        wProject_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PosChanged, New Project.Project_VideoInfo.MessageData_PosChanged(NewPosSecs))

    End Sub

    ''' <summary>
    ''' Recomputes the scroll range from the project length, measuring the event area from the first
    ''' track only. Then, unless a zoom change is in progress, it moves the zoom trackbar to match
    ''' the current pixels per beat.
    ''' </summary>
    Private Sub wProject_ProjectLengthChanged(ByVal Sender As Object) Handles wProject.ProjectLengthChanged
        Dim ProjectLength As Double = wProject.Util.GetProjectLength

        Dim ScreenEventsWidth As Integer = 0
        ' With no tracks the width stays 0, and scrolling is disabled below.
        For Each ChData As ChannelData In Channels
            ScreenEventsWidth = CType(GfControlContainer1, Control).Width - ChData.TrackEventsCtrl.Rect.X
            Exit For
        Next
        If ProjectLength > 0 Then
            If ScreenEventsWidth > 0 Then
                ' The range reaches 16 beats past the project end. For example, a 100-beat project
                ' at 10 pixels per beat needs 1160 pixels, so on an 800-pixel area the maximum
                ' becomes 116 and scrolling is enabled.
                If (ProjectLength + 16) * ViewPixelsPerBeat > ScreenEventsWidth Then
                    HScrollBar1.Maximum = ProjectLength + 16
                    HScrollBar1.Enabled = True
                Else
                    HScrollBar1.Value = 0
                    HScrollBar1.Enabled = False
                End If
            Else
                HScrollBar1.Value = 0
                HScrollBar1.Enabled = False
            End If
        Else
            HScrollBar1.Enabled = False
        End If

        If Not UpdateZoom_IgnoreTrackBarFLAG Then
            'Traccia zoom senza modificare PixelPerBeat
            Dim ZoomList As List(Of Double) = pv_GenerateZoomList()
            ' The trackbar runs opposite to the ascending list: index 0 (fewest pixels per beat)
            ' maps to 100 and the last index maps to 0. For example, index 2 of 11 entries gives 1
            ' - 2/10 = 0.8, so 80.
            Dim ZoomIndex As Integer = Util.ListFindNearestItem.FindNearestDouble(ZoomList, ViewPixelsPerBeat)
            Dim RatioZoom = (1 - (ZoomIndex / (ZoomList.Count - 1)))
            ' A non-Nothing Tag makes trkZoom_Scroll ignore the ValueChanged raised by this
            ' assignment, so the zoom is not applied again.
            trkZoom.Tag = New Object
            trkZoom.Value = FixBound(100 * RatioZoom, 0, 100)
            trkZoom.Tag = Nothing
        End If

    End Sub

    ''' <summary>
    ''' This is the reverse of the trackbar sync: a trackbar value picks a list entry counted from
    ''' the top. The Double-to-Integer assignment rounds to nearest, with ties to even. For example,
    ''' 11 entries and Zoom 75 give 10 * 0.25 = 2.5, which becomes index 2.
    ''' </summary>
    Private Function GetPixelsPerBeat(ByVal Zoom As Integer) As Double
        Dim ZoomList As List(Of Double) = pv_GenerateZoomList()
        Dim RatioZoom As Double = (1 - (Zoom / 100))
        Dim NewZoomIndex As Integer = ((ZoomList.Count - 1) * RatioZoom)
        Return ZoomList.Item(NewZoomIndex)
    End Function

    ''' <summary>
    ''' Builds the ascending list of allowed pixels-per-beat values. Starting from MaxPixelsPerBeat,
    ''' it adds each halving plus three quarters of it, down to a floor. The floor is the lower of
    ''' MinPixelsPerBeat and the value that fits the whole project on the primary screen's working
    ''' width.
    ''' </summary>
    Private Function pv_GenerateZoomList() As List(Of Double)
        Dim projectLength As Double = wProject.Util.GetProjectLength

        Dim newPixelsPerBeat As Double = MaxPixelsPerBeat

        Dim ScreenEventsWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
        ScreenEventsWidth -= (EventsStartX + DPI.ScaleX(80))

        ' With a project length of 0 and a positive width this gives infinity, so the floor falls
        ' back to MinPixelsPerBeat.
        Dim minPixelPerBeat As Double = ScreenEventsWidth / projectLength

        If minPixelPerBeat > MinPixelsPerBeat Then
            minPixelPerBeat = MinPixelsPerBeat
        End If
        Dim ZoomList As New List(Of Double)

        Dim v As Double = newPixelsPerBeat
        ' For example, with MaxPixelsPerBeat 64 and a floor of 10, this adds 64, 48, 32, 24, 16
        ' and 12, and stops at v = 8. The 12 is then replaced by the floor, giving 10, 16, 24, 32,
        ' 48, 64 after sorting.
        Do
            ZoomList.Add(v)
            ' ((2v) - v/2) / 2 equals 0.75v, the step between v and its half.
            Dim half As Double = ((v * 2) - (v / 2)) / 2
            ZoomList.Add(half)
            v /= 2
        Loop Until v < minPixelPerBeat
        ' The last three-quarter value is dropped whichever side of the floor it lies on, and the
        ' floor itself becomes the smallest entry.
        ZoomList.RemoveAt(ZoomList.Count - 1)
        ZoomList.Add(minPixelPerBeat)
        ZoomList.Sort()
        Return ZoomList
    End Function

    ''' <summary>
    ''' Applies a new zoom from the trackbar while keeping the playback cursor at the same screen X.
    ''' The flag stops wProject_ProjectLengthChanged from pushing a value back into the trackbar
    ''' during the change.
    ''' </summary>
    Private Sub trkZoom_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkZoom.ValueChanged, trkZoom.Scroll
        If trkZoom.Tag IsNot Nothing Then Return 'Evita che aggiornamenti al trackbar interni al programma causino l'aggiornamento delle traccie. Questo controllo dovrebbe essere ridondante 'base
        UpdateZoom_IgnoreTrackBarFLAG = True

        Dim CursorBeat As Double = PlaybackCursor.Position
        Dim DeltaX As Double = CursorBeat - ViewBeatPos
        Dim EvenControlX As Integer
        ' This is the cursor's pixel offset from the view start. A cursor left of the view counts
        ' as 0, so the view will then start at the cursor.
        If DeltaX >= 0 Then
            EvenControlX = CInt(DeltaX * ViewPixelsPerBeat)
        Else
            EvenControlX = 0
        End If

        Dim NewPixelsPerBeat As Double = GetPixelsPerBeat(trkZoom.Value)
        ViewPixelsPerBeat = NewPixelsPerBeat
        ' This only sets the new pixels per beat on the tracks. The full redraw comes either from
        ' the scroll change or from the UpdateZoom call at the end.
        UpdateZoom(False)
        ' The scroll range must be recomputed for the new zoom before the scroll value is set
        ' below.
        wProject_ProjectLengthChanged(Me)
        UpdateZoom_IgnoreTrackBarFLAG = False

        ' This scroll start puts the cursor back at the same pixel. For example, cursor 20, view
        ' 16 and 10 pixels per beat give 40 pixels; at 20 pixels per beat the view moves to 20 - 2
        ' = 18.
        Dim NewHScrollBarVal_Beats As Double = CursorBeat - (EvenControlX / ViewPixelsPerBeat)
        If NewHScrollBarVal_Beats < 0 Then
            NewHScrollBarVal_Beats = 0
        End If
        Dim NewHScrollBarVal As Integer = CInt(NewHScrollBarVal_Beats)
        ' A cursor put past the end of the scroll range stops the view at that end.
        If NewHScrollBarVal > HScrollBar1.Maximum Then NewHScrollBarVal = Int(HScrollBar1.Maximum)
        ' When scrolling is disabled or the value already matches, nothing else refreshes the
        ' tracks, so they are redrawn by the call at the end.
        If HScrollBar1.Enabled Then
            If HScrollBar1.Value <> NewHScrollBarVal Then
                HScrollBar1.Value = NewHScrollBarVal 'Il refresh avverrà con l'evento valueChanged/t 
                Exit Sub
            End If
        End If
        UpdateZoom()
    End Sub

    ''' <summary>
    ''' Resets to DefaultPixelsPerBeat. Unlike the trackbar path, the cursor is not kept in place;
    ''' the trackbar is resynced by wProject_ProjectLengthChanged.
    ''' </summary>
    Private Sub btnZoom100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnZoom100.Click
        ViewPixelsPerBeat = DefaultPixelsPerBeat
        UpdateZoom()
        wProject_ProjectLengthChanged(Me)
    End Sub

    ''' <summary>
    ''' Same steps as btnZoom100_Click, but with a fixed 0.5 pixels per beat.
    ''' </summary>
    Private Sub btnZoomDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ViewPixelsPerBeat = 0.5
        UpdateZoom()
        wProject_ProjectLengthChanged(Me)
    End Sub

    ''' <summary>
    ''' Pushes ViewPixelsPerBeat into every track. With RedrawControls, the ruler is refreshed first
    ''' so ViewGridXPos matches the new zoom before the tracks rebuild their events and redraw their
    ''' grids. The video panel is invalidated when a video file is loaded.
    ''' </summary>
    Private Sub UpdateZoom(Optional ByVal RedrawControls As Boolean = True)
        Dim ZoomSameAudioControls As Boolean = True
        If RedrawControls Then
            RulerPanel.Refresh()
        End If
        For Each ChData As ChannelData In Channels
            With ChData
                .TrackEventsCtrl.PixelsPerBeat = ViewPixelsPerBeat
                If RedrawControls Then
                    .TrackEventsCtrl.UpdateEvents()
                    .TrackEventsCtrl.Redraw()
                End If

            End With
        Next
        If ZoomSameAudioControls And RedrawControls Then
            If Project.Video.HasVideoFile Then
                PanelVideo.Invalidate()
            End If
        End If
    End Sub

#End Region

#Region "Video"

#Region "Video Bar Functions"

    ''' <summary>
    ''' Draws a translucent circle 60 pixels wide centered on x, y, with left/right and/or up/down
    ''' arrow outlines inside. Each arrow fits a 15-pixel square (60 × 0.25) set 3 pixels (60 ×
    ''' 0.05) in from the circle's edge.
    ''' </summary>
    Private Sub DrawMiddleMB_Box(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal DrawHorizontal As Boolean, ByVal DrawVertical As Boolean)
        Dim DefaultRectSize As Double = 60
        Dim DefaultRectSizeScale As Double = 0.25 'dimensione percentuale delle frecce.. 0.5 sarebbe metà del rettangolo?
        Dim BorderExtra As Double = 0.05
        Dim pRect As New RectangleF(0, 0, DefaultRectSize, DefaultRectSize)
        pRect.X = x - (DefaultRectSize / 2)
        pRect.Y = y - (DefaultRectSize / 2)
        ' Static: the brush is created on the first call and reused by every later call.
        Static FrmVideo_SyncBrush As New SolidBrush(Color.FromArgb(80, Color.DimGray))
        g.FillEllipse(FrmVideo_SyncBrush, pRect)
        ' Anti-aliasing is switched on only after the fill, so the fill uses whatever smoothing
        ' mode the Graphics already had.
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawEllipse(Pens.Gray, pRect)

        If DrawHorizontal Then
            Dim pDir As New RectangleF

            pDir.Width = (DefaultRectSize * DefaultRectSizeScale)
            pDir.Height = (DefaultRectSize * DefaultRectSizeScale)
            pDir.X = pRect.X + (DefaultRectSize * BorderExtra)
            pDir.Y = pRect.Y + ((DefaultRectSize / 2) - (pDir.Height / 2))

            'Arrow Left
            DrawTriangle(g, New Point(pDir.X, pDir.Y + (pDir.Height / 2)), New Point(pDir.Right, pDir.Top), New Point(pDir.Right, pDir.Bottom))

            pDir.X = pRect.Right - (DefaultRectSize * BorderExtra) - pDir.Width

            'Arrow Right
            DrawTriangle(g, New Point(pDir.Right, pDir.Y + (pDir.Height / 2)), New Point(pDir.Left, pDir.Top), New Point(pDir.Left, pDir.Bottom))
        End If
        If DrawVertical Then
            Dim pDir As New RectangleF

            pDir.Width = (DefaultRectSize * DefaultRectSizeScale)
            pDir.Height = (DefaultRectSize * DefaultRectSizeScale)
            pDir.X = pRect.X + ((DefaultRectSize / 2) - (pDir.Width / 2))
            pDir.Y = pRect.Y + (DefaultRectSize * BorderExtra)

            'Arrow Up
            DrawTriangle(g, New Point(pDir.X + (pDir.Width / 2), pDir.Top), New Point(pDir.Left, pDir.Bottom), New Point(pDir.Right, pDir.Bottom))

            pDir.Y = pRect.Bottom - (DefaultRectSize * BorderExtra) - pDir.Height

            'Arrow Down
            DrawTriangle(g, New Point(pDir.X + (pDir.Width / 2), pDir.Bottom), New Point(pDir.Left, pDir.Top), New Point(pDir.Right, pDir.Top))
        End If
    End Sub

    ''' <summary>
    ''' Outlines a triangle. A faint shadow is drawn one pixel down and right without anti-aliasing,
    ''' then an anti-aliased black border goes on top. The pens are created on the first call, with
    ''' the DPI scale in effect at that time. SmoothingMode is left at Default, whatever it was on
    ''' entry.
    ''' </summary>
    Private Sub DrawTriangle(ByVal g As Graphics, ByVal p1 As Point, ByVal p2 As Point, ByVal p3 As Point)
        Static FrmVideo_SyncPen_Border As Pen = Nothing
        Static FrmVideo_SyncPen_Shadow As Pen = Nothing
        If FrmVideo_SyncPen_Border Is Nothing Then
            FrmVideo_SyncPen_Border = New Pen(Color.Black, DPI.ScaleX(1))
            FrmVideo_SyncPen_Shadow = New Pen(Color.FromArgb(50, 20, 20, 20), FrmVideo_SyncPen_Border.Width)
        End If
        g.SmoothingMode = Drawing2D.SmoothingMode.Default
        ' The shift is undone right after the shadow, so the border lands exactly on the given
        ' points.
        g.TranslateTransform(1, 1)
        g.DrawLine(FrmVideo_SyncPen_Shadow, p1, p2)
        g.DrawLine(FrmVideo_SyncPen_Shadow, p2, p3)
        g.DrawLine(FrmVideo_SyncPen_Shadow, p3, p1)
        g.TranslateTransform(-1, -1)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.DrawLine(FrmVideo_SyncPen_Border, p1, p2)
        g.DrawLine(FrmVideo_SyncPen_Border, p2, p3)
        g.DrawLine(FrmVideo_SyncPen_Border, p3, p1)
        g.SmoothingMode = Drawing2D.SmoothingMode.Default
    End Sub

#End Region

    ''' <summary>
    ''' Setting a new bitmap disposes the one held before, so callers must not keep using the old
    ''' instance. Assigning the same instance again would dispose the bitmap that is then kept.
    ''' </summary>
    Private Property VideoBar_CacheBitmap() As Bitmap
        Get
            Return wVideoBar_CacheBitmap
        End Get
        Set(ByVal value As Bitmap)
            If wVideoBar_CacheBitmap IsNot Nothing Then
                wVideoBar_CacheBitmap.Dispose()
            End If
            wVideoBar_CacheBitmap = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Reports only whether a video form object is currently held.
    ''' </summary>
    Public Function IsVideoVisible() As Boolean Implements Project.ProjectInterfaces.iTrackEditorForm.IsVideoVisible
        Return (Not wfrmVideo Is Nothing)
    End Function

End Class
