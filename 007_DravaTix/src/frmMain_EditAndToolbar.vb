' Connects the main window's edit menu, transport buttons, toolbars, channel menus, clip gain
' popup, selection menus, record and volume controls, options and project import to the shared
' ProjectOBJ and TrackEditor. Most handlers exit early when ProjectOBJ is Nothing. The iMainFormKC
' and iMainForm members forward to the same click handlers with Nothing arguments, so the sender
' value matters: btnPaste_Click uses it to choose between in-place paste and the paste-at dialog,
' and btnClipGain_Click uses it to decide where the popup is placed. Every channel-adding path
' records one undo entry through utilAddNewChannelUndo and then calls PutMainsAtLast. The clip
' gain popup shares the StartGainList field with its change handlers.
Imports GlobalDefinitions
Imports Project
Imports CommonForms
Imports TrackEditor
Imports BriteRel
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements Global.TrackEditor.iMainForm, iMainFormKC

#Region " EDIT MENU "

    Private Sub mnuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The second argument is True only while the track editor is in Brush mode; btnCopy_Click
        ' passes the same flag.
        Project.ProjectClass.Clipboard.Copy(False, (Me.TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush))
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A non-Nothing sender sends btnPaste_Click down its in-place branch, pasting at the
        ' cursor.
        Me.btnPaste_Click(New Object, Nothing)
    End Sub

    Private Sub mnuPasteAt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A Nothing sender sends btnPaste_Click down its dialog branch, which opens frmPasteAt.
        btnPaste_Click(Nothing, Nothing)
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TrackEditor.DeleteSelectedEvents(-1)
    End Sub
#End Region

#Region " Playback Buttons "

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        ' Steps back five units from the cursor. The target is not clamped here, so a position of
        ' 3 passes -2 to Seek.
        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position - 5)
    End Sub

    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + 5)
    End Sub

    Private Sub btnGoToEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Seeks to the value GetProjectLength returns, which puts the cursor at the end of the
        ' project.
        ProjectOBJ.Seek(ProjectOBJ.Util.GetProjectLength)
    End Sub
#End Region

