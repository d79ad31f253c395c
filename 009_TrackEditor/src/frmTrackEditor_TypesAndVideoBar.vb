' Declares the track editor's private helper types and drives the video bar that shows snapshots
' above the tracks. The helper types are per-channel bundles of controllers and controls,
' clip-alignment state, middle-button scroll state and ruler caption records. Project video
' messages resize and show or hide PanelVideo, open, close, seek, start and stop the preview
' window, and clear VideoBar_CacheBitmap. The bar's paint handler rebuilds that cached strip only
' when the view position, zoom or snapshot width has changed, then draws it with the playback
' cursor line. Clicks and left-drags on the bar move the playback cursor through
' evClickPlaybackCursor.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports BriteRel
Imports Project.ProjectClass
Imports Project
Imports AudioEngine
Imports GlobalDefinitions
Imports Project.ProjectInterfaces
Imports System.Windows.Forms

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    ''' <summary>
    ''' Bundles one track's channel with the controls drawn on its row. A track is either audio or
    ''' MIDI, and only the matching channel and controller are meant to be set.
    ''' </summary>
    Private Class ChannelData

        Public AudioChannel As Project.AudioChannel
        Public MidiChannel As Project.MidiChannel

        ''' <summary>
        ''' Not created here, unlike TrackSettingsCtrl, so it must be assigned before SetControlsY
        ''' or SetControlsHeight is called.
        ''' </summary>
        Public TrackEventsCtrl As GFTrackEventsCtrlParentClass
        Public TrackSettingsCtrl As New GFTrackEditSettingsCtrl

        Public AudioController As AudioChannelController
        Public MidiController As MidiChannelController

        ''' <summary>
        ''' The previous left and right playback levels and the two recording levels of this
        ''' channel's meter all start at -100, which is far below any audible level.
        ''' </summary>
        Public prev_dBL As Double = -100
        Public prev_dBR As Double = -100
        Public prev_RECdBL As Double = -100
        Public prev_RECdBR As Double = -100

        ''' <summary>
        ''' Only the controller that matches the channel kind is created, so the other controller
        ''' field stays Nothing.
        ''' </summary>
        Public Sub New(ByVal IsAudioChannel As Boolean)
            Me.IsAudioChannel = IsAudioChannel
            If IsAudioChannel Then
                AudioController = New AudioChannelController
            Else
                MidiController = New MidiChannelController
            End If
        End Sub
        Public ReadOnly IsAudioChannel As Boolean


        ''' <summary>
        ''' Picks the controller by IsAudioChannel, so callers can treat audio and MIDI rows alike.
        ''' </summary>
        Public ReadOnly Property Controller() As BriteRel.GFControlClass
            Get
                If IsAudioChannel Then Return AudioController
                Return MidiController
            End Get
        End Property

        ''' <summary>
        ''' Reads the ID from the channel that matches IsAudioChannel, so that channel must already
        ''' be assigned.
        ''' </summary>
        Public ReadOnly Property ID As Long
            Get
                If IsAudioChannel Then Return AudioChannel.ID
                Return MidiChannel.ID
            End Get
        End Property

        ''' <summary>
        ''' Moves the controller, events control and settings control to the same top, keeping the
        ''' row's parts lined up.
        ''' </summary>
        Public Sub SetControlsY(ByVal Y As Integer)
            If IsAudioChannel Then
                AudioController.SetRectangleTop(Y)
            Else
                MidiController.SetRectangleTop(Y)
            End If
            TrackEventsCtrl.SetRectangleTop(Y)
            TrackSettingsCtrl.SetRectangleTop(Y)
        End Sub

        ''' <summary>
        ''' Does nothing when the controller already has NewHeight. Otherwise it copies the height
        ''' to all three controls of the row, and only the events control and the controller are
        ''' asked to redo their layout.
        ''' </summary>
        Public Sub SetControlsHeight(ByVal NewHeight As Integer)
            If IsAudioChannel Then
                If AudioController.Rect.Height <> NewHeight Then
                    AudioController.Rect.Height = NewHeight
                    TrackEventsCtrl.Rect.Height = NewHeight
                    TrackEventsCtrl.Resize()
                    TrackSettingsCtrl.Rect.Height = NewHeight
                    AudioController.ResizeVertical()
                End If
            Else
                If MidiController.Rect.Height <> NewHeight Then
                    MidiController.Rect.Height = NewHeight
                    TrackEventsCtrl.Rect.Height = NewHeight
                    TrackEventsCtrl.Resize()
                    TrackSettingsCtrl.Rect.Height = NewHeight
                    MidiController.ResizeVertical()
                End If
            End If
        End Sub
    End Class


    ''' <summary>
    ''' Holds state while a clip edge is aligned to other clips: the candidate border positions, the
    ''' source event's X and beat position, and the last index aligned to.
    ''' </summary>
    Private Class AlignToClipsData_Class
        Public ClipsBordersX As List(Of GFTrackEventsCtrlParentClass.EventXClass)
        Public SrcEventX As Integer
        Public SrcEventBeatPos As Double
        Public LastAlignToIndex As Integer
    End Class


    ''' <summary>
    ''' Holds the state of a middle-button scroll: whether it is enabled and started, its start
    ''' point and size, and whether it scrolls horizontally or vertically.
    ''' </summary>
    Private Class MiddleButtonScrollClass
        Public Enabled As Boolean
        Public StartX As Integer
        Public StartY As Integer
        Public Width As Integer
        Public Height As Integer
        Public Started As Boolean
        Public Enum ModeEnum
            Horizontal
            Vertical
        End Enum
        Public Mode As ModeEnum

        ''' <summary>
        ''' The constants bound the tolerance to the range 0.05 to 0.8 and the step to the range 1
        ''' to 12.
        ''' </summary>
        Public CurStepIndex As Double
        Public Const MinTolerance As Double = 0.05
        Public Const MaxTolerance As Double = 0.8
        Public Const MinStep As Double = 1
        Public Const MaxStep As Double = 12
    End Class


    ''' <summary>
    ''' Holds one caption of the time ruler with its X position, value, type and measured text size,
    ''' so overlapping captions can be found and sorted.
    ''' </summary>
    Private Class pvRulerCaptionData
        Implements IComparable(Of pvRulerCaptionData)

        Public X As Integer
        Public Value As Double
        Public [Type] As Integer
        Public TextSize As SizeF
        Public Secs As Double
        Public Displayed As Boolean

        Public ReadOnly Property Left As Integer
            Get
                Return X
            End Get
        End Property

        Public ReadOnly Property Right As Integer
            Get
                Return CInt(X + TextSize.Width)
            End Get
        End Property

        ''' <summary>
        ''' Tests overlap on X only. Each caption becomes a 10-high box at Y 0 whose width is its
        ''' text width padded by DPI.ScaleX(8), so captions that nearly touch also count as
        ''' overlapping.
        ''' </summary>
        Public Function Intersects(ByVal other As pvRulerCaptionData) As Boolean
            Dim r1 As New Rectangle(X, 0, CInt(TextSize.Width + DPI.ScaleX(8)), 10)
            Dim r2 As New Rectangle(other.X, 0, CInt(other.TextSize.Width + DPI.ScaleX(8)), 10)
            Return r1.IntersectsWith(r2)
        End Function

        ''' <summary>
        ''' Sorts by descending Type, then by ascending X. A caption of Type 2 at X 500 therefore
        ''' comes before a caption of Type 1 at X 10.
        ''' </summary>
        Public Function CompareTo(ByVal other As pvRulerCaptionData) As Integer Implements IComparable(Of pvRulerCaptionData).CompareTo
            Dim diff As Integer = other.Type - Me.Type
            If diff <> 0 Then Return diff
            Return Me.X - other.X
        End Function

        Public Sub New()
        End Sub

        Public Sub New(ByVal X As Integer, ByVal Value As Double, ByVal [Type] As Integer)
            Me.X = X
            Me.Value = Value
            Me.Type = [Type]
        End Sub
    End Class

    Public Delegate Sub Editor_SelectionChangedEventHandler()
#End Region

    Private Enum MouseHandlingMode_Enum
        None
        SelectionBox
        MoveEvents
        ResizeLeft
        ResizeRight
        SetFadeIn
        SetFadeOut
        Brush
        AutomationMovePoints
    End Enum

    Private Enum WorkMode_Enum
        Audio
        Midi
        Both
    End Enum


#Region "Properties"

    Public Delegate Sub PlayerSeekRelativeEventHandler(ByVal AddPos As Double)
    Public Delegate Sub StartClipMovementEventHandler(ByVal AlignX As Double)

    Public Delegate Sub ClipGainShortCutEventHandler()


#End Region

#Region "VideoBar"
    ''' <summary>
    ''' Reacts to every video message the project raises. Some cases call this handler again with
    ''' another message, so one message can cause a full relayout and reload.
    ''' </summary>
    Private Sub wProject_VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project.Project_VideoInfo.MessagesEnum, ByVal MessageData As Object) Handles wProject.VideoObjectMessage
        Select Case Message
            Case Project_VideoInfo.MessagesEnum.PlaybackStart
                If Me.wfrmVideo IsNot Nothing Then Me.ifrmVideo.StartPlayback()

            Case Project_VideoInfo.MessagesEnum.PlaybackStop
                If Me.wfrmVideo IsNot Nothing Then Me.ifrmVideo.StopPlayback()

            ' The panel takes the snapshot height, and the tracks container is placed just below
            ' the video panel when it shows or just below the ruler when it doesn't. The resize
            ' handler then lays out the rest of the form.
            Case Project_VideoInfo.MessagesEnum.VideoBarChanged
                Me.PanelVideo.Height = Me.Project.Video.SnapshotHeight
                If Me.Project.Video.HasVideoFile = True And Me.Project.Video.ShowVideoBar = True Then
                    Me.PanelVideo.Visible = True
                    Me.PanelContainer.Top = Me.PanelVideo.Bottom + 1
                Else
                    Me.PanelVideo.Visible = False
                    Me.PanelContainer.Top = Me.RulerPanel.Bottom + 1
                End If
                frmTrackEditor_Resize(Me, Nothing)

            ' Setting ShowVideoBar first makes the VideoChanged pass below show the bar. The cache
            ' is then cleared, so the next paint rebuilds the strip.
            Case Project_VideoInfo.MessagesEnum.VideoShowWindow
                Me.Project.Video.ShowVideoBar = True
                wProject_VideoObjectMessage(Nothing, Project_VideoInfo.MessagesEnum.VideoChanged, Nothing)
                Me.VideoBar_CacheBitmap = Nothing

            Case Project_VideoInfo.MessagesEnum.VideoChanged
                ' The project sends this one message for a video added, removed or restored by
                ' undo, so the bar is laid out again and its strip rebuilt from the new snapshots.
                Me.VideoBar_CacheBitmap = Nothing
                wProject_VideoObjectMessage(Sender, Project_VideoInfo.MessagesEnum.VideoBarChanged, Nothing)
                ' Any open preview is closed first, so at most one preview window exists. Closing
                ' it also runs wfrmVideo_FormClosing, which clears both references.
                If Me.wfrmVideo IsNot Nothing Then
                    Me.wfrmVideo.Close()
                    Me.wfrmVideo = Nothing
                End If
                ' With no file set, the bar has been relaid out and the preview closed, so there
                ' is nothing more to do.
                If Me.Project.Video.VideoFile = "" Then Return

                ' Uses the WMF preview only when the setting allows it and the WMF object reports
                ' itself ready. Otherwise it falls back to the DirectShow preview, and both are
                ' driven through ifrmVideoPreview.
                If GlobalSettings.Engine.useWMFifAvailable AndAlso RuntimeSettings.wmfObj.ReadyToUse(True) Then
                    Me.wfrmVideo = New frmVideoPreviewWMF
                    Me.ifrmVideo = Me.wfrmVideo
                Else
                    Me.wfrmVideo = New frmVideoPreview
                    Me.ifrmVideo = Me.wfrmVideo
                End If

                ' Places the preview near the bottom-right corner of the main form, 20 pixels in
                ' from its right edge and 30 up from its bottom. Showing it with Me as owner keeps
                ' it above the editor.
                Me.wfrmVideo.Left = RuntimeSettings.frmMainObj.Right - Me.wfrmVideo.Width - 20
                Me.wfrmVideo.Top = RuntimeSettings.frmMainObj.Bottom - Me.wfrmVideo.Height - 30
                Me.wfrmVideo.Show(Me)

                If Not Me.ifrmVideo.LoadVideo(Me.Project.Video.VideoFile) Then
                    MsgBox("Error loading video file" & vbNewLine & Me.ifrmVideo.ErrorString, MsgBoxStyle.Critical, "Video Preview")
                    Me.wfrmVideo.Close() : Me.wfrmVideo = Nothing
                    Return
                End If

                ' When the project is already running, the new preview is brought to the cursor's
                ' time and started, so it joins playback in progress.
                If Me.Project.IsPlayingOrRecording Then
                    Me.ifrmVideo.Seek(Me.Project.Cursor.PositionSECS)
                    wProject_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStart, Nothing)
                End If
                ' ErrorString can hold a warning even after a successful load, such as the
                ' seek-precision note set by the DirectShow preview.
                If Me.ifrmVideo.ErrorString <> "" Then MsgBox(Me.ifrmVideo.ErrorString, vbExclamation, "Warning")

            Case Project_VideoInfo.MessagesEnum.VideoCloseWindow
                If Me.wfrmVideo IsNot Nothing Then
                    Me.wfrmVideo.Close()
                    Me.wfrmVideo = Nothing
                End If

            ' While playing or recording the preview runs on its own, so it is only sought when
            ' the transport is stopped.
            Case Project_VideoInfo.MessagesEnum.PosChanged
                If Me.wfrmVideo IsNot Nothing AndAlso Me.wProject.IsPlayingOrRecording = False Then
                    Me.ifrmVideo.Seek(CType(MessageData, Project_VideoInfo.MessageData_PosChanged).NewPositionSecs)
                End If


                ' Only the area right of EventsStartX is invalidated, since that is where the
                ' cursor line is drawn.
                If Me.PanelVideo.Visible Then
                    Dim r As Rectangle = Me.PanelVideo.ClientRectangle
                    Me.PanelVideo.Invalidate(New Rectangle(Me.EventsStartX, 0, r.Width - Me.EventsStartX, r.Height))
                End If
        End Select

    End Sub

    Private Sub PanelVideo_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PanelVideo.MouseDown
        Me.evClickPlaybackCursor(Me, e.X)
    End Sub

    Private Sub PanelVideo_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PanelVideo.MouseMove
        If Me.Project.IsPlayingOrRecording = True Then Return
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.evClickPlaybackCursor(Me, e.X)
        End If
    End Sub

    ''' <summary>
    ''' Redraws the cached strip only when needed, then paints it with the cursor line on top.
    ''' Scrolling and zooming trigger a rebuild, but cursor moves only repaint.
    ''' </summary>
    Private Sub PanelVideo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PanelVideo.Paint
        If Me.Project.Video.HasVideoFile = False Then Return

        If Me.VideoBar_PrevBeatPos <> Me.ViewBeatPos OrElse Me.VideoBar_PrevViewPixelsPerBeat <> Me.ViewPixelsPerBeat _
           OrElse Me.VideoBar_PrevSnapshotWidth <> Me.Project.Video.SnapshotWidth OrElse Me.VideoBar_CacheBitmap Is Nothing Then
            Dim rec As Rectangle = Me.PanelVideo.ClientRectangle
            Dim b As New Bitmap(rec.Width, Me.Project.Video.SnapshotHeight)
            Dim g As Graphics = Graphics.FromImage(b)
            Dim ScaleSnapshot As Boolean = Me.Project.Video.SnapshotResizeRatio <> 1.0
            Dim DrawX, DrawBeatPos, BeatsPerSnapshot, DrawWidth, Ind As Integer
            Dim SnapshotWidth As Integer = Me.Project.Video.SnapshotWidth

            ' A snapshot covers a whole number of beats, rounded up so that neighbouring images
            ' don't overlap. For example, a snapshot width of 100 with 30 pixels per beat gives
            ' 100 \ 30 + 1 = 4 beats, drawn every 120 pixels.
            BeatsPerSnapshot = SnapshotWidth \ Me.ViewPixelsPerBeat + 1
            DrawWidth = BeatsPerSnapshot * Me.ViewPixelsPerBeat

            ' Tiles are aligned to multiples of BeatsPerSnapshot, so the strip doesn't shift while
            ' scrolling. With 4 beats per tile and a view starting at beat 10, drawing starts at
            ' beat 8, at EventsStartX minus 2 * 30 = 60 pixels.
            If (Me.ViewBeatPos Mod BeatsPerSnapshot) = 0 Then
                DrawX = Me.EventsStartX
                DrawBeatPos = Me.ViewBeatPos
            Else
                DrawX = Me.EventsStartX - (Me.ViewBeatPos Mod BeatsPerSnapshot) * Me.ViewPixelsPerBeat
                DrawBeatPos = Me.ViewBeatPos - Me.ViewBeatPos Mod BeatsPerSnapshot
            End If

            Dim img As Image
            Dim ImagePosSecs As Double
            Dim SampleRef As Integer
            Do While DrawX < Me.PanelVideo.Width
                ' Turns the tile's beat into seconds through the engine's sample clock, then takes
                ' the snapshot nearest to that time. A missing image leaves its tile blank.
                ImagePosSecs = Me.Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(DrawBeatPos, SampleRef) / AE.SampleRate
                Ind = Me.Project.Video.Util_GetNearestSnapshotIndex(ImagePosSecs)

                img = Me.Project.Video.SnapshotImage(Ind)
                If img IsNot Nothing Then
                    ' When the resize ratio isn't 1, each image is stretched to the project's
                    ' snapshot size. Otherwise it is drawn at its own size.
                    If ScaleSnapshot Then
                        Dim destRect As New Rectangle(DrawX, 0, Me.Project.Video.SnapshotWidth, Me.Project.Video.SnapshotHeight)
                        Dim srcRect As New Rectangle(0, 0, img.Width, img.Height)
                        g.DrawImage(img, destRect, srcRect, GraphicsUnit.Pixel)
                    Else
                        g.DrawImage(img, New Point(DrawX, 0))
                    End If
                End If
                DrawX += DrawWidth
                DrawBeatPos += BeatsPerSnapshot
            Loop
            g.Dispose()

            ' Saving the view values here lets the test above skip the rebuild until one of them
            ' changes.
            Me.VideoBar_CacheBitmap = b
            Me.VideoBar_PrevBeatPos = Me.ViewBeatPos
            Me.VideoBar_PrevViewPixelsPerBeat = Me.ViewPixelsPerBeat
            Me.VideoBar_PrevSnapshotWidth = Me.Project.Video.SnapshotWidth
        End If

        ' The clip stops the strip from covering the area left of EventsStartX.
        e.Graphics.SetClip(New Rectangle(Me.EventsStartX, 0, Me.PanelVideo.Width, Me.PanelVideo.Height))

        e.Graphics.DrawImage(Me.VideoBar_CacheBitmap, 0, 0)

        ' The cursor's beat offset from the view start is turned into pixels. It is drawn only if
        ' the cursor is not before the view and falls inside the container width, one pixel left
        ' of its computed X.
        Dim pc As Double = (Me.PlaybackCursor.Position - Me.ViewBeatPos)
        If pc >= 0 Then
            Dim XX As Integer = pc * Me.ViewPixelsPerBeat + Me.EventsStartX

            If XX < Me.GfControlContainer1.Width Then
                e.Graphics.DrawLine(Me.CursorPen, XX - 1, 0, XX - 1, Me.PanelVideo.ClientRectangle.Height)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the flag is changed here, and redrawing the bar is left to the project's response to
    ''' that change.
    ''' </summary>
    Private Sub lblHideVideo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHideVideo.LinkClicked
        If Me.Project Is Nothing Then Return
        Me.Project.Video.ShowVideoBar = False
    End Sub

    ''' <summary>
    ''' After changing the snapshot zoom, VideoBarChanged is raised so the panel height and layout
    ''' follow the new snapshot size.
    ''' </summary>
    Private Sub btnVideoBarZoomIn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideoBarZoomIn.Click
        If Me.Project Is Nothing Then Return
        Me.Project.Video.SnapZoomIn()
        Me.Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoBarChanged, Nothing)
    End Sub

    Private Sub btnVideoBarZoomOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVideoBarZoomOut.Click
        If Me.Project Is Nothing Then Return
        Me.Project.Video.SnapZoomOut()
        Me.Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoBarChanged, Nothing)
    End Sub

    ''' <summary>
    ''' Clears both references when the preview closes, including when the user closes it, so later
    ''' messages skip the missing window.
    ''' </summary>
    Private Sub wfrmVideo_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles wfrmVideo.FormClosing
        Me.wfrmVideo = Nothing
        Me.ifrmVideo = Nothing
    End Sub


#End Region
End Class
