' Drives playback and single-clip editing of the project from a small control form, and forwards
' channel, EQ and noise gate choices to the main form through MainFormCalls. Project and cursor
' events never touch the controls directly: they write a slash-separated message into
' frmThreadTimer.Tag, and the timer's Tick handler later parses it, updates the position caption
' and refreshes the clip panel. Trim commands first resolve exactly one clip under the cursor in
' SelectedChannelID via PrepareSingleClipEdit and GetSingleClip, then save an undo snapshot, call
' the project's edit methods and refresh the events view. SelectedChannelID and the selected-clip
' fields are the state these paths share.
Imports AudioEngine
Imports GlobalDefinitions
Imports BriteRel
Imports Project

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Raised only around MainFormCalls.SelectChannel in mnuChannelN_Click, so it is True exactly
    ''' while the main form handles a channel change that started from this form.
    ''' </summary>
    Private isUpdatingChannel As Boolean = False

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnQuickFadeOut As CtrlButtonEx1
    Friend WithEvents btnQuickFadeIn As CtrlButtonEx1
    Friend WithEvents btnDecClipGainFINE As CtrlButtonEx1
    Friend WithEvents btnIncClipFINE As CtrlButtonEx1
    Friend WithEvents mnuClipSelection As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents btnMoveClip As CtrlButtonEx1
    Friend WithEvents btnClipSetPosition As CtrlButtonEx1
    Friend WithEvents mnuClearSolo As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClearAllSolo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearMute As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClearAllMute As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddMusicChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddRecordingChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkAudioNotifications As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCurClipGain As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuProject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnJumpToStart As CtrlButtonEx1
    Friend WithEvents btnJumpToEnd As CtrlButtonEx1
    Friend WithEvents btnJumpBackward As CtrlButtonEx1
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents mnuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuTrim As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSplit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMovement As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFadeInOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClipGain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnAddMusic As CtrlButtonEx1
    Friend WithEvents mnuAddMusicToChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowAlways As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpLink As System.Windows.Forms.ToolStripMenuItem

    Private Const HelpLink As String = "http://www.mixer-help.example/links/dravatix/kc-help.html"

    ' Constants
    Dim QuickFadeTimeMS() As Integer = {10, 50, 100, 250, 500, 750, 1000}

    ' Reference to Project / Main Form
    Private WithEvents wProject As ProjectClass
    Private WithEvents PlaybackCursor As PlaybackCursor
    ''' <summary>
    ''' Transport, channel, EQ, noise gate and voice removal requests from this form are routed
    ''' through this interface.
    ''' </summary>
    Private WithEvents MainFormCalls As iMainFormKC
    Private MainForm As frmMain

    ' Current selections
    Private SelectedChannelID As Long
    Private wSelectedClipID As Long
    ''' <summary>
    ''' Channel that owns the selected clip; GetSingleClip accepts an ID match against the selected
    ''' clip only when this equals SelectedChannelID, because the ID match alone does not tie the
    ''' clip to the channel being searched.
    ''' </summary>
    Private wSelectedClipChannelID As Long
    Private wTaggedClipID As Long
    Private wTaggedClipChannelID As Long
    ' Backgroud mouse hover descriptions
    Private ButtonsShortcuts As New List(Of KeyShortCutClass)

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Cursor position update "

    Private Sub Project_evStartPlayback(ByVal Cursor As PlaybackCursor) Handles wProject.evStartPlayback

    End Sub

    ''' <summary>
    ''' Posts the plain "PositionChanged" message, not the player variant, so the next tick
    ''' refreshes the clip panel regardless of the throttle counter.
    ''' </summary>
    Private Sub Project_evStopPlayback(ByVal Cursor As PlaybackCursor) Handles wProject.evStopPlayback
        Dim BeatN As Double = Cursor.Position
        frmThreadTimer.Tag = "PositionChanged/" & Util.GetMinutesSecsCaption(BeatN, False, False) & "/" & BeatN
    End Sub

    Private Sub btnPlay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        ' One button toggles the transport: stop while playing or recording, start otherwise.
        If wProject.IsPlayingOrRecording Then
            MainFormCalls.btnStop_Click(Me, Nothing)
        Else
            MainFormCalls.btnStart_Click(Me, Nothing)
        End If
    End Sub

    Private Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnStop.Click
        MainFormCalls.btnStop_Click(Me, Nothing)
    End Sub

    ''' <summary>
    ''' PlayerChange separates cursor movement driven by playback from other moves; the tick handler
    ''' throttles clip refreshes only for the former.
    ''' </summary>
    Private Sub PlaybackCursor_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean) Handles PlaybackCursor.PositionChanged
        If PlayerChange Then
            frmThreadTimer.Tag = "PositionChangedPlayer/" & Util.GetMinutesSecsCaption(NewPos, False, False) & "/" & NewPos
        Else
            frmThreadTimer.Tag = "PositionChanged/" & Util.GetMinutesSecsCaption(NewPos, False, False) & "/" & NewPos
        End If
    End Sub

    ''' <summary>
    ''' The Tag works as a single-slot mailbox: a message overwritten before a tick is lost, which
    ''' is acceptable because only the newest position matters. Message format is
    ''' "kind/caption/beat".
    ''' </summary>
    Private Sub frmThreadTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmThreadTimer.Tick
        If frmThreadTimer.Tag Is Nothing Then Exit Sub
        ' Static, so the counter survives between ticks.
        Static wCount As Integer = 0
        Dim wFlag As Boolean = False
        Dim wParts() As String = Split(frmThreadTimer.Tag, "/")
        Select Case wParts(0)
            Case "PositionChanged", "PositionChangedPlayer"
                btnPosition.Text = "Position: " & wParts(1)
                If wParts(0) = "PositionChangedPlayer" Then
                    ' Counts modulo 8, so during playback the clip panel is refreshed once per
                    ' eight player messages: counts 1 to 7 skip, the eighth wraps to 0 and
                    ' refreshes.
                    wCount = (wCount + 1) And &H7
                Else
                    wFlag = True
                End If
        End Select
        If wFlag Or wCount = 0 Then
            ' The beat text in the third field is converted implicitly to Double for the lookup.
            UpdateCurrentClip(wParts(2))
        End If
        ' Cleared so later ticks do nothing until a new message arrives.
        frmThreadTimer.Tag = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Update currently selected clip panel with current clip, based on Cursor position
    ''' </summary>
    ''' <param name="BeatPos"></param>
    ''' <remarks></remarks>
    Private Sub UpdateCurrentClip(ByVal BeatPos As Double)

        Dim wEvRefList As List(Of Project_Util.EventReference)
        ' Lists the clips lying under the given beat on the selected channel only.
        wEvRefList = wProject.Util.GetEventsAtBeatN(BeatPos, SelectedChannelID)

        ' Reset before the lookup so a stale selection never survives a cursor move.
        SelectedClipID = 0
        If wEvRefList.Count = 0 Then
            btnSelectedClip.Text = btnSelectedClipCaption("(None)")
            btnSelectedClip.Tag = Nothing
        ElseIf wEvRefList.Count = 1 Then
            If wEvRefList(0).HasEventObj Then
                btnSelectedClip.Text = btnSelectedClipCaption(wEvRefList(0).EventOBJ.Title)
                ' With one clip the Tag holds its numeric EventID; with none it is Nothing and
                ' with several a string, so readers of the Tag must check its type.
                btnSelectedClip.Tag = wEvRefList(0).EventID
                DisplayClipData(wEvRefList(0).EventOBJ)
            Else
                Throw New Exception("UpdateCurrentClip: Expected HasEventObj")
            End If
        Else
            btnSelectedClip.Text = btnSelectedClipCaption("Multiple")
            ' Builds "channel;id;id;" with a trailing separator, e.g. channel 3 with clips 10 and
            ' 12 gives "3;10;12;".
            Dim wTag As String = SelectedChannelID & ";"
            For Each wev As Project_Util.EventReference In wEvRefList
                wTag &= wev.EventID & ";"
            Next
            btnSelectedClip.Tag = wTag
        End If

    End Sub

    ''' <summary>
    ''' Display clip data for a Single selected clip
    ''' </summary>
    ''' <param name="wEvent"></param>
    ''' <remarks></remarks>
    Private Sub DisplayClipData(ByVal wEvent As WaveEventClass)
        lblCurClipGain.Text = GetClipGainCaption(wEvent.Gain)
    End Sub

    ''' <summary>
    ''' Format already prints the minus sign, so only non-negative values get an explicit plus: -3.5
    ''' gives "-3.5 dB", 0 gives "+0.0 dB", 2 gives "+2.0 dB".
    ''' </summary>
    Private Function GetClipGainCaption(ByVal GaindB As Double) As String
        If GaindB < 0 Then
            Return "Current clip gain: " & Format(GaindB, "#0.0") & " dB"
        Else
            Return "Current clip gain: +" & Format(GaindB, "#0.0") & " dB"
        End If
    End Function

    ' Button captions
    Private Function btnSelectedClipCaption(ByVal Text As String) As String
        Return "Selected clip: " & Text
    End Function