#Region " TOOL BAR EVENTS "
    ''' <summary>
    ''' Recolours the clear buttons as indicators: green while any channel is soloed and gold while
    ''' any channel is muted; otherwise they are transparent.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelSoloMuteChanged() Handles ProjectChannelEvents.ChannelSoloMuteChanged
        Dim SoloVisible As Boolean = (ProjectOBJ.Util.SoloedChannelsCount(True) > 0)
        Dim MuteVisible As Boolean = (ProjectOBJ.Util.MutedChannelsCount(True) > 0)
        If SoloVisible = True Then
            Me.btnClearSolo.BackColor = System.Drawing.Color.DarkSeaGreen
        Else
            Me.btnClearSolo.BackColor = System.Drawing.Color.Transparent
        End If

        If MuteVisible = True Then
            Me.btnClearMute.BackColor = System.Drawing.Color.Gold
        Else
            Me.btnClearMute.BackColor = System.Drawing.Color.Transparent
        End If

        ' The properties tab is refreshed only when the selected channel ID resolves to an
        ' AudioChannel.
        Dim tmpChannel As AudioChannel = ProjectOBJ.AudioChannel(SelectedChannelID)
        If tmpChannel Is Nothing = False Then UpdateChannelTab_Properties(tmpChannel)
    End Sub
#End Region

#Region " add channel "

    ''' <summary>
    ''' Builds one undo entry holding a single ChannelAdded state. Callers pass a caption that is
    ''' prefixed with "add", giving captions such as "add music channel". The state is saved from
    ''' the project after the channel already exists, so callers must create the channel before
    ''' calling this.
    ''' </summary>
    Private Sub utilAddNewChannelUndo(ByVal NewChannelID As Long, ByVal UndoCaption As String)
        Dim newUndo As UndoClass = New UndoClass("add " + UndoCaption, NewChannelID, BriteRel.UndoStateTypeENUM.Track, UndoClass.InternalType.None)
        Dim newState As UndoState.ChannelAdded = New UndoState.ChannelAdded
        newState.ChannelID = NewChannelID
        newState.UndoType = BriteRel.UndoStateTypeENUM.Track
        newState.SaveState(ProjectOBJ, NewChannelID)
        newUndo.States.Add(newState)
        ProjectOBJ.Undo.AddUndo(newUndo)
    End Sub


    ''' <summary>
    ''' The interface asks for a recording channel, and that is served by adding an ordinary audio
    ''' channel. The new channel's ID is returned.
    ''' </summary>
    Private Function iMainFormKC_mnuAddRecordingChannel_Click(ByVal sender As Object) As Long Implements iMainFormKC.mnuAddRecordingChannel_Click
        Return mnuAddAudioChannel_Click(sender, Nothing)
    End Function

    Private Function mnuAddAudioChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Long
        Dim newTrackID As Long
        newTrackID = ProjectOBJ.Edit.Track.AddNewAudioTrack
        utilAddNewChannelUndo(newTrackID, "channel")
        ' Called after every add so that main channels stay at the end of the channel order, with
        ' new tracks placed before them.
        ProjectOBJ.Edit.Track.PutMainsAtLast()
        Return newTrackID
    End Function

    Private Sub mnuAddAuxiliar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newChannelID As Long = ProjectOBJ.Edit.Track.AddNewAuxiliar()
        utilAddNewChannelUndo(newChannelID, "auxiliar")
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub


    Private Function iMainFormKC_mnuAddMusicChannel_Click(ByVal sender As Object) As Long Implements iMainFormKC.mnuAddMusicChannel_Click
        Return mnuAddMusicChannel_Click(sender, Nothing)
    End Function

    Private Function mnuAddMusicChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As Long
        Dim newChannelID As Long = ProjectOBJ.Edit.Track.AddNewMusicTrack()
        utilAddNewChannelUndo(newChannelID, "music channel")
        ProjectOBJ.Edit.Track.PutMainsAtLast()
        Return newChannelID
    End Function

    Private Sub mnuAddSubGroup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NewChannelID As Long = ProjectOBJ.Edit.Track.AddNewSubGroup
        utilAddNewChannelUndo(NewChannelID, "subgroup")
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Refuses the add before any channel is created, so no undo entry is recorded when there
        ' is no free output.
        If ProjectOBJ.Audio.CanAddNewMainChannel = False Then
            MsgBox("All outputs already have main faders assigned to them", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Exit Sub
        End If

        Dim NewChannelID As Long = ProjectOBJ.Edit.Track.AddNewMain

        utilAddNewChannelUndo(NewChannelID, "main")
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub

    Private Sub mnuAddMidiChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim NewChannelID As Long = ProjectOBJ.Edit.Track.AddNewMidiTrack()
        utilAddNewChannelUndo(NewChannelID, "midi")
        ProjectOBJ.Edit.Track.PutMainsAtLast()
    End Sub
#End Region

#Region " BOTTOM MAIN BAR"


    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' Same copy as mnuCopy_Click, but this handler first checks that a project is loaded.
        Project.ProjectClass.Clipboard.Copy(False, (Me.TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush))
    End Sub

    Private Sub ibtnRewind_Click(ByVal sender As Object, ByVal e As EventArgs)
        btnRewind_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Shared by both interfaces and by ibtnRewind_Click. It seeks to the project start.
    ''' </summary>
    Public Sub btnRewind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Implements iMainFormKC.btnRewind_Click, Global.TrackEditor.iMainForm.btnRewind_Click
        If ProjectOBJ Is Nothing Then Exit Sub
        ProjectOBJ.Seek(0)
    End Sub

    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        ' The flag is cleared before the redo runs. If it is still False afterwards, nothing
        ' refreshed the clip panel during DoRedo, so the refresh is done here.
        ClipPanel_UpdateCalled = False
        ProjectOBJ.Undo.DoRedo()

        If ClipPanel_UpdateCalled = False Then
            Call UpdateClipTab() ''update clip properties tab if exists
        End If
    End Sub

    Private Sub iMainFormKC_RedoClick() Implements iMainFormKC.RedoClick
        btnRedo_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Checks sender to choose the mode. Any non-Nothing sender pastes in place at the cursor, and
    ''' Nothing opens the paste-at dialog. Pasting is refused with a beep while the project is
    ''' playing or recording.
    ''' </summary>
    Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        If ProjectOBJ.IsPlayingOrRecording Then
            Beep()
            Exit Sub
        End If

        If sender IsNot Nothing Then
            'user used toolbar buttons paste button -> paste in-place
            If Project.ProjectClass.Clipboard.PrepareToPaste(ProjectOBJ.FirstSelectedChannel) = True Then
                Project.ProjectClass.Clipboard.PasteAt(ProjectOBJ.Cursor.Position, Me, False)
                ' Raised after the paste because pasted events can extend the project.
                ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)
            Else
                'does nothing -> could not paste
            End If
        Else
            'user used menu item paste-at -> show paste at dialog
            Dim SrcChannel As Long = ProjectOBJ.FirstSelectedChannel
            ' When no channel is selected (-1), the first channel in display order is used. With
            ' no channels at all the dialog still receives -1.
            If SrcChannel = -1 AndAlso ProjectOBJ.ChannelsOrder.Count > 0 Then SrcChannel = ProjectOBJ.ChannelsOrder(0)

            Dim tmpF As frmPasteAt = New frmPasteAt
            tmpF.StartChannelID = SrcChannel
            tmpF.Project = ProjectOBJ
            tmpF.ShowDialog(Me)
            ' Raised after the modal dialog closes in every case, including when it was cancelled.
            ProjectOBJ.RaiseEvent_ProjectLengthChanged(Me)
        End If
    End Sub

    Private Sub iMainFormKC_ClearAllMute() Implements iMainFormKC.ClearAllMute
        btnClearMute_Click(Nothing, Nothing)
    End Sub

    Private Sub btnClearMute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        For Each Channel As AudioChannel In ProjectOBJ.AudioChannels
            ' Assigning Nothing sets Mute to its type's default value. Audio and MIDI channels are
            ' cleared in separate loops because they are separate collections.
            Channel.Mute = Nothing
        Next
        For Each Channel As MidiChannel In ProjectOBJ.MidiChannels
            Channel.Mute = Nothing
        Next
    End Sub

    Private Sub iMainFormKC_ClearAllSolo() Implements iMainFormKC.ClearAllSolo
        btnClearSolo_Click(Nothing, Nothing)
    End Sub

    Private Sub btnClearSolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        For Each Channel As AudioChannel In ProjectOBJ.AudioChannels
            ' Same reset as btnClearMute_Click, applied to Solo.
            Channel.Solo = Nothing
        Next
        For Each Channel As MidiChannel In ProjectOBJ.MidiChannels
            Channel.Solo = Nothing
        Next
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TrackEditor IsNot Nothing Then
            ' A synthetic Delete key press is sent through the editor's key handler, so the button
            ' behaves exactly like pressing the key.
            Dim tmpArgs As KeyEventArgs = New KeyEventArgs(Keys.Delete)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, tmpArgs)
        End If
    End Sub

    Private Sub btnSplit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TrackEditor IsNot Nothing Then
            ' The S key is sent the same way, so the split uses the editor's keyboard handling.
            Dim tmpArgs As KeyEventArgs = New KeyEventArgs(Keys.S)
            TrackEditor.frmTrackEditor_KeyDown(Nothing, tmpArgs)
        End If
    End Sub

#Region " clip gain stuff"

    ''' <summary>
    ''' For each event ID, records the clip's ID, its channel list index and its current gain into
    ''' wList. The index is passed by reference and is overwritten by FindEvent, which is why it is
    ''' reset to 0 on every pass. An ID that FindEvent cannot resolve fails on tmpClip.ID.
    ''' </summary>
    Private Sub pvFill_StartGainList_UsingIDs(ByVal EventsIDs As List(Of Long), ByVal wList As List(Of SelectedClipsGain))
        Dim tmpStartIndex As Long
        Dim tmpClip As AudioEngine.WaveEventClass
        For Each ID As Long In EventsIDs
            tmpStartIndex = 0
            tmpClip = ProjectOBJ.Util.FindEvent(ID, tmpStartIndex, True) 'find clip ID; startIndex now has the channel list index
            wList.Add(New SelectedClipsGain(tmpClip.ID, tmpStartIndex, tmpClip.Gain))
        Next
    End Sub

    Private Sub TrackEditor_ClipGainShortCut() Handles TrackEditor.ClipGainShortCut
        ' Passing Me rather than btnClipGain makes ShowAt True, so the shortcut opens the form
        ' positioned around the mouse cursor.
        btnClipGain_Click(Me, Nothing)
    End Sub

    Private Sub btnClipGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TrackEditor Is Nothing Then Exit Sub
        If ProjectOBJ Is Nothing Then Exit Sub

        Dim OKToProcedeSelected As Boolean
        Dim OKToProcedeBrush As Boolean
        Dim SelectedClips As List(Of Long)
        Dim ShowAtCursorPos As Integer
        Dim tmpNewClip As AudioEngine.WaveEventClass

        ' Gain can be edited in two cases: Standard mode with selected audio events, or Brush mode
        ' with audio clips inside the brush. The brush check also fills SelectedClips.
        If TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard AndAlso ProjectOBJ.Util.ProjectHasSelectedAudioEvents Then
            OKToProcedeSelected = True
        Else
            OKToProcedeSelected = False
        End If

        If TrackEditor.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush AndAlso TrackEditor.ProjectHasAudioClipsInsideBrush(True, SelectedClips) = True Then
            OKToProcedeBrush = True
        Else
            OKToProcedeBrush = False
        End If

        ' The form is not opened unless one of the two checks passed.
        If OKToProcedeSelected = False AndAlso OKToProcedeBrush = False Then Exit Sub
        'ok we can open the form

        'close already open form
        If Application.OpenForms.OfType(Of frmClipGainV2)().Any() Then
            ' Only one gain form is kept open; an existing one is closed before the new one is
            ' created.
            Application.OpenForms.OfType(Of frmClipGainV2)().First().Close()
        End If

        Dim ShowAt As Boolean
        ' The toolbar button moves the cursor onto the new form's slider. Any other sender, such
        ' as the shortcut, moves the form so that its slider sits under the cursor.
        If sender Is btnClipGain Then ShowAt = False Else ShowAt = True

        Dim GainForm As frmClipGainV2 = New frmClipGainV2
        AddHandler GainForm.GainChanged, AddressOf frmGainChangeValue_HandlerV2

        Dim StartIndex As Long

        If OKToProcedeSelected = True Then
            ' In Standard mode the clip list is filled here; in Brush mode it was already filled
            ' by the brush check above.
            TrackEditor.ProjectHasSelectedAudioClips(SelectedClips)
        End If

        ' Exactly one clip is looked up so its gain can preset the slider. Any other count shows
        ' the multiple-clips label instead.
        If SelectedClips.Count = 1 Then
            tmpNewClip = ProjectOBJ.Util.FindEvent(SelectedClips(0), StartIndex, True)
        Else
            tmpNewClip = Nothing
        End If
        ' Cleared on every opening so the new form's change handlers act only on this selection.
        StartGainList.Clear()
        If tmpNewClip IsNot Nothing Then
            Try
                ' The slider works in tenths, so a gain of 3.5 becomes 35. A gain outside the
                ' slider's range throws, and the slider then keeps its default value.
                GainForm.TrackBar1.Value = tmpNewClip.Gain * 10
                GainForm.TrackBar1.Tag = CInt(tmpNewClip.Gain * 10)
            Catch ex As Exception
                'ignore, tmclip gain is more than maximum in frmGainChange; probably also more than maximum of gain in dravatix
            End Try
            Dim tmpClipList As New List(Of Long)
            tmpClipList.Add(tmpNewClip.ID)
            pvFill_StartGainList_UsingIDs(tmpClipList, StartGainList)
        Else 'selected more than one clip
            GainForm.lblMultipleClips.Visible = True
            pvFill_StartGainList_UsingIDs(SelectedClips, StartGainList)
        End If
        With GainForm.TrackBar1
            ' Converts the slider value to a vertical pixel offset measured up from the slider's
            ' bottom. For example, a height of 200 over a range of -100 to 100 gives 1 pixel per
            ' unit, so a value of 0 yields Bottom - 100.
            Dim LenPerUnit As Double = (.ClientRectangle.Height / (.Maximum - .Minimum))
            ShowAtCursorPos = (.Bottom - ((.Value - .Minimum) * LenPerUnit))
        End With
        ' When the form loads, frmGainShownHandler enlarges it to its maximum size.
        AddHandler GainForm.Load, AddressOf frmGainShownHandler

        If ShowAt = False Then
            ' MaximumSize is read before the location is assigned and written back afterwards.
            Dim ParentMaxSize As Size = GainForm.MaximumSize
            GainForm.Left = Windows.Forms.Cursor.Position.X
            GainForm.Top = Windows.Forms.Cursor.Position.Y
            GainForm.MaximumSize = ParentMaxSize
            Dim tmp As Point = Windows.Forms.Cursor.Position
            ' Moves the cursor right by half the client width minus 8 scaled pixels, and down by
            ' the thumb offset, so that it lands on the slider.
            tmp.Offset(GainForm.ClientRectangle.Width \ 2 - DPI.ScaleX(8), ShowAtCursorPos)
            Windows.Forms.Cursor.Position = tmp
        Else
            Dim ParentMaxSize As Size = GainForm.MaximumSize
            ' Applies the same offsets in reverse to the form, so that its slider point ends up
            ' under the cursor, which is not moved.
            GainForm.Left = Windows.Forms.Cursor.Position.X - GainForm.ClientRectangle.Width \ 2 + DPI.ScaleX(8)
            GainForm.Top = Windows.Forms.Cursor.Position.Y - ShowAtCursorPos
            GainForm.MaximumSize = ParentMaxSize
        End If
        GainForm.Show(Me)
    End Sub
    Private Sub frmGainShownHandler(ByVal Sender As Form, ByVal tmp As Object)
        ' Runs on Load and enlarges the form to its MaximumSize.
        Sender.Size = Sender.MaximumSize
    End Sub
    Private Sub frmGainChangeValue_HandlerV2(ByVal newGain_dB As Double, ByVal SaveUndo As Boolean)
        ' Each GainChanged event forwards the new dB value and the undo flag, together with the
        ' starting gains captured when the form was opened.
        If TrackEditor IsNot Nothing Then TrackEditor.ChangeEventsGain(newGain_dB, SaveUndo, StartGainList)
    End Sub

    Private Sub frmGainSelectClose_Handler(ByVal newGain As Double)
        ' Always asks ChangeEventsGain to save undo.
        If TrackEditor IsNot Nothing Then TrackEditor.ChangeEventsGain(newGain, True, StartGainList)
    End Sub

