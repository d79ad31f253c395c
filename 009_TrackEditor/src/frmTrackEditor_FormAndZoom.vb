' Builds and lays out the track editor's channel rows and handles zoom, scrolling, track sizing,
' edit modes, repaint requests from the project and keyboard shortcuts. Each row comes from
' util_CreateControls: a settings control, an audio or MIDI controller and an events control, all
' added to GfControlContainer1. CurY advances row by row, and the AddY offset (the negated
' VScrollBar1 value) shifts every row. The shared fields EventsStartX, ViewPixelsPerBeat,
' ViewBeatPos and AddY hold the view state. The scroll, zoom and project-event handlers write to
' them and then ask each ChannelData's events control to rebuild or repaint.
Imports GlobalDefinitions
Imports Project.ProjectInterfaces


Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements iTrackEditorForm


    ''' <summary>
    ''' Shared by every instance of the form and built only on the first Load; it stays
    ''' Cursors.Default if CursorCreator throws.
    ''' </summary>
    Private Shared ArrowCopyCursor As Cursor


    ''' <summary>
    ''' Builds one row at vertical position CurY + AddY and then advances the ByRef CurY by the row
    ''' height plus one pixel, so a row of height 80 at CurY 0 leaves CurY at 81 for the next row.
    ''' Any channel other than Project.AudioChannel or Project.MidiChannel throws before anything is
    ''' created. Left to right: the settings control sits at X 0, the controller starts at the
    ''' settings control's width, and the events control fills from the controller's right edge to
    ''' the container's width.
    ''' </summary>
    Private Function util_CreateControls(ByVal SrcChannel As Object, ByRef CurY As Integer) As ChannelData
        Dim wAudioChannel As Project.AudioChannel = Nothing
        Dim wMidiChannel As Project.MidiChannel = Nothing
        Dim wIsAudio As Boolean
        If TypeOf (SrcChannel) Is Project.AudioChannel Then
            wIsAudio = True
            wAudioChannel = CType(SrcChannel, Project.AudioChannel)
        ElseIf TypeOf (SrcChannel) Is Project.MidiChannel Then
            wMidiChannel = CType(SrcChannel, Project.MidiChannel)
        Else
            Throw New Exception("Invalid Channel Type")
        End If

        Dim wChnData = New ChannelData(wIsAudio)
        Dim wHeight As Integer
        ' AddY is zero or negative (see VScrollBar1_Scroll), so scrolled rows are built above the
        ' visible top.
        Dim wTop = CurY + AddY
        With wChnData
            'Channel Controller
            If wIsAudio = True Then
                wHeight = wAudioChannel.HeightPixels
                With wChnData.AudioController
                    .Rect.Y = wTop
                    .Rect.X = wChnData.TrackSettingsCtrl.Width
                    .Rect.Width = wChnData.AudioController.Width
                    .Rect.Height = wHeight
                    .AudioChannel = CType(wAudioChannel, BriteRel.iAudioChannel)
                    .zOrder = 10
                End With
                wChnData.AudioChannel = wAudioChannel
                ' EventsStartX is form-wide and each call overwrites it, so it ends as the
                ' controller right edge of the last row built; Project_UpdateEventsView and
                ' UpdateBeatPos invalidate from this X.
                EventsStartX = wChnData.AudioController.Rect.Right
                wChnData.TrackSettingsCtrl.ChannelID = wAudioChannel.ID
                AddHandler wChnData.AudioController.BeginVerticalResize, AddressOf Handler_BeginVerticalResize
                AddHandler wChnData.AudioController.BeginVerticalMove, AddressOf Handler_BeginVerticalMove
                AddHandler wChnData.AudioController.SelectChannel_ShiftModifier, AddressOf Handler_SelectChannel_ShiftModifier
            Else
                wHeight = wMidiChannel.HeightPixels
                With wChnData.MidiController
                    .Rect.Y = wTop
                    .Rect.X = wChnData.TrackSettingsCtrl.Width
                    .Rect.Width = wChnData.MidiController.Width
                    .Rect.Height = wHeight
                    .MidiChannel = CType(wMidiChannel, BriteRel.iMidiChannel)
                    .zOrder = 10
                End With
                wChnData.MidiChannel = wMidiChannel
                EventsStartX = wChnData.MidiController.Rect.Right
                wChnData.TrackSettingsCtrl.MidiChannel = True
                wChnData.TrackSettingsCtrl.ChannelID = wMidiChannel.ID
                AddHandler wChnData.MidiController.BeginVerticalResize, AddressOf Handler_BeginVerticalResize
                AddHandler wChnData.MidiController.BeginVerticalMove, AddressOf Handler_BeginVerticalMove
                AddHandler wChnData.MidiController.SelectChannel_ShiftModifier, AddressOf Handler_SelectChannel_ShiftModifier
            End If
            With wChnData.TrackSettingsCtrl
                .Rect.Y = wTop
                .Rect.X = 0
                ' The settings control's height goes through DPI.UnScaleY, while the controller
                ' and events control use the channel's HeightPixels unchanged.
                .Rect.Height = BriteRel.DPI.UnScaleY(wHeight)
                .Rect.Width = 66
            End With
            Dim wSrcCommon As Project.iChannelCommonProperties
            wSrcCommon = CType(SrcChannel, Project.iChannelCommonProperties)
            AddHandler wChnData.TrackSettingsCtrl.ChangeEditMode, AddressOf evChangeEditMode
            AddHandler wChnData.TrackSettingsCtrl.ChangeViewSize, AddressOf evChangeTrackSize
            AddHandler wChnData.TrackSettingsCtrl.Clicked, AddressOf evTrackSettingsClicked
            AddHandler wChnData.TrackSettingsCtrl.AutomationButton_Clicked, AddressOf evChannelAutomationButton_Clicked

            'Track Events control
            If wIsAudio = True Then
                wChnData.TrackEventsCtrl = New GFAudioTrackEventsCtrl(wProject)
                wChnData.TrackEventsCtrl.Automation = wAudioChannel.Automation
                wChnData.TrackEventsCtrl.SourceEvents = wAudioChannel.AudioEngineEvents
                wChnData.TrackEventsCtrl.SourceChannelID = wAudioChannel.ID
                wChnData.TrackEventsCtrl.ViewBeatPos = ViewBeatPos
            Else
                wChnData.TrackEventsCtrl = New GFMidiTrackEventsCtrl(wProject)
                wChnData.TrackEventsCtrl.Automation = wMidiChannel.Automation
                wChnData.TrackEventsCtrl.SourceEvents = wMidiChannel.AudioEngineEvents
                wChnData.TrackEventsCtrl.SourceChannelID = wMidiChannel.ID
                wChnData.TrackEventsCtrl.ViewBeatPos = ViewBeatPos
            End If
            AddHandler_iGFTrackEventCtrl(CType(wChnData.TrackEventsCtrl, iGFTrackEventCtrl))
            With wChnData.TrackEventsCtrl
                .Rect.Y = wTop
                .Rect.X = EventsStartX
                .Rect.Height = wHeight
                ' Rect.Left here is the X just set to EventsStartX, so the events control reaches
                ' the container's right edge.
                .Rect.Width = GfControlContainer1.Width - .Rect.Left
            End With


            wChnData.TrackEventsCtrl.PixelsPerBeat = ViewPixelsPerBeat
            If wIsAudio = True Then
                GfControlContainer1.AddControl(wChnData.AudioController)
                ' All four meter values start at -100 before the controller is first drawn.
                wChnData.AudioController.SetVUMeterValue(-100, -100, -100, -100)
                wChnData.AudioController.ResizeVertical()
                wChnData.AudioController.UpdateAllProperties()
            Else
                GfControlContainer1.AddControl(wChnData.MidiController)
                wChnData.MidiController.ResizeVertical()
            End If
            wChnData.TrackEventsCtrl.Mode = wMode


            GfControlContainer1.AddControl(wChnData.TrackSettingsCtrl)
            GfControlContainer1.AddControl(wChnData.TrackEventsCtrl)
            wChnData.TrackEventsCtrl.Resize()
            wChnData.TrackEventsCtrl.Rect.Width = GfControlContainer1.Width - wChnData.TrackEventsCtrl.Rect.Left 'Attempt to resize the control
            ' Audio rows restore the edit mode stored on the channel. MIDI rows are always put in
            ' Events mode, with automation not editable, whatever their stored EditMode.
            If wIsAudio = True Then
                Dim wEditMode As GFTrackEditSettingsCtrl.EditModeENUM = wSrcCommon.EditMode
                wChnData.TrackSettingsCtrl.SetEditMode(wEditMode)
                ' The same mapping as evChangeEditMode.
                wChnData.TrackEventsCtrl.AutomationEditable = (wEditMode = GFTrackEditSettingsCtrl.EditModeENUM.All OrElse wEditMode = GFTrackEditSettingsCtrl.EditModeENUM.Auto)
                wChnData.TrackEventsCtrl.EventsEditable = (wEditMode = GFTrackEditSettingsCtrl.EditModeENUM.All OrElse wEditMode = GFTrackEditSettingsCtrl.EditModeENUM.Events)
                wChnData.AudioController.Redraw()
            Else
                wChnData.TrackSettingsCtrl.SetEditMode(GFTrackEditSettingsCtrl.EditModeENUM.Events)
                wChnData.TrackEventsCtrl.AutomationEditable = False
                wChnData.TrackEventsCtrl.EventsEditable = True
                wChnData.MidiController.Redraw()
            End If
        End With

        CurY += wHeight + 1
        Return wChnData
    End Function

    ''' <summary>
    ''' Extends the selection from another selected row to the shift-clicked row, in display order.
    ''' The scan keeps the last selected row other than ChnID as the start (0 if none), and the step
    ''' is -1 when the click lies above it. Example: order A,B,C,D,E with B selected, shift-click E
    ''' selects B through E; with D selected, shift-click A selects D,C,B,A. Rows are only ever set
    ''' to selected here, never cleared, and a ChnID missing from ChannelsOrder does nothing.
    ''' </summary>
    Private Sub Handler_SelectChannel_ShiftModifier(ByVal ChnID As Long)
        Dim wEndIndex As Integer
        Dim wStartIndex As Integer = 0
        Dim wStartChnID As Long
        Dim i As Integer
        Dim wMoveDiff As Integer

        With wProject
            wEndIndex = -1
            For i = 0 To .ChannelsOrder.Count - 1
                wStartChnID = .ChannelsOrder(i)
                If wStartChnID = ChnID Then
                    wEndIndex = i
                ElseIf CType(.Channel(wStartChnID), Project.iChannelCommonProperties).Selected = True Then
                    wStartIndex = i
                End If
            Next
            If wEndIndex = -1 Then Return
            wMoveDiff = 1
            If wEndIndex < wStartIndex Then wMoveDiff = -1

            Dim wChnID As Long
            For i = wStartIndex To wEndIndex Step wMoveDiff
                wChnID = .ChannelsOrder(i)
                CType(.Channel(wChnID), Project.iChannelCommonProperties).Selected = True
            Next
        End With
    End Sub

    ''' <summary>
    ''' Steps the zoom up by a scaled 8 pixels per beat, capped at a scaled 256. With a scale factor
    ''' of 1, 252 becomes 260 and is clamped to 256. The project-length handler then runs so it can
    ''' account for the new width per beat.
    ''' </summary>
    Private Sub BtnZoomIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        ViewPixelsPerBeat += BriteRel.DPI.ScaleX(8)
        If ViewPixelsPerBeat > BriteRel.DPI.ScaleX(256) Then
            ViewPixelsPerBeat = BriteRel.DPI.ScaleX(256)
        End If
        UpdateZoom(True)
        wProject_ProjectLengthChanged(Me)
    End Sub
    ''' <summary>
    ''' Steps down by a scaled 4 pixels per beat, with a floor of a scaled 4, so the width per beat
    ''' never reaches zero or below.
    ''' </summary>
    Private Sub BtnZoomOut_Click(ByVal sender As Object, ByVal e As EventArgs)
        ViewPixelsPerBeat -= BriteRel.DPI.ScaleX(4)
        If ViewPixelsPerBeat < BriteRel.DPI.ScaleX(4) Then
            ViewPixelsPerBeat = BriteRel.DPI.ScaleX(4)
        End If
        UpdateZoom(True)
        wProject_ProjectLengthChanged(Me)
    End Sub
    ''' <summary>
    ''' While a project is open, a close by the user is cancelled unless the main form is itself
    ''' closing.
    ''' </summary>
    Private Sub frmTrackEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Project IsNot Nothing AndAlso e.CloseReason = CloseReason.UserClosing AndAlso iMainFormObj.FormIsClosing = False Then
            e.Cancel = True
        End If
    End Sub

    Private Sub frmTrackEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim wScreens As Screen()
        Dim wPosX As Integer

        pvLoadContextMenus()

        ' The cursor is assigned Cursors.Default first, so a failure in CursorCreator still leaves
        ' a usable cursor and the exception is swallowed.
        If ArrowCopyCursor Is Nothing Then
            ArrowCopyCursor = Cursors.Default

            Try
                Dim wCursorCreator As New CursorCreator
                ArrowCopyCursor = wCursorCreator.CreateCursor(Cursors.Default, True, True)
            Catch ex As Exception

            End Try

        End If


        ScaleToDPI_Ruler()
        ScaleToDPI()

        GfControlContainer1.BackColor = Color.White


        ' ViewGridXPos is sized from the summed working-area widths of all screens. With screens
        ' 1920 and 1280 wide, ReDim gives indices 0 to 3200.
        wScreens = Screen.AllScreens
        wPosX = 0
        For i As Integer = 0 To wScreens.Count - 1
            wPosX += wScreens(i).WorkingArea.Width
        Next
        ReDim ViewGridXPos(wPosX)

        Dim wColor As System.Drawing.Color
        wColor = Drawing.SystemColors.ControlDark
        Util.AddRGB(wColor, 10, 10, 10)
        Panel2.BackColor = wColor
        Panel3.BackColor = wColor

    End Sub

    ''' <summary>
    ''' Recalculates the vertical scrollbar by running the resize logic with sender Nothing, which
    ''' skips the per-row width updates and redraws.
    ''' </summary>
    Public Sub UpdateVScrollbar() Implements iTrackEditorForm.UpdateVScrollbar
        frmTrackEditor_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The container fills the client area below its top. Events controls are re-widened and
    ''' redrawn only when the form itself raised the event. The scrollbar range is the amount by
    ''' which the summed row heights exceed the visible height, which is the container minus Panel1
    ''' minus 32 pixels.
    ''' </summary>
    Private Sub frmTrackEditor_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim wTotalChannelHeight As Integer
        Dim wDiff As Integer

        PanelContainer.Width = ClientRectangle.Width
        PanelContainer.Height = ClientRectangle.Height - PanelContainer.Top

        RulerPanel.Refresh()
        For Each wChnData In Channels
            If sender Is Me Then
                wChnData.TrackEventsCtrl.Rect.Width = GfControlContainer1.Width - wChnData.TrackEventsCtrl.Rect.X
                wChnData.TrackEventsCtrl.UpdateEvents()
                wChnData.TrackEventsCtrl.Redraw()
            End If
            wTotalChannelHeight += wChnData.TrackEventsCtrl.Rect.Height
        Next


        PanelVZoomButtons.Left = PanelContainer.Width - PanelVZoomButtons.Width
        PanelVZoomButtons.Top = PanelContainer.Height - (Panel3.Height + PanelVZoomButtons.Height)
        VScrollBar1.Height = PanelVZoomButtons.Top
        VScrollBar1.Left = PanelContainer.Width - VScrollBar1.Width

        ' Example: rows totalling 900 in a 700-high container with a 100-high Panel1 give 900 -
        ' (700 - 100 - 32) = 332 as the Maximum.
        wDiff = wTotalChannelHeight - (GfControlContainer1.Height - Panel1.Height - 32)
        If wDiff > 0 Then
            VScrollBar1.Maximum = wDiff
            VScrollBar1.Enabled = True
        Else
            VScrollBar1.Enabled = False
            VScrollBar1.Value = 0
            AddY = 0
            ' Called directly as well because Value may already be 0, so ValueChanged would not
            ' fire to put the rows back at offset 0.
            VScrollBar1_Scroll(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Forwards changes made from code as well as by dragging, so any Value change re-lays the
    ''' rows.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        VScrollBar1_Scroll(Nothing, Nothing)
    End Sub

    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        ' A scroll value of 150 gives AddY -150, which UpdateChannelsControls and
        ' util_CreateControls add to each row's Y.
        AddY = -VScrollBar1.Value
        UpdateChannelsControls()
    End Sub

    ''' <summary>
    ''' Brings forward an automation setup form already open for the same channel ID. Otherwise it
    ''' opens a new one modally, so this handler does not return until that form closes.
    ''' </summary>
    Private Sub evChannelAutomationButton_Clicked(ByVal Sender As GFTrackEditSettingsCtrl)

        For Each wLoadedForm In frmChnAutomationSetup.LoadedForms
            If wLoadedForm.ChannelID = Sender.ChannelID Then
                wLoadedForm.BringToFront()
                Return
            End If
        Next

        Dim wForm As New frmChnAutomationSetup()
        wForm.Project = Me.Project
        wForm.ChannelID = Sender.ChannelID
        wForm.ShowDialog(Me)

    End Sub
    ''' <summary>
    ''' The steps run in order: store the new height on the project channel, re-lay the rows,
    ''' rebuild this channel's events, repaint, then recompute the vertical scrollbar range from the
    ''' new total height.
    ''' </summary>
    Private Sub evChangeTrackSize(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewSize As GFTrackEditSettingsCtrl.NewSizeEnum)
        Dim wChannelID As Long

        wChannelID = Sender.ChannelID
        util_SetTrackSize(wChannelID, NewSize)
        UpdateChannelsControls()
        UpdateChannelEvents(wChannelID)
        GfControlContainer1.Refresh()

        frmTrackEditor_Resize(Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Small to Huge use the controller's fixed height presets. Expand and Collapse step to the
    ''' controller's next or previous preset. Any other NewSize value leaves the height unchanged.
    ''' </summary>
    Private Sub util_SetTrackSize(ByVal wID As Long, ByVal NewSize As GFTrackEditSettingsCtrl.NewSizeEnum)
        Dim wChannelData As ChannelData = GetChannelData(wID)


        If wChannelData.IsAudioChannel = True Then
            Select Case NewSize
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Small
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.HeightSmall)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Medium
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.HeightMedium)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Large
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.HeightLarge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Huge
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.HeightHuge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Expand
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.GetNextHeight)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Collapse
                    wProject.AudioChannel(wID).SetHeight(wChannelData.AudioController.GetPreviousHeight)
            End Select

        Else
            Select Case NewSize
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Small
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.HeightSmall)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Medium
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.HeightMedium)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Large
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.HeightLarge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Huge
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.HeightHuge)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Expand
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.GetNextHeight)
                Case GFTrackEditSettingsCtrl.NewSizeEnum.Collapse
                    wProject.MidiChannel(wID).SetHeight(wChannelData.MidiController.GetPreviousHeight)
            End Select


        End If

    End Sub
    ''' <summary>
    ''' Stores the new mode on the project channel first, so it is restored when util_CreateControls
    ''' rebuilds the row. It then maps the mode onto two flags: Auto allows automation only, Events
    ''' allows events only, All allows both and Locked allows neither.
    ''' </summary>
    Private Sub evChangeEditMode(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewMode As GFTrackEditSettingsCtrl.EditModeENUM)
        Dim wChanX As Project.iChannelCommonProperties = CType(wProject.Channel(Sender.ChannelID), Project.iChannelCommonProperties)

        wChanX.EditMode = NewMode

        Dim wChannel As ChannelData = GetChannelData(Sender.ChannelID)
        With wChannel.TrackEventsCtrl
            Select Case NewMode
                Case GFTrackEditSettingsCtrl.EditModeENUM.Auto
                    .AutomationEditable = True
                    .EventsEditable = False
                Case GFTrackEditSettingsCtrl.EditModeENUM.Events
                    .AutomationEditable = False
                    .EventsEditable = True
                Case GFTrackEditSettingsCtrl.EditModeENUM.All
                    .AutomationEditable = True
                    .EventsEditable = True
                Case GFTrackEditSettingsCtrl.EditModeENUM.Locked
                    .AutomationEditable = False
                    .EventsEditable = False
            End Select
        End With
        wChannel.TrackEventsCtrl.UpdateEvents()
    End Sub

    ''' <summary>
    ''' A ChannelID of -1 means every row. Only the events rectangles are invalidated; events are
    ''' not rebuilt.
    ''' </summary>
    Private Sub wProject_RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.RedrawEventsCtrl
        For Each wChannel In Channels
            If ChannelID = -1 OrElse ChannelID = wChannel.ID Then
                GfControlContainer1.Invalidate(wChannel.TrackEventsCtrl.Rect)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Redraws the row's controller and copies the project's Selected flag onto the settings
    ''' control before redrawing it, so the highlight follows the project.
    ''' </summary>
    Private Sub wProject_RedrawTrackController(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.RedrawTrackController
        Dim wChannel As ChannelData = GetChannelData(ChannelID)
        wChannel.Controller.Redraw()

        Dim wChn As Project.iChannelCommonProperties
        wChn = CType(wProject.Channel(ChannelID), Project.iChannelCommonProperties)
        wChannel.TrackSettingsCtrl.Selected = wChn.Selected
        wChannel.TrackSettingsCtrl.Redraw()
    End Sub
    ''' <summary>
    ''' When another object raised the update, the matching rows rebuild their events before being
    ''' repainted. When this form raised it, the rows are only invalidated: the whole area right of
    ''' EventsStartX for -1, or the one channel's rectangle otherwise.
    ''' </summary>
    Private Sub Project_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long) Handles wProject.UpdateEventsView

        If Sender IsNot Me Then
            For Each wChannel In Channels
                If ChannelID = -1 OrElse ChannelID = wChannel.ID Then
                    wChannel.TrackEventsCtrl.UpdateEvents()
                    GfControlContainer1.Invalidate(wChannel.TrackEventsCtrl.Rect)
                End If
            Next
        Else
            If ChannelID = -1 Then
                With GfControlContainer1
                    .Invalidate(New Rectangle(EventsStartX, 0, .Width, .Height))
                End With
            Else
                Dim wChnlData As ChannelData = GetChannelData(ChannelID)
                Me.GfControlContainer1.Invalidate(wChnlData.TrackEventsCtrl.Rect)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pushes the current horizontal beat position into every events control and rebuilds them. It
    ''' then repaints the ruler, the events area right of EventsStartX and, when the project has a
    ''' video file, the video panel.
    ''' </summary>
    Private Sub UpdateBeatPos()
        RulerPanel.Refresh()
        For Each wChannel In Channels
            wChannel.TrackEventsCtrl.ViewBeatPos = ViewBeatPos
            wChannel.TrackEventsCtrl.UpdateEvents()
        Next
        With GfControlContainer1
            .Invalidate(New Rectangle(EventsStartX, 0, .Width, .Height))
        End With
        If Project.Video.HasVideoFile = True Then
            PanelVideo.Invalidate()
        End If

    End Sub
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        ViewBeatPos = HScrollBar1.Value
        UpdateBeatPos()
    End Sub

    ''' <summary>
    ''' Routes value changes made from code through the same path as user scrolling.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        HScrollBar1_Scroll(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Scrolls by whole rows, walking them in display order. wTop and wBottom add up row heights as
    ''' content offsets and skip channels without ChannelData. Down finds the first row whose top is
    ''' below the container top and scrolls to that row's bottom offset; when no row is found it
    ''' goes back to 0. Up finds the first row whose bottom, plus a scaled 8-pixel margin, is still
    ''' below the top and scrolls to that row's top offset. Both results are clamped to the
    ''' scrollbar Maximum.
    ''' </summary>
    Public Sub ScrollTrackViewVertical(ByVal ScrollDown As Boolean)
        If VScrollBar1.Enabled = False OrElse Project Is Nothing Then Return

        Dim wSaveDY As Integer = BriteRel.DPI.ScaleY(8)
        Dim wFoundTrack As Integer = -1
        Dim wBottom As Integer = 0
        Dim wTop As Integer = 0
        Dim wChnCnt As Integer = 0
        ' Rows are walked in the order they are shown.
        For Each wChnID As Long In wProject.ChannelsOrder
            Dim wChnData As ChannelData = GetChannelData(wChnID)
            If wChnData Is Nothing Then Continue For
            wTop = wBottom
            wBottom += wChnData.Controller.Rect.Height
            Dim wFound As Boolean = False
            ' Example: three rows 100 high with tops at 0, 101 and 202. Row index 1 is the first
            ' with Top > 0, so wBottom is 200 and the scroll value becomes 200.
            If ScrollDown = True And wChnData.Controller.Rect.Top > 0 Then
                wFound = True
            End If
            If ScrollDown = False And (wChnData.Controller.Rect.Bottom + wSaveDY) > 0 Then
                wFound = True
            End If

            If wFound = True Then
                wFoundTrack = wChnCnt
                Exit For
            End If
            wChnCnt += 1
        Next

        If ScrollDown = True Then
            If wFoundTrack = -1 Then
                VScrollBar1.Value = 0
            Else

                If wBottom > VScrollBar1.Maximum Then
                    wBottom = VScrollBar1.Maximum
                End If
                VScrollBar1.Value = wBottom
            End If
        Else
            If wTop > VScrollBar1.Maximum Then
                wTop = VScrollBar1.Maximum
            End If
            VScrollBar1.Value = wTop
        End If
    End Sub
    Private Sub ScrollToEvent(ByVal JumpAhead As Boolean)
        Dim wStartID As Long
        Dim wEventID As Long
        Dim wPosition As Double

        If JumpAhead = True Then
            wStartID = -1
            ' The tiny offset keeps an event that starts exactly at the cursor from being found
            ' again, so repeated presses move forward. The backward search uses the cursor
            ' position unchanged.
            wEventID = wProject.Util.GetNextEventID(Project.Cursor.Position + 0.000001, wStartID)
            'Find PREVIOUS Event
        Else
            wStartID = -1
            wEventID = wProject.Util.GetPreviousEventID(Project.Cursor.Position, wStartID)
        End If

        wPosition = -1
        ' Only an event ID above zero counts as found. The event is read as a WaveEventClass for
        ' its BeatPos, and the playback cursor moves only when a position was found.
        If wEventID > 0 Then
            Dim wEvt As AudioEngine.WaveEventClass
            wEvt = CType(wProject.Util.FindEvent(wEventID, wStartID, False), AudioEngine.WaveEventClass)
            wPosition = wEvt.BeatPos
        End If

        If wPosition = -1 Then Return
        PlaybackCursor.SetPosition(wPosition)
    End Sub
    ''' <summary>
    ''' Bound to both the form and the container. Keys are ignored while a row is being resized
    ''' vertically. The Static flag is shared by every call, so a key press that arrives while
    ''' another is still being handled is dropped.
    ''' </summary>
    Public Sub frmTrackEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, GfControlContainer1.KeyDown
        If ChannelCtrl_VerticalResizingInfo.Resizing = True Then Return
        Static ProcessingKeyDown As Boolean = False

        If ProcessingKeyDown Then Exit Sub
        ProcessingKeyDown = True

        Select Case e.KeyCode
            Case Keys.C
                ' C and G do not set Handled, so the key event is not marked as consumed.
                AlignToClips = Not AlignToClips
            Case Keys.F3
                btnEditDefault_Click(Me, Nothing)
                e.Handled = True
            Case Keys.F4
                btnEditBrush_Click(Me, Nothing)
                e.Handled = True
            Case Keys.G
                RaiseEvent ClipGainShortCut()
            Case Keys.Add
                ' Plus lowers the trkZoom value by LargeChange and minus raises it, clamped to the
                ' bar's range by Util.FixBound.
                With trkZoom
                    .Value = Util.FixBound(.Value - .LargeChange, .Minimum, .Maximum)
                End With
                e.Handled = True
            Case Keys.Subtract
                With trkZoom
                    .Value = Util.FixBound(.Value + .LargeChange, .Minimum, .Maximum)
                End With
                e.Handled = True
            Case Keys.PageUp
                btnVZoom_Click(btnVZoomIn, Nothing)
                e.Handled = True
            Case Keys.PageDown
                btnVZoom_Click(btnVZoomOut, Nothing)
                e.Handled = True

            Case Keys.NumPad6 ' Move to NEXT Event
                ScrollToEvent(True)
                e.Handled = True
            Case Keys.NumPad4 ' Move to PREVIOUS Event
                ScrollToEvent(False)
                e.Handled = True
            Case Keys.Down
                ScrollTrackViewVertical(True)
                e.Handled = True
            Case Keys.Up
                ScrollTrackViewVertical(False)
                e.Handled = True
            ' The seek sign comes from the arrow's direction and the amount from the modifier: 1
            ' with Ctrl, 10 with Shift, 5 with neither. Ctrl is checked first.
            Case Keys.Left, Keys.Right
                Dim wOffset As Double = 1
                If e.KeyCode = Keys.Left Then wOffset = -1
                If GlobalDefinitions.Util.IsCtrlKeyPressed() = True Then
                    RaiseEvent PlayerSeekRelative(wOffset * 1.0)
                ElseIf GlobalDefinitions.Util.IsShiftKeyPressed = True Then
                    RaiseEvent PlayerSeekRelative(wOffset * 10)
                Else
                    RaiseEvent PlayerSeekRelative(wOffset * 5)
                End If
                e.Handled = True

            Case Keys.M
                pvMuteEventsCommand()
                e.Handled = True
            Case Keys.Delete
                DeleteSelectedEvents(-1)
                e.Handled = True
            Case Keys.S 'Split
                pvSplitSelectedEvents()
                e.Handled = True
            Case Keys.Space 'toggle Play stop
                iMainFormObj.btnStart_Click(Me, Nothing)
                e.Handled = True
            Case Keys.R 'Set Play Start Position + record
                iMainFormObj.btnRecord_ButtonClick(Me, Nothing)
                e.Handled = True
            Case Keys.Return 'Rewind TO start
                iMainFormObj.btnRewind_Click(Me, Nothing)
                e.Handled = True

            Case Keys.F
                ShuffleMode = Not ShuffleMode
                e.Handled = True

            Case Keys.Escape
                e.Handled = True
                pvCancelCurrentAction()
        End Select

        ' Cleared after every handled key so the next press is processed.
        ProcessingKeyDown = False

    End Sub

End Class
