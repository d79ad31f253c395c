' Handles the track editor form's mouse-cancel, drag-and-drop, timer, channel-pruning, zoom,
' brush, DPI and context-menu tasks. DragOver stores the channel under the cursor in
' pvDragDropChannelID, DragEnter resets it to -1, and DragDrop adds the files to that channel.
' MouseHandlingMode selects which temporary per-channel offsets pvCancelCurrentAction zeroes
' before redrawing. Scroll requests arrive as text in frmThreadTimer.Tag and are applied on the
' timer tick under frmThreadTimer_Lock. Context menu items do nothing themselves; they only record
' their text and tag in GlobalContextMenu_ClickedItem for later reading.
Imports System.IO
Imports BriteRel
Imports Project.ProjectInterfaces
Imports TrackEditor.GFTrackEventsCtrlParentClass
Imports System.Threading
Imports AudioEngine
Imports GlobalDefinitions.Util

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements iTrackEditorForm

#Region "Persistent menu data"
#End Region

#Region "Vertical Move"
#End Region

#Region "Project Properties"
#End Region

#Region "Undo Current Action"
    ''' <summary>
    ''' Undoes an in-progress mouse operation by setting MouseHandlingMode to None and zeroing the
    ''' pending offsets that mode built up on each channel's track control, then redrawing, so
    ''' nothing of the drag is kept. With no operation active it clears the selection instead.
    ''' </summary>
    Private Sub pvCancelCurrentAction()


        Select Case MouseHandlingMode
            Case Is = MouseHandlingMode_Enum.None
                ' With no drag in progress, cancelling means deselecting everything through the
                ' main form's Select None handler.
                iMainFormObj.mnuSelectNone_Click(Me, Nothing)

            Case Is = MouseHandlingMode_Enum.SelectionBox
                MouseHandlingMode = MouseHandlingMode_Enum.None
                ' The selection box exists only on screen, so repainting the container is enough
                ' to remove it.
                Me.GfControlContainer1.Invalidate()

            Case Is = MouseHandlingMode_Enum.AutomationMovePoints
                MouseHandlingMode = MouseHandlingMode_Enum.None

                For Each CD As ChannelData In Me.Channels
                    ' Dropping the move zones and the horizontal and vertical deltas discards the
                    ' pending point move, because those values hold the whole uncommitted move.
                    CD.TrackEventsCtrl.AutomationEditor.MovePointZones = Nothing
                    CD.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                    CD.TrackEventsCtrl.AutomationEditor.MoveVertical_CaptionPointID = 0
                    CD.TrackEventsCtrl.AutomationEditor.MoveVertical_DifValue = 0
                Next
                Me.GfControlContainer1.Invalidate()

            Case Is = MouseHandlingMode_Enum.SetFadeIn, MouseHandlingMode_Enum.SetFadeOut
                MouseHandlingMode = MouseHandlingMode_Enum.None

                For Each CD As ChannelData In Me.Channels
                    Dim Changed As Boolean = False
                    If CD.IsAudioChannel Then
                        CD.TrackEventsCtrl.FadeIn_AddBeats = 0
                        CD.TrackEventsCtrl.FadeOut_AddBeats = 0
                        ' UpdateEvents runs before Redraw so the events are rebuilt with the
                        ' zeroed fade offsets before they are painted.
                        CD.TrackEventsCtrl.UpdateEvents()
                        CD.TrackEventsCtrl.Redraw()
                    End If
                Next

            Case Is = MouseHandlingMode_Enum.ResizeLeft, MouseHandlingMode_Enum.ResizeRight
' Target of the GoTo from MoveEvents, because a horizontal move is cancelled by the same zeroing
' of move and resize offsets.
ResizeLeftOrRight:
                MouseHandlingMode = MouseHandlingMode_Enum.None
                For Each CD As ChannelData In Me.Channels
                    ' The automation editor's horizontal offset is zeroed along with the track
                    ' control's, so automation points do not stay shifted after their events
                    ' return.
                    CD.TrackEventsCtrl.AutomationEditor.MoveHorizonal_AddBeats = 0
                    CD.TrackEventsCtrl.MoveHorizonal_AddBeats = 0
                    CD.TrackEventsCtrl.ResizeLeft_AddBeats = 0
                    CD.TrackEventsCtrl.ResizeRight_AddBeats = 0
                    CD.TrackEventsCtrl.UpdateEvents()
                    CD.TrackEventsCtrl.Redraw()
                Next

            Case Is = MouseHandlingMode_Enum.MoveEvents
                MouseHandlingMode = MouseHandlingMode_Enum.None

                ' Moves that are not vertical jump to the resize cleanup, which zeroes the
                ' horizontal move offsets.
                If Not Me.MoveEventsVertically Then GoTo ResizeLeftOrRight

                If VerticalMoveMode = WorkMode_Enum.Audio Then
                    For Each CD As ChannelData In Me.Channels
                        ' Only audio channels take part in an audio vertical move, and this check
                        ' keeps the DirectCast below from failing.
                        If Not CD.IsAudioChannel Then Continue For
                        Dim tCtrl As GFAudioTrackEventsCtrl = DirectCast(CD.TrackEventsCtrl, GFAudioTrackEventsCtrl)
                        ' Events gathered for the vertical move are discarded and the vertical
                        ' offset is set back to zero.
                        tCtrl.MoveVertical_ExtraEvents.Clear()
                        tCtrl.MoveVertical_AddValue = 0
                        CD.TrackEventsCtrl.UpdateEvents()
                        CD.TrackEventsCtrl.Redraw()
                    Next

                Else
                    Throw New Exception("TODO")

                End If


        End Select
    End Sub
#End Region


#Region "Drag/Drop handling"

#Region "Drop"
    ''' <summary>
    ''' Places the dropped files one after another on the channel chosen in DragOver, starting at
    ''' the beat under the drop point, and records them all as one undo step.
    ''' </summary>
    Private Sub GfControlContainer1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragDrop
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Exit Sub
        ' A drop is refused with a beep while recording; plain playback is stopped first so events
        ' can be added.
        If wProject.IsRecording Then Beep() : Exit Sub
        If wProject.IsPlayingOrRecording Then wProject.StopPlayback(False)
        Dim DropPoint As Point = Me.PointToClient(New Point(e.X, e.Y))
        ' tX is the drop point's offset inside the events area, measured from the container's left
        ' edge plus EventsStartX.
        Dim tX As Integer = DropPoint.X - (GfControlContainer1.Left + EventsStartX)
        Dim Files() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
        Dim FileCount As Integer = Files.Length - 1
        ' FileCount is the last index used, so at most ten files (0 to 9) are taken and the rest
        ' are ignored.
        If FileCount > 9 Then FileCount = 9

        Dim audioCh As Project.AudioChannel = wProject.AudioChannel(Me.pvDragDropChannelID)
        Dim U As New Project.UndoClass()
        Dim UndoStates_Added As Boolean = False
        U.ChannelID = Me.pvDragDropChannelID
        U.UndoType = BriteRel.UndoStateTypeENUM.Events
        U.Title = "add event(s)"
        ' Pixels are turned into beats: ViewBeatPos 8, tX 225 and 50 pixels per beat give 12.5;
        ' with AlignXValue 4 this becomes Int(3.125) * 4 = 12.
        Dim tPos As Double = Me.ViewBeatPos + tX / (ViewPixelsPerBeat)
        If AlignXValue <> 0 Then
            ' Snapping always rounds down to the grid multiple at or before the drop point.
            tPos = Int(tPos / AlignXValue) * AlignXValue
        End If
        For i As Integer = 0 To FileCount

            Dim AFI As AudioFileInfo = New AudioFileInfo(Files(i))
            ' An unreadable file shows its error and is skipped, and the next valid file starts
            ' where the previous valid one ended.
            If AFI.Valid = False Then
                MsgBox(AFI.ErrorString, MsgBoxStyle.Critical, "Error loading file")
                Continue For

            Else
                ' The channel's events are saved once, before the first valid file is added, so
                ' one undo returns the channel to its state before the drop. The event list stays
                ' locked from this point until the loop finishes.
                If UndoStates_Added = False Then
                    Dim BU As New Project.UndoState.EventsCopy()
                    BU.SaveState(Me.wProject, Me.pvDragDropChannelID)
                    U.States.Add(BU)
                    UndoStates_Added = True
                    audioCh.AudioEngineEvents.LockEventList()
                End If
                Dim WaveEvent As WaveEventClass = wProject.Edit.Events.AddAudioEvent( _
                    Me.pvDragDropChannelID, tPos, AFI, True)
                WaveEvent.Title = IO.Path.GetFileNameWithoutExtension(Files(i))
                ' The next file starts at this event's end beat, so the files are laid end to end
                ' with no gaps.
                tPos = WaveEvent.GetEndBeatN(Me.wProject.AudioEngineOBJ.MidiClock, 0)
            End If

        Next i
        audioCh.AudioEngineEvents.UnLockEventList()
        ' States has an entry only if at least one file was valid, so a drop of only invalid files
        ' adds no undo step and causes no refresh.
        If U.States.Count > 0 Then
            Me.wProject.Undo.AddUndo(U)

            Me.UpdateChannelEvents(pvDragDropChannelID)
            Me.wProject.RaiseEvent_ProjectLengthChanged(Me)
        End If
        U = Nothing
    End Sub

    Private Sub GfControlContainer1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragEnter
        ' No target channel is set until DragOver finds one under the cursor.
        pvDragDropChannelID = -1
    End Sub

    ''' <summary>
    ''' A file drop is accepted only over the events area of an audio channel of Input type; the
    ''' first matching channel in Channels sets the target ID. Anywhere else the effect is None and
    ''' the target is reset to -1, so a drop there does nothing.
    ''' </summary>
    Private Sub GfControlContainer1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles GfControlContainer1.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim PntAbs As Point = Me.PointToClient(New Point(e.X, e.Y))
            ' Y is made relative to PanelContainer so it is in the same coordinate space as the
            ' controls' Rect.
            Dim PntY As Integer = PntAbs.Y - Me.PanelContainer.Top
            Dim PntX As Integer = PntAbs.X
            For Each CD As ChannelData In Channels
                If Not CD.IsAudioChannel Then Continue For
                If CD.AudioChannel.Type <> Global.Project.AudioChannel.AudioChannelType.Input Then Continue For
                If CD.TrackEventsCtrl.Rect.Contains(PntX, PntY) Then
                    e.Effect = DragDropEffects.Copy
                    pvDragDropChannelID = CD.ID
                    Exit Sub
                End If
            Next
        End If
        pvDragDropChannelID = -1
        e.Effect = DragDropEffects.None
    End Sub