#End Region

#End Region

#Region " SELECTOR MENU "
    Private Sub imnuSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mnuSelectNone_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Clears the brush area, then the event selection and every automation selection on each audio
    ''' or MIDI channel. It then raises the selection-changed logic and redraws all event views
    ''' (-1).
    ''' </summary>
    Sub mnuSelectNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Implements iMainFormKC.mnuSelectNone_Click, Global.TrackEditor.iMainForm.mnuSelectNone_Click
        If ProjectOBJ Is Nothing Then Exit Sub
        TrackEditor.ClearBrushSelection()

        Dim AutoList As List(Of AudioEngine.AutomationClass)
        For Each ChannelOBJ As Object In ProjectOBJ.Channels
            'clear audio
            If TypeOf ChannelOBJ Is AudioChannel Then
                Dim tmpChannel As AudioChannel = ChannelOBJ
                tmpChannel.AudioEngineEvents.ClearSelection()
                AutoList = tmpChannel.Automation
                'clear midi
            ElseIf TypeOf ChannelOBJ Is MidiChannel Then 'if it's a midi channel
                Dim tmpChannel As MidiChannel = ChannelOBJ
                tmpChannel.AudioEngineEvents.ClearSelection()
                AutoList = tmpChannel.Automation
            End If

            For Each auto As AudioEngine.AutomationClass In AutoList
                auto.ClearSelection()
            Next
        Next

        TrackEditor_Editor_SelectionChanged()
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub mnuSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim ProjLength As Double = ProjectOBJ.Util.GetProjectLength
        'Selects all, from -1 secods to project's length plus 10 seconds
        frmSelectFrom.SelectArea(ProjectOBJ, -1, ProjLength + 10)
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub mnuSelectFromTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        Dim tmpF As frmSelectFrom = New frmSelectFrom
        tmpF.Project = ProjectOBJ
        tmpF.TrackEditor = TrackEditor
        ' The dialog is given both the project and the editor; the selection is made inside it.
        tmpF.ShowDialog(Me)
    End Sub
#End Region

#Region " REC CTRL PANEL "
    Private Sub btnRecord_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' All three check marks are reset first, so only the one matching the current
            ' RecordMode stays checked. Any other mode leaves all three unchecked. An exception,
            ' for example with no project loaded, is ignored.
            mnuBlendRecMode.Checked = False
            mnuPunchInToolStrip.Checked = False
            mnuPunchInwithMute.Checked = False
            Select Case ProjectOBJ.Settings.RecordMode
                Case Project_Settings.RecordModeENUM.Overlap
                    mnuBlendRecMode.Checked = True
                Case Project_Settings.RecordModeENUM.PunchIn
                    mnuPunchInToolStrip.Checked = True
                Case Project_Settings.RecordModeENUM.PunchInWithMute
                    mnuPunchInwithMute.Checked = True
            End Select
        Catch ex As Exception
        End Try
        Try
            ' The drop-down is sized by hand for two rows. At 100% scaling, an item 22 pixels high
            ' gives a height of 2 × 22 + 8 = 52.
            Dim RowCount As Integer = 2
            Dim w As Integer = Me.btnRecord.DropDown.Height
            btnRecord.DropDown.AutoSize = False
            btnRecord.DropDown.Width = mnuBlendRecMode.Width + DPI.ScaleX(4)
            btnRecord.DropDown.Height = (RowCount * mnuBlendRecMode.Height) + DPI.ScaleY(8)
        Catch ex As Exception
        End Try

    End Sub


#End Region

#Region " VOL CTRL PANEL "

    ''' <summary>
    ''' Tells a single click from a double click. The first click starts a timer set to 90% of the
    ''' system double-click time. A second click before the timer ticks opens the volume control
    ''' through btnVolume_Click; otherwise the tick performs the single-click action.
    ''' </summary>
    Private Sub btnVolIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If tmrBtnVolIcon.Enabled = False Then
            tmrBtnVolIcon.Enabled = False
            tmrBtnVolIcon.Interval = SystemInformation.DoubleClickTime * 0.9
            tmrBtnVolIcon.Enabled = True
        Else
            btnVolume_Click(Me.btnVolIcon, e)
        End If
    End Sub

    Private Sub tmrBtnVolIcon_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        tmrBtnVolIcon.Enabled = False
        ' The volume factor is converted to a percentage. A non-zero volume is remembered in
        ' PrevVol and then set to 0. A zero volume is restored to PrevVol, or to 50 if nothing was
        ' remembered. For example, 0.8 becomes 80, which is stored, and the volume drops to 0; the
        ' next tick restores 0.8.
        Dim CurrentVol As Integer = AudioEngine.AE_WDM.WDM_VolumeFactor * 100
        Dim NewVol As Integer
        If CurrentVol = 0 Then
            If PrevVol > 0 Then NewVol = PrevVol Else NewVol = 50
        Else
            PrevVol = CurrentVol
            NewVol = 0
        End If
        AudioEngine.AE_WDM.WDM_VolumeFactor = NewVol / 100
        UpdateVolumeButton()
    End Sub

