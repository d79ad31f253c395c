''' <summary>
''' Declares only events, no methods, through which a track event control reports mouse actions to
''' whatever handles them. These cover clearing and changing the selection, and right-clicks on
''' events, the grid, automation points and automation lines. They also cover playback cursor
''' clicks, grid painting, and the start of drags that brush, select, move, resize either edge, fade
''' in, fade out or move an automation point. Events are given by Long IDs and positions by integer
''' X and Y. Sender types differ: evStartSelection passes no sender, evSelectionChanged leaves both
''' arguments untyped, and the fade events send a GFWaveformCtrl.
''' </summary>
Public Interface iGFTrackEventCtrl

    Event evClearSelection()
    Event evSelectionChanged(ByVal Sender, ByVal SelectedEvent)
    Event evRightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)

    Event evStartBrush(ByVal Sender As Object, ByVal X As Integer, ByVal Y As Integer)
    Event evStartSelection(ByVal X As Integer, ByVal Y As Integer)
    Event evStartMove(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evStartResizeLeft(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evStartResizeRight(ByVal Sender As Object, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evClickPlaybackCursor(ByVal Sender As Object, ByVal X As Integer)

    Event evPaintGrid(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal e As System.Windows.Forms.PaintEventArgs)
    Event evStartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
    Event evStartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
    Event evStartAutomationMove(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evAutomationPointRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long)
    Event evAutomationLineRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
    Event evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal X As Integer, ByVal Y As Integer)

End Interface