#Region " Context menu events "

    ''' <summary>
    ''' Attached without a Handles clause; each menu item's Tag carries a channel ID, and channels
    ''' that are not of Input type are ignored.
    ''' </summary>
    Private Sub mnuChannelN_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuSender As ToolStripMenuItem = sender
        Dim wID As Long = mnuSender.Tag
        Dim wChannel As Project.AudioChannel = wProject.AudioChannel(wID)
        If wChannel.Type = Global.Project.AudioChannel.AudioChannelType.Input Then
            SelectChannel(wChannel)
            isUpdatingChannel = True
            MainFormCalls.SelectChannel(wChannel.ID)
            isUpdatingChannel = False
        End If
    End Sub

    ''' <summary>
    ''' The menu item's Tag identifies the EQ setting passed to the main form, while its Text
    ''' becomes the button caption.
    ''' </summary>
    Private Sub mnuEQ_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wMenuItem As ToolStripMenuItem = sender
        MainFormCalls.SelectEQSetting(SelectedChannelID, wMenuItem.Tag)
        btnPostEQ.Text = GetEQBtnCaption(wMenuItem.Text)
        Notify("New setting: " & btnPostEQ.Text, 0)
    End Sub

    Private Sub mnuNoiseGate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim wMenuItem As ToolStripMenuItem = sender
        MainFormCalls.SelectNoiseGateSetting(SelectedChannelID, wMenuItem.Tag)
        btnNoiseGate.Text = GetNoiseGateBtnCaption(wMenuItem.Text)
        Notify("New setting: " & btnNoiseGate.Text, 0)
    End Sub