#End Region

#Region " EXPORT BUTTON "

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The export button is routed to the export menu handler.
        mnuExportTo_Click(Nothing, Nothing)
    End Sub


#End Region

    ''' <summary>
    ''' Shows a tip about the alignment of clip movement. Each user is presented with this tip on the first clip movements only,
    ''' to avoid bothering users
    ''' </summary>
    Private Sub TrackEditor_StartClipMovement(ByVal AlignX As Double) Handles TrackEditor.StartClipMovement
        ' The counter is kept in GlobalSettings.MainWindow and is incremented before the tip is
        ' shown. Starting from 0, the tip therefore appears for counter values 0 to 15, which is
        ' 16 times.
        Dim ShowCount As Integer = GlobalSettings.MainWindow.AlignTipShownCounter
        If ShowCount > 15 Then Exit Sub
        GlobalSettings.MainWindow.AlignTipShownCounter += 1

        Dim AlignBtnBounds As Rectangle = btnAlign.Bounds
        Dim LoadingAtLoc As Point = AlignBtnBounds.Location
        ' The tip is placed 4 scaled pixels below the align button and converted from mainBar
        ' coordinates to screen coordinates.
        LoadingAtLoc.Y += AlignBtnBounds.Height + DPI.ScaleY(4)
        Dim FrmScreenLoc As Point = mainBar.PointToScreen(LoadingAtLoc)

        Dim frmInfo As frmMoveAlignInfo = New frmMoveAlignInfo
        frmInfo.Location = FrmScreenLoc
        Try
            ' The tip reuses the align button's icon. A failure to copy it is ignored.
            frmInfo.PictureBox1.Image = btnAlign.Image
        Catch ex As Exception
        End Try
        If AlignX > 0 Then
            ' For example, an AlignX of 0.5 shows "Movement is aligned to 0.5 second(s)". Zero or
            ' a negative value is reported as not aligned.
            frmInfo.Label1.Text = "Movement is aligned to " & AlignX & " second(s)"
        Else
            frmInfo.Label1.Text = "Movement is not aligned to grid"
        End If
        frmInfo.Show(Me)
    End Sub

    Private Sub mnuSpaceKey_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim BahaviourMenu As Integer = GlobalSettings.MainWindow.SpaceKeyBehaviour
        For Each tmpObj As Object In mnuSpaceKey.DropDownItems
            If TypeOf tmpObj Is ToolStripMenuItem = False Then Continue For
            Dim item As ToolStripMenuItem = tmpObj
            ' Each item's name ends with a digit. The item whose last character equals the stored
            ' SpaceKeyBehaviour is checked, and all others are unchecked.
            If Strings.Right(item.Name, 1) = CStr(BahaviourMenu) Then
                item.Checked = True
            Else
                item.Checked = False
            End If
        Next

    End Sub

    Private Sub mnuSpcOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If TypeOf sender Is ToolStripMenuItem Then
            Dim tmpItem As ToolStripMenuItem = sender
            ' Reverses the naming rule used above: the last character of the clicked item's name
            ' becomes the new SpaceKeyBehaviour value.
            Dim NewBehaviour As Integer = Strings.Right(tmpItem.Name, 1)
            GlobalSettings.MainWindow.SpaceKeyBehaviour = NewBehaviour
        End If
    End Sub

    Private Sub mnuAlignToClips_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Toggles clip alignment. Any exception is ignored.
            TrackEditor.AlignToClips = Not TrackEditor.AlignToClips
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnMoveEvLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If TrackEditor Is Nothing Then Exit Sub

        ' True means the events are moved left; btnMoveEvRight_Click passes False.
        TrackEditor.MoveNexto_Events(True)
    End Sub

    Private Sub btnMoveEvRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If TrackEditor Is Nothing Then Exit Sub

        TrackEditor.MoveNexto_Events(False)
    End Sub


    Private Sub mnuOptions_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing = False Then
            ' The check mark is re-synced from the project settings each time the menu opens.
            mnuMultipleInputs.Checked = ProjectOBJ.Settings.MultipleInputs
        End If

    End Sub

    Private Sub mnuMultipleInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        ' The setting becomes the inverse of the current check mark. The editor's input/output
        ' display is then updated to match.
        ProjectOBJ.Settings.MultipleInputs = Not mnuMultipleInputs.Checked
        TrackEditor.SetInOutVisible(ProjectOBJ.Settings.MultipleInputs)
    End Sub