#End Region

#End Region


#Region "Form Timer"

    ''' <summary>
    ''' Runs the request stored in frmThreadTimer.Tag as "command/argument", then clears the Tag so
    ''' each request runs only once. Only "ChangeHScrollValue" has an action; any other command is
    ''' just cleared.
    ''' </summary>
    Private Sub frmThreadTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles frmThreadTimer.Tick
        SyncLock frmThreadTimer_Lock
            If frmThreadTimer.Tag Is Nothing Then Exit Sub
            Dim s() As String = Split(CStr(frmThreadTimer.Tag), "/")
            Select Case s(0)
                Case Is = "ChangeHScrollValue"
                    Dim tNewValue As Integer = CInt(s(1))
                    ' While recording, the maximum grows to the new value plus 20 so the view can
                    ' follow past the old end. When not recording the value is clamped: with
                    ' maximum 500 and value 530 it becomes 500, but while recording the maximum
                    ' becomes 550 and the value stays 530.
                    If tNewValue > Me.HScrollBar1.Maximum Then
                        If Project.IsRecording Then
                            Me.HScrollBar1.Maximum = tNewValue + 20
                        End If
                    End If
                    tNewValue = FixBound(tNewValue, 0, Me.HScrollBar1.Maximum)
                    HScrollBar1.Value = tNewValue
                    ' The scroll handler is called directly because setting Value in code does not
                    ' raise the Scroll event.
                    HScrollBar1_Scroll(Nothing, Nothing)
            End Select
            frmThreadTimer.Tag = Nothing
        End SyncLock
    End Sub
#End Region


#Region "Project events"

    ''' <summary>
    ''' Removes the controls of channels that should no longer be shown, then rebuilds the layout
    ''' and sizes once at the end.
    ''' </summary>
    Private Sub wProject_UpdateTracksView(ByVal Sender As Object) Handles wProject.UpdateTracksView
        ' Removing an item from Channels inside For Each would break the enumeration, so after
        ' each removal the scan starts over through RestartSearch. Exit Do is reached only after a
        ' full pass removes nothing.
        Do
            For Each Channel As ChannelData In Me.Channels
                ' Channels the project no longer holds (removed outside the editor, e.g. with the
                ' video) are removed, and so are listed channels marked not visible. If an ID
                ' appears twice, the last match decides.
                Dim Remove As Boolean = Not wProject.ChannelsOrder.Contains(Channel.ID)
                For Each CID As Long In wProject.ChannelsOrder
                    If Channel.ID = CID Then
                        Remove = Not wProject.Channel(CID).Visible
                    End If
                Next
                If Not Remove Then Continue For
                GfControlContainer1.RemoveControl(Channel.TrackEventsCtrl)
                GfControlContainer1.RemoveControl(Channel.TrackSettingsCtrl)
                GfControlContainer1.RemoveControl(Channel.Controller)
                Me.Channels.Remove(Channel)
                GoTo RestartSearch
            Next
            Exit Do
RestartSearch:
        Loop
        Me.UpdateChannelsControls()
        Me.frmTrackEditor_Resize(Nothing, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Zooms with the wheel: trkZoom moves by SmallChange times -Delta/10, clamped to its range.
    ''' One notch of 120 with SmallChange 1 lowers the value by 12. A click more than 200 ms after
    ''' the previous one switches between the default zoom and the maximum.
    ''' </summary>
    Private Sub frmTrackEditor_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' Static keeps the time of the last click between calls; it starts at 0, so the first
        ' click always counts as separate.
        Static ZoomWheelStartTick As Integer
        If e.Clicks >= 1 Then
            If (System.Environment.TickCount - ZoomWheelStartTick) > 200 Then
                If ViewPixelsPerBeat <> DefaultPixelsPerBeat Then
                    btnZoom100_Click(Nothing, Nothing)

                Else
                    trkZoom.Value = trkZoom.Maximum
                End If
            End If
            ZoomWheelStartTick = System.Environment.TickCount
        End If
        If e.Delta <> 0 Then
            With Me.trkZoom
                .Value = FixBound(CInt(.Value + (e.Delta / -10 * .SmallChange)), _
                    .Minimum, .Maximum)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Switches to standard mode, highlights its button in white, and asks every channel's events
    ''' control to redraw (-1).
    ''' </summary>
    Private Sub btnEditDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditDefault.Click
        Me.Mode = TrackEditorModeENUM.Standard
        btnEditDefault.BackColor = Color.White
        btnEditBrush.BackColor = Color.Transparent
        Me.Project.RaiseEvent_RedrawEventsCtrl(Me, -1)
    End Sub

    ''' <summary>
    ''' Has effect only in brush mode; setting both bounds to zero empties the brush area on every
    ''' channel.
    ''' </summary>
    Public Sub ClearBrushSelection()
        If Me.Mode <> TrackEditorModeENUM.Brush Then Exit Sub
        For Each CD As ChannelData In Me.Channels
            CD.TrackEventsCtrl.BrushArea.StartBeatN = 0
            CD.TrackEventsCtrl.BrushArea.EndBeatN = 0
            CD.TrackEventsCtrl.Redraw()
        Next
    End Sub
    ''' <summary>
    ''' Gives all channels the same beat range, so one brush stroke covers every track; it does
    ''' nothing outside brush mode.
    ''' </summary>
    Public Sub SetAllChannelsBrushArea(ByVal StartBeatN As Double, ByVal EndBeatN As Double)
        If Me.Mode <> TrackEditorModeENUM.Brush Then Exit Sub
        For Each CD As ChannelData In Me.Channels
            CD.TrackEventsCtrl.BrushArea.StartBeatN = StartBeatN
            CD.TrackEventsCtrl.BrushArea.EndBeatN = EndBeatN
            CD.TrackEventsCtrl.Redraw()
        Next
    End Sub
 
    ''' <summary>
    ''' Switches to brush mode and moves the white highlight to the brush button.
    ''' </summary>
    Private Sub btnEditBrush_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditBrush.Click
        Me.Mode = TrackEditorModeENUM.Brush
        btnEditDefault.BackColor = Color.Transparent
        btnEditBrush.BackColor = Color.White
    End Sub


    ''' <summary>
    ''' Scrolls to the channel by using its settings control's Y as the scroll value, clamped to the
    ''' bar's range, and only when the bar is enabled. It then selects the channel through its audio
    ''' or MIDI type.
    ''' </summary>
    Public Sub FocusChannel(ByVal ChannelID As Long) Implements Project.ProjectInterfaces.iTrackEditorForm.FocusChannel
        Dim CD As ChannelData = GetChannelData(ChannelID)
        Dim tY As Integer = CD.TrackSettingsCtrl.Rect.Y
        If VScrollBar1.Enabled Then
            VScrollBar1.Value = FixBound(tY, VScrollBar1.Minimum, VScrollBar1.Maximum)
        End If
        Dim CCO As Object = wProject.Channel(ChannelID)
        ' The audio and MIDI channel types are cast separately; any other kind of object is
        ' scrolled to but not selected.
        If TypeOf CCO Is Project.AudioChannel Then
            Dim ACO As Project.AudioChannel = DirectCast(CCO, Project.AudioChannel)
            ACO.ClearChannelSelection()
            ACO.Selected = True
        ElseIf TypeOf CCO Is Project.MidiChannel Then
            Dim MCO As Project.MidiChannel = DirectCast(CCO, Project.MidiChannel)
            MCO.ClearChannelSelection()
            MCO.Selected = True

        End If


    End Sub

    ''' <summary>
    ''' When painting fails, the project is saved with SaveFileManager before the exception is
    ''' thrown again.
    ''' </summary>
    Private Sub GfControlContainer1_PaintException(ByVal Ex As System.Exception) Handles GfControlContainer1.PaintException
        If wProject IsNot Nothing Then Global.Project.SaveFileManager.SaveProject(wProject, True)
        Throw Ex
    End Sub

    ''' <summary>
    ''' Any error while giving the container focus is ignored.
    ''' </summary>
    Private Sub GfControlContainer1_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles GfControlContainer1.Click
        Try
            Me.GfControlContainer1.Focus()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each button's Tag holds a step that is added to every channel's size level, clamped to 0..3.
    ''' For example, Medium (1) with Tag 1 becomes Large (2), and Huge stays Huge.
    ''' </summary>
    Private Sub btnVZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles btnVZoomIn.Click, btnVZoomOut.Click
        Dim NewSizeMaxValue As Integer = 3 ' Huge
        Dim tspt As Integer = CInt(DirectCast(sender, Button).Tag)
        Dim NewSize As GFTrackEditSettingsCtrl.NewSizeEnum
        For Each id As Long In Me.Project.ChannelsOrder
            NewSize = util_GetTrackHeight(id)
            NewSize = CType(NewSize + tspt, GFTrackEditSettingsCtrl.NewSizeEnum)
            NewSize = CType(FixBound(NewSize, 0, NewSizeMaxValue), GFTrackEditSettingsCtrl.NewSizeEnum)
            util_SetTrackSize(id, NewSize)
        Next
        ' After the new sizes are set, the controls, events, painting and scroll ranges are all
        ' refreshed.
        UpdateChannelsControls()
        UpdateAllChannelsEvents(False)
        GfControlContainer1.Refresh()
        Me.frmTrackEditor_Resize(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Because a channel keeps only its height in pixels, this picks the size level whose preset
    ''' height gives a ratio nearest to 1. For 90 px with presets 40/80/120/200, the ratios are
    ''' 2.25, 1.125, 0.75 and 0.45, and Medium is closest.
    ''' </summary>
    Private Function util_GetTrackHeight(ByVal chnID As Long) As GFTrackEditSettingsCtrl.NewSizeEnum
        Dim CCO As Object = Me.Project.Channel(chnID)
        Dim CD As ChannelData = GetChannelData(chnID)
        Dim d As Double()
        ReDim d(3)
        If TypeOf CCO Is Project.AudioChannel Then

            Dim ACO As Project.AudioChannel = DirectCast(CCO, Project.AudioChannel)
            Dim x As Integer = ACO.HeightPixels
            d(0) = (x / CD.AudioController.HeightSmall)
            d(1) = (x / CD.AudioController.HeightMedium)
            d(2) = (x / CD.AudioController.HeightLarge)
            d(3) = (x / CD.AudioController.HeightHuge)

        ElseIf TypeOf CCO Is Project.MidiChannel Then
            Dim MCO As Project.MidiChannel = DirectCast(CCO, Project.MidiChannel)
            Dim x As Integer = MCO.HeightPixels
            d(0) = x / CD.MidiController.HeightSmall
            d(1) = x / CD.MidiController.HeightMedium
            d(2) = x / CD.MidiController.HeightLarge
            d(3) = x / CD.MidiController.HeightHuge

        End If
        ' The strict < means a tie goes to the smaller level. A channel that is neither type
        ' leaves every ratio at 0, so Small (0) is returned.
        Dim dv As Double = 10000
        Dim idx As Integer = 0
        For i As Integer = 0 To 3
            If Math.Abs(1 - d(i)) < dv Then
                dv = Math.Abs(1 - d(i))
                idx = i
            End If
        Next
        Return CType(idx, GFTrackEditSettingsCtrl.NewSizeEnum)
    End Function

    ''' <summary>
    ''' Makes the scrollbars thicker in step with the screen DPI. On displays other than 96 DPI it
    ''' also enlarges the two mode-button images; if that fails, the old images stay.
    ''' </summary>
    Private Sub ScaleToDPI()

        Me.VScrollBar1.Width = DPI.ScaleX(Me.VScrollBar1.Width)
        Me.HScrollBar1.Height = DPI.ScaleY(Me.HScrollBar1.Height)

        If DPI.GetDpiX <> 96 Then
             Try
                Dim AIArr() As Button
                ReDim AIArr(1)
                AIArr(0) = Me.btnEditBrush
                AIArr(1) = Me.btnEditDefault
                For Each XX As Button In AIArr
                    With XX
                        If XX.Image IsNot Nothing Then
                            ' The Bitmap constructor with a size makes a resized copy of the image
                            ' at the new dimensions.
                            Dim tIMG As New Bitmap(XX.Image, DPI.ScaleX(XX.Image.Width), DPI.ScaleY(XX.Image.Height))
                            XX.Image = tIMG
                        End If
                    End With
                Next
            Catch ex As Exception

            End Try
        End If

    End Sub