#End Region

#Region " Context menu invoke "

    Private Sub btnNoiseGate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoiseGate.Click
        ' Opens the menu at 80% of the button's width and height relative to the button, e.g. a
        ' 100 by 40 button gives the point (80, 32).
        mnuNoiseGate.Show(btnNoiseGate, New System.Drawing.Point(btnNoiseGate.Width * 0.8, btnNoiseGate.Height * 0.8))
    End Sub

    Private Sub btnPostEQ_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPostEQ.Click
        mnuEQ.Show(btnPostEQ, New System.Drawing.Point(btnPostEQ.Width * 0.8, btnPostEQ.Height * 0.8))
    End Sub

#End Region

#Region " Filters track bar - Scroll events "

    Private Sub TrkBarVoiceRemoval_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrkBarVoiceRemoval.Scroll
        ' Only music audio channels are affected; any other channel object leaves the slider move
        ' without effect.
        Dim wObject As Object = Project.Channel(SelectedChannelID)
        If TypeOf wObject Is Project.AudioChannel Then
            Dim wChannel As Project.AudioChannel = wObject
            If wChannel.IsMusicChannel Then
                ' The undo state is saved before the value changes so that undo restores the
                ' previous setting.
                wChannel.SaveUndoState("change voice removal", UndoStateTypeENUM.SignalSettings, UndoClass.InternalType.VoiceRemoval, 0, False)
                ' The channel stores a fraction while the main form receives the raw slider value,
                ' e.g. 75 becomes 0.75 here and stays 75 there.
                wChannel.VoiceRemoval = TrkBarVoiceRemoval.Value / 100
                MainFormCalls.UpdateBottomPanel_VoiceRemovalTrackBar(wChannel.ID, TrkBarVoiceRemoval.Value)
                Notify(TrkBarVoiceRemoval.Value & "% Voice removal")
            End If
        End If
    End Sub