#Region " IMPORT AND DATA EXPORT "

    Private Sub mnuImportData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        'open file
        If OpenFileDialog1.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim OpenFile As String = OpenFileDialog1.FileName

        Dim tmpSaveObj As SaveFiles.EAMFormat1
        ' The chosen file is loaded into a separate temporary project. The loader also fills
        ' tmpSaveObj, which is handed to the import dialog.
        Dim tmpProject As ProjectClass = SaveFileManager.LoadProjectInspect(OpenFile, Me, tmpSaveObj)

        If tmpProject Is Nothing Then
            MsgBox("Error loading project", MsgBoxStyle.Critical, "Error")
            Exit Sub
        End If

        Dim tmpF As New frmImportProject
        tmpF.wProject = tmpProject
        tmpF.activeProject = ProjectOBJ
        tmpF.saveObj = tmpSaveObj
        tmpF.lblProject.Text = IO.Path.GetFileNameWithoutExtension(OpenFile)
        ' Audio channels are captured before the dialog opens, so that only channels created
        ' during the import get undo entries. MIDI channels are not tracked here.
        Dim ChannelsBefore As New List(Of AudioChannel)(ProjectOBJ.AudioChannels)
        tmpF.ShowDialog(Me)
        ' Each imported channel is recorded as a channel added from the Channels menu is.
        For Each Chn As AudioChannel In ProjectOBJ.AudioChannels.Except(ChannelsBefore)
            utilAddNewChannelUndo(Chn.ID, "channel")
        Next
        ' The temporary project is deactivated after the modal dialog closes.
        tmpProject.Deactivate()
    End Sub

#End Region

#Region " classes "

    Private Class ChannelTab_Util

    End Class


#End Region


End Class