#Region "Interface"

    ''' <summary>
    ''' Lets callers through the interface read and set the snap grid used here when placing dropped
    ''' files.
    ''' </summary>
    Private Property iTrackEditorForm_AlignXValue As Double Implements iTrackEditorForm.AlignXValue
        Get
            Return Me.AlignXValue
        End Get
        Set(ByVal value As Double)
            Me.AlignXValue = value
        End Set
    End Property

#End Region

    Private Sub Panel3_Paint(ByVal sender As System.Windows.Forms.Panel, _
        ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel2.Paint, Panel3.Paint
        ' Draws a one-pixel separator across the top edge of both bottom panels.
        e.Graphics.DrawLine(BottomPanel_Pen, 0, 0, sender.ClientRectangle.Width, 0)
    End Sub

    Private Sub Panel3_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.Resize
        ' Keeps the horizontal scrollbar as wide as its panel.
        Me.HScrollBar1.Width = Me.Panel3.ClientSize.Width
    End Sub

    ''' <summary>
    ''' Changes the in/out setting, then removes every channel's controls and empties Channels
    ''' before UpdateChannelsControls runs, so no control built under the old setting is kept.
    ''' </summary>
    Public Sub SetInOutVisible(ByVal Visible As Boolean)
        If wProject Is Nothing Then Exit Sub
        BriteRel.Settings.ShowInOutSettings = Visible

        For Each tChannel As ChannelData In Channels
            Me.GfControlContainer1.RemoveControl(tChannel.TrackEventsCtrl)
            Me.GfControlContainer1.RemoveControl(tChannel.TrackSettingsCtrl)
            Me.GfControlContainer1.RemoveControl(tChannel.Controller)
            ' The removed controllers stop handling their channel's events (outside a container they
            ' have nothing to redraw).
            If tChannel.IsAudioChannel Then tChannel.AudioController.AudioChannel = Nothing Else tChannel.MidiController.MidiChannel = Nothing
        Next
        Channels.Clear()
        UpdateChannelsControls()

    End Sub
    ''' <summary>
    ''' Changes only the global setting and does not rebuild the channel controls the way
    ''' SetInOutVisible does.
    ''' </summary>
    WriteOnly Property UseMultipleInput() As Boolean Implements iTrackEditorForm.UseMultipleInput
        Set(ByVal value As Boolean)
            BriteRel.Settings.ShowInOutSettings = value
        End Set
    End Property

#Region "Menus"
    ''' <summary>
    ''' Builds the context menus, sending every item to Global_ContextMenu_Click; "-" items are
    ''' separators. The Tag tells apart items that share a text, such as "Set" under Fade In and
    ''' "Set" under Fade Out.
    ''' </summary>
    Private Sub pvLoadContextMenus()
#Region "Audio event"
        Dim m, im As MenuItem
        With AudioEvent_ContextMenu.MenuItems
            m = .Add("Gain", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Cut", AddressOf Global_ContextMenu_Click)
            .Add("Copy", AddressOf Global_ContextMenu_Click)
            .Add("Delete", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Mute", AddressOf Global_ContextMenu_Click)
            ' Naming the Mute item lets it be found by name instead of by its position.
            .Item(.Count - 1).Name = "Mute"
            .Add("-", AddressOf Global_ContextMenu_Click)

            .Add("Split", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)

            m = .Add("Fade In", AddressOf Global_ContextMenu_Click)
            im = m.MenuItems.Add("Set", AddressOf Global_ContextMenu_Click)
            im.Tag = "fade in"
            im = m.MenuItems.Add("Clear", AddressOf Global_ContextMenu_Click)
            im.Tag = "fade in"

            m = .Add("Fade Out", AddressOf Global_ContextMenu_Click)
            im = m.MenuItems.Add("Set", AddressOf Global_ContextMenu_Click)
            im.Tag = "fade out"
            im = m.MenuItems.Add("Clear", AddressOf Global_ContextMenu_Click)
            im.Tag = "fade out"
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Crossfade", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Properties", AddressOf Global_ContextMenu_Click)

        End With

#End Region
#Region "Automation point"
        With AutomationPoint_ContextMenu.MenuItems
            .Add("Remove", AddressOf Global_ContextMenu_Click)
        End With
#End Region
#Region "Automation line"
        With AutomationLine_ContextMenu.MenuItems
            .Add("Add point", AddressOf Global_ContextMenu_Click)
        End With


#End Region
#Region "Channel Titlebar"
        With ChannelTitleBar_ContextMenu.MenuItems
            m = .Add("Insert", AddressOf Global_ContextMenu_Click)
            With m.MenuItems
                im = .Add("Music Channel", AddressOf Global_ContextMenu_Click)
                im.Tag = "addchannel"

                im = .Add("Recording Channel", AddressOf Global_ContextMenu_Click)
                im.Tag = "addchannel"

                im = .Add("Main", AddressOf Global_ContextMenu_Click)
                im.Name = "Main"
                im.Tag = "addchannel"

            End With

            .Add("Clone...", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Delete", AddressOf Global_ContextMenu_Click)
            .Add("-", AddressOf Global_ContextMenu_Click)
            .Add("Properties", AddressOf Global_ContextMenu_Click)
        End With
#End Region


    End Sub
    ''' <summary>
    ''' Records the clicked item as "Text;Tag", for example "Set;fade out" or "Recording
    ''' Channel;addchannel", or as the Text alone when there is no tag.
    ''' </summary>
    Private Sub Global_ContextMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MI As MenuItem = DirectCast(sender, MenuItem)
        GlobalContextMenu_ClickedItem = MI.Text
        If MI.Tag IsNot Nothing Then GlobalContextMenu_ClickedItem += ";" + MI.Tag
        MI = Nothing
    End Sub


    ''' <summary>
    ''' Only wave events get a context menu here; right-clicks on other kinds of event are ignored.
    ''' </summary>
    Private Sub evRightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        If TypeOf wProject.Util.FindEvent(EventID, 0, False) Is AudioEngine.WaveEventClass Then
            AudioEvent_RightClicked(Sender, EventID, X, Y)
            Exit Sub
        End If

    End Sub
#End Region

#Region "Util"
    ''' <summary>
    ''' Returns Checked if every clip is muted, Unchecked if none are or the list is empty, and
    ''' Indeterminate at the first clip that differs. Each ID must resolve to a WaveEventClass for
    ''' the DirectCast to succeed.
    ''' </summary>
    Public Function GetClipsMuteStatus(ByVal wFoundClipsID As List(Of Long)) As CheckState
        Dim tFirst As Boolean = True
        Dim d As Boolean = False
        For Each x As Long In wFoundClipsID
            Dim G As Object = wProject.Util.FindEvent(x, 0, True)
            Dim rC As WaveEventClass = DirectCast(G, WaveEventClass)
            If tFirst Then
                d = rC.Muted
                tFirst = False
            Else
                If rC.Muted <> d Then
                    Return CheckState.Indeterminate
                End If
            End If
        Next
        Return CType(IIf(d, CheckState.Checked, CheckState.Unchecked), CheckState)
    End Function

#End Region
End Class