#End Region

    Private Sub BtnTrimRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnTrimRight.Click
        Dim CursorPosBeatN As Double = wProject.Cursor.Position
        Dim wClipID As Long
        Dim wEvRef As Project_Util.EventReference
        ' Stops silently when no single clip can be resolved, and with a beep while recording.
        If Not PrepareSingleClipEdit(CursorPosBeatN, wEvRef, wClipID) Then Exit Sub
        ' Snapshot taken after the clip is resolved, so a failed lookup adds no undo entry, and
        ' before the resize so undo restores the untrimmed clip.
        Util_CreateEventsUndo("Trim right")
        Dim wEvent As WaveEventClass = wEvRef.EventOBJ
        Dim ChannelID As Long = wEvRef.ChannelID
        Dim EvSizeBeats As Double = wEvent.GetEndBeatN(wProject.AudioEngineOBJ.MidiClock, 0)
        ' Negative delta pulls the right edge back to the cursor, e.g. a clip ending at beat 16
        ' with the cursor at 12 gives -4.
        Dim wDeltaBeats As Double = (EvSizeBeats - CursorPosBeatN) * -1
        wProject.Edit.Events.ResizeEventRight(wClipID, wDeltaBeats, ChannelID, False)
        wProject.Edit.UpdateEventsView(Me, ChannelID)
        Notify("Trim right", 0)
    End Sub

    Private Sub btnTrimLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTrimLeft.Click
        Dim CursorPosBeatN As Double = wProject.Cursor.Position
        Dim wClipID As Long
        Dim wEvRef As Project_Util.EventReference
        If Not PrepareSingleClipEdit(CursorPosBeatN, wEvRef, wClipID) Then Exit Sub
        Util_CreateEventsUndo("Trim left")
        Dim wEvent As WaveEventClass = wEvRef.EventOBJ
        Dim ChannelID As Long = wEvRef.ChannelID
        ' Positive delta moves the left edge forward to the cursor, e.g. a clip starting at beat 8
        ' with the cursor at 10 gives +2.
        Dim wDeltaBeats As Double = CursorPosBeatN - wEvent.BeatPos
        wProject.Edit.Events.ResizeEventLeft(wClipID, wDeltaBeats, ChannelID, False)
        wProject.Edit.UpdateEventsView(Me, ChannelID)
        Notify("Trim left", 0)
    End Sub

    ''' <summary>
    ''' Returns True and fills both ByRef arguments only when a single clip is found; recording is
    ''' the only case that beeps.
    ''' </summary>
    Private Function PrepareSingleClipEdit(ByVal BeatN As Double, ByRef wEvRef As Project_Util.EventReference, ByRef wClipID As Long) As Boolean
        If wProject.IsRecording Then
            Beep() : Return False
        End If
        wClipID = GetSingleClip(BeatN, wEvRef)
        ' A nonzero clip ID converts to True; 0 means no usable clip.
        If wClipID Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the clip's EventID, or 0 when recording, when no channel is selected or when the
    ''' choice is ambiguous; wEvRef is set only on success.
    ''' </summary>
    Private Function GetSingleClip(ByVal BeatN As Double, ByRef wEvRef As Project_Util.EventReference) As Long
        If wProject.IsRecording Then Return 0
        If SelectedChannelID = 0 Then Return 0
        Dim wEvRefList As List(Of Project_Util.EventReference) = wProject.Util.GetEventsAtBeatN(BeatN, SelectedChannelID)

        Dim wEventsCount As Integer = wEvRefList.Count
        ' While playing only an unambiguous single clip is accepted, with no fallback to the
        ' selected clip.
        If Me.Project.IsPlaying Then ' While playing we don't allow operations on Selection
            If wEventsCount = 1 Then
                wEvRef = wEvRefList(0)
                Return wEvRefList(0).EventID
            Else
                Return 0
            End If
        End If

        If wEventsCount = 1 Then
            wEvRef = wEvRefList(0)
            Return wEvRefList(0).EventID
        End If
        ' When stopped and several clips overlap the beat, the selected clip breaks the tie.
        For Each wEvRef1 As Project_Util.EventReference In wEvRefList
            If wEvRef1.EventID = SelectedClipID Then
                If SelectedChannelID = wSelectedClipChannelID Then ' Channel check is always needed
                    wEvRef = wEvRef1
                    Return wEvRef1.EventID
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' The undo manager decides through ShouldAddUndo whether an entry is added for this channel,
    ''' type and internal type; otherwise the events of SelectedChannelID are snapshotted, which
    ''' covers the trims since their clip is always looked up on that channel.
    ''' </summary>
    Private Sub Util_CreateEventsUndo(ByVal Title As String, Optional ByVal InternalType As Integer = 0)
        If wProject.Undo.ShouldAddUndo(SelectedChannelID, UndoStateTypeENUM.Events, InternalType) = False Then Exit Sub
        Dim wUndo As New UndoClass
        wUndo.ChannelID = SelectedChannelID
        wUndo.UndoType = UndoStateTypeENUM.Events
        wUndo.Title = Title
        wUndo.InternalTypeID = InternalType
        Dim wState As New UndoState.EventsCopy
        wState.SaveState(wProject, SelectedChannelID)
        wUndo.States.Add(wState)
        wProject.Undo.AddUndo(wUndo)
    End Sub

    ''' <summary>
    ''' Same pattern as the events undo, but snapshots the channel's signal settings.
    ''' </summary>
    Private Sub Util_CreateChannelSettingsUndo(ByVal Title As String, Optional ByVal InternalType As Integer = 0)
        If wProject.Undo.ShouldAddUndo(SelectedChannelID, UndoStateTypeENUM.SignalSettings, InternalType) = False Then Exit Sub
        Dim wUndo As New UndoClass
        wUndo.ChannelID = SelectedChannelID
        wUndo.UndoType = UndoStateTypeENUM.SignalSettings
        wUndo.Title = Title
        wUndo.InternalTypeID = InternalType
        Dim wState As New UndoState.ChannelSignalSettings
        wState.SaveState(wProject, SelectedChannelID)
        wUndo.States.Add(wState)
        wProject.Undo.AddUndo(wUndo)
    End Sub

    Private Sub FxTreeView_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FxTreeView.KeyPress
        Try
            ' Character code 13 is Enter, which runs the same action as a double-click on the
            ' tree.
            If Asc(e.KeyChar) = 13 Then
                FxTreeView_DoubleClick(Nothing, Nothing)
                e.Handled = True
            End If
        Catch ex As Exception
            ' Any exception from the action is swallowed and the key is still marked as handled.
            e.Handled = True

        End Try
    End Sub


End Class
