' Handles the right-click context menus of the track editor for audio clips, automation points and
' lines, channel title bars and the empty grid, along with related mute, crossfade, add-file and
' paste commands. Each menu handler clears GlobalContextMenu_ClickedItem, shows its menu, pumps
' pending messages with DoEvents, then dispatches on the lowercased value of
' GlobalContextMenu_ClickedItem, and an empty value means the menu was dismissed. Edits are
' recorded as a Project.UndoClass holding per-channel state snapshots taken before the change, and
' event lists are locked around each mutation. AddHandler_iGFTrackEventCtrl connects a track
' events control's events to these handlers, and the grid menu passes the channel ID and paste
' position to the add-file and paste buttons through their Tag values.
Imports AudioEngine
Imports BriteRel
Imports Project

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

    ''' <summary>
    ''' Raised after a channel deletion when the removed channel had selected events, so listeners
    ''' can refresh anything that depends on the selection.
    ''' </summary>
    Public Event Editor_SelectionChanged As Editor_SelectionChangedEventHandler


    ''' <summary>
    ''' Sets the mute check mark from the selected clips and rebuilds the gain submenu around the
    ''' clicked clip's gain. It then shows the clip menu at the click point and runs the chosen
    ''' action, which acts on the selected events rather than only on the clicked one.
    ''' </summary>
    Private Sub AudioEvent_RightClicked(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal EventID As Long, ByVal X As Integer, ByVal Y As Integer)
        Dim wEvent As WaveEventClass
        Dim MuteMnu As MenuItem
        Dim MnuArray() As Double
        Dim n, i As Integer
        Dim MenuItems As MenuItem
        Dim bGainFound As Boolean
        Dim NewMnu As MenuItem
        Dim UndoObj As Project.UndoClass
        Dim oEventsUndoState As Project.UndoState.EventsCopy

        Dim lEventID As Long = 0
        wEvent = CType(wProject.Util.FindEvent(EventID, lEventID, False), WaveEventClass)

        ' Find returns an empty array when no item has that name, so the menu must contain an item
        ' named "mute" or indexing 0 throws.
        MuteMnu = AudioEvent_ContextMenu.MenuItems.Find("mute", False)(0)

        Dim lChannels As List(Of Long)
        ' GetClipsMuteStatus receives whatever list this call leaves in lChannels.
        ProjectHasSelectedAudioClips(lChannels)
        ' When the selected clips disagree, the state is Indeterminate and the check mark is
        ' cleared, so choosing mute mutes them all. The "mute" case toggles based on
        ' that mark.
        Dim st As CheckState = GetClipsMuteStatus(lChannels)
        Select Case st
            Case CheckState.Checked
                MuteMnu.Checked = True
            Case CheckState.Unchecked
                MuteMnu.Checked = False
            Case CheckState.Indeterminate
                MuteMnu.Checked = False
        End Select

        ' Fixed gain steps in dB, kept in descending order because the in-between test below
        ' compares each step with the next one.
        ReDim MnuArray(7)
        MnuArray(0) = 6
        MnuArray(1) = 3
        MnuArray(2) = 1.5
        MnuArray(3) = 0
        MnuArray(4) = -1.5
        MnuArray(5) = -3
        MnuArray(6) = -6
        MnuArray(7) = -9

        'Update gain submenu
        n = MnuArray.GetUpperBound(0)
        ' The first top-level item is treated as the gain submenu, and its children are cleared so
        ' the list is rebuilt for this clip on every right-click.
        MenuItems = AudioEvent_ContextMenu.MenuItems(0)
        bGainFound = False
        MenuItems.MenuItems.Clear()
        For i = 0 To n
            ' "#0.0" gives one decimal, so 6 shows as "6.0 dB" and -1.5 as "-1.5 dB".
            NewMnu = MenuItems.MenuItems.Add(Format(MnuArray(i), "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
            ' Exact Double comparison: a gain of -3 checks the "-3.0 dB" step, but -2.99 matches
            ' no step and is handled by the insertion below.
            If MnuArray(i) = wEvent.Gain Then
                NewMnu.Checked = True
                bGainFound = True
            End If
            ' Only the caption changes to "None"; the Tag stays "gain:0", so choosing it still
            ' sets a gain of 0.
            If MnuArray(i) = 0 Then NewMnu.Text = "None"
            NewMnu.Tag = "gain:" & MnuArray(i)
            If i < n Then
                'Add current gain if not present
                If wEvent.Gain < MnuArray(i) And wEvent.Gain > MnuArray(i + 1) Then
                    NewMnu = MenuItems.MenuItems.Add(Format(wEvent.Gain, "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
                    NewMnu.Tag = "gain:" & wEvent.Gain
                    NewMnu.Checked = True
                    bGainFound = True
                End If
            End If
        Next

        ' Covers gains outside the +6 to -9 range, such as +8 or -12, which the in-between test
        ' never catches; the checked item is added at the bottom of the list.
        If Not bGainFound Then
            'Show current gain
            NewMnu = MenuItems.MenuItems.Add(Format(wEvent.Gain, "#0.0") & " dB", AddressOf Global_ContextMenu_Click)
            NewMnu.Tag = "gain:" & wEvent.Gain
            NewMnu.Checked = True
            bGainFound = True
        End If

        ' Cleared before showing the menu, so an empty value afterwards means no item was chosen.
        GlobalContextMenu_ClickedItem = ""
        ' X and Y are relative to the control container, so the container's position on the form
        ' is added to place the menu at the click.
        AudioEvent_ContextMenu.Show(Me, New Point(GfControlContainer1.Left + X, GfControlContainer1.Top + Y))
        ' Pending messages are processed here so any click handling queued by the menu has run
        ' before GlobalContextMenu_ClickedItem is read.
        Windows.Forms.Application.DoEvents()

        If GlobalContextMenu_ClickedItem = "" Then Exit Sub
        ' Matching is case-insensitive. Compound values use ';' separators, as in "clear;fade in",
        ' and gain values go to the Case Else branch.
        Select Case LCase(GlobalContextMenu_ClickedItem)
            Case "cut"
                ' The first argument separates cut (True) from copy (False). The second passes
                ' whether the editor is in brush mode.
                ProjectClass.Clipboard.Copy(True, wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
            Case "copy"
                ProjectClass.Clipboard.Copy(False, wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush)
            Case "delete"
                DeleteSelectedEvents()
            Case "split"
                pvSplitSelectedEvents()
            Case "clear;fade in"
                pvClearSelectedEventsFade(True)
            Case "clear;fade out"
                pvClearSelectedEventsFade(False)
            Case "set;fade in"
                pvSetSelectedEventsFadeByCursor(True)
            Case "set;fade out"
                pvSetSelectedEventsFadeByCursor(False)

            Case "properties"
                Dim frmProps As New frmWaveEventProperties
                frmProps.wEvent = wEvent
                frmProps.Project = wProject

                ' The snapshot is saved and the event list locked before the properties dialog
                ' opens. The undo entry is added only on OK, and the list is unlocked on both
                ' paths.
                UndoObj = New Project.UndoClass
                UndoObj.ChannelID = 0
                UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Events
                UndoObj.Title = "change event properties"

                oEventsUndoState = New Project.UndoState.EventsCopy
                oEventsUndoState.SaveState(Project, Sender.SourceChannelID)
                Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.LockEventList()
                If frmProps.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.UnLockEventList()

                    UndoObj.States.Add(oEventsUndoState)
                    wProject.Undo.AddUndo(UndoObj)

                    UpdateChannelEvents(Sender.SourceChannelID)
                    wProject.RaiseEvent_ProjectLengthChanged(Me)
                Else
                    Project.AudioChannel(Sender.SourceChannelID).AudioEngineEvents.UnLockEventList()
                End If

            Case "crossfade"
                pvCrossfadeSelectedEvents()

            ' Mute sets the opposite of the check mark. Mixed clips show as unchecked, so choosing
            ' mute then mutes all of them.
            Case "mute"
                Dim l As List(Of Long) = wProject.Edit.Events.Mute_SelectedClips(Not MuteMnu.Checked, True)
                For Each id As Long In l
                    'this will update the common state of mute on the channel mute button 
                    wProject.RaiseEvent_UpdateEventsView(Nothing, id)
                Next

            Case Else
                ' Example: a value of "x;gain:-3" splits into two parts; sParts(1) begins with
                ' "gain:", and Mid from position 6 gives "-3", which CDbl converts to -3. Values
                ' without a second part are ignored.
                Dim sParts() As String = Split(GlobalContextMenu_ClickedItem, ";")
                If sParts.Count > 1 Then
                    If Strings.Left(sParts(1), 5) = "gain:" Then
                        Dim d As Double = CDbl(Mid(sParts(1), 6, sParts(1).Length - 5))
                        pvSetSelectedEventsGain(d)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Uses the first selected clip as the reference and gives every selected clip the opposite of
    ''' its mute state. If the first clip is muted, all selected clips are unmuted. Nothing happens
    ''' when no clip is selected.
    ''' </summary>
    Private Sub pvInvertSelectedClipsMute()
        Dim wEvent As WaveEventClass = wProject.Util.GetFirstSelectedAudioClip

        If Not wEvent Is Nothing Then
            Dim l As List(Of Long) = wProject.Edit.Events.Mute_SelectedClips(Not wEvent.Muted, True)
            For Each id As Long In l
                'this will update the common state of mute on the channel mute button 
                wProject.RaiseEvent_UpdateEventsView(Nothing, id)
            Next
        End If
    End Sub

    ''' <summary>
    ''' In Brush mode, mutes the events inside each channel's brush area as one undo step. In
    ''' Standard mode, toggles the mute of the selected clips. Any other mode does nothing.
    ''' </summary>
    Private Sub pvMuteEventsCommand()
        If Me.wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            Dim oEventsUndoState As Project.UndoState.EventsCopy
            Dim oChannelProperties As iEventsCommonFunctions


            Dim UndoObj As New Project.UndoClass
            UndoObj.ChannelID = 0
            UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Events
            UndoObj.Title = "mute event(s)"

            For Each oChannelData As ChannelData In Channels
                If Not oChannelData.TrackEventsCtrl.BrushArea.Empty Then
                    If oChannelData.TrackEventsCtrl.EventsEditable Then
                        oChannelProperties = CType((CType(wProject.Channel(oChannelData.ID), ChannelParentClass)).EventsObj, iEventsCommonFunctions)
                        ' The list is locked before the snapshot and unlocked after the edit
                        ' whether or not it changed, so the snapshot and the edit see the same
                        ' events.
                        oChannelProperties.LockEventList()
                        oEventsUndoState = New Project.UndoState.EventsCopy
                        oEventsUndoState.SaveState(wProject, oChannelData.ID)
                        ' A channel's snapshot joins the undo entry only when Brush_MuteEvents
                        ' returns True, so channels where nothing changed add no state.
                        If wProject.Edit.Events.Brush_MuteEvents(oChannelData.ID, oChannelData.TrackEventsCtrl.BrushArea.StartBeatN, oChannelData.TrackEventsCtrl.BrushArea.EndBeatN) Then
                            UndoObj.States.Add(oEventsUndoState)
                            UpdateChannelEvents(oChannelData.ID)
                        End If
                        oChannelProperties.UnLockEventList()
                    End If
                End If
            Next

            'Update Undo list
            If UndoObj.States.Count > 0 Then
                ' The undo entry is added only when at least one channel changed, and
                ' ScanAndFillVstData runs only in that case.
                wProject.Undo.AddUndo(UndoObj)
                wProject.Undo.ScanAndFillVstData()
            End If
        ElseIf Me.wMode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            pvInvertSelectedClipsMute()
        End If
    End Sub

    ''' <summary>
    ''' Each audio channel with selected events is snapshotted before the single project-wide
    ''' crossfade call, because the snapshots must hold the state before the edit. The snapshots'
    ''' channel IDs then decide which channels are redrawn.
    ''' </summary>
    Private Sub pvCrossfadeSelectedEvents()
        Dim UndoObj As New Project.UndoClass
        UndoObj.ChannelID = 0
        UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Events
        UndoObj.Title = "Crossfade event(s)"

        For Each oChannel As Project.AudioChannel In Project.AudioChannels
            If Project.Util.ChannelHasSelectedEvents(oChannel.ID) Then
                Dim oEventsUndoState = New Project.UndoState.EventsCopy
                oEventsUndoState.SaveState(Project, oChannel.ID)
                UndoObj.States.Add(oEventsUndoState)
            End If
        Next
        Project.Edit.Events.CrossfadeSelectedEvents()

        If UndoObj.States.Count > 0 Then
            For Each oEventsUndoState As Project.UndoState.EventsCopy In UndoObj.States
                UpdateChannelEvents(oEventsUndoState.ChannelID)
            Next
            Project.Undo.AddUndo(UndoObj)
        End If
    End Sub

    ''' <summary>
    ''' The automation point menu only acts on "remove"; any other chosen value beeps.
    ''' </summary>
    Private Sub evAutomationPointRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal PointID As Long)
        GlobalContextMenu_ClickedItem = ""
        AutomationPoint_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub
        Select Case LCase(GlobalContextMenu_ClickedItem)
            Case "remove"
                pvDeleteSelectedAutomationPoints(True, True, Nothing)
            Case Else
                Beep()
        End Select
    End Sub

    ''' <summary>
    ''' Shows the automation line menu. For "add point" it converts the click position into a beat
    ''' position and a value, then adds a point with an undo entry.
    ''' </summary>
    Private Sub evAutomationLineRightClick(ByVal Sender As GFTrackEventsCtrlParentClass, ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
        GlobalContextMenu_ClickedItem = ""
        AutomationLine_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub

        ' Converts pixels to beats from the view start. Example: X = 200 at 50 pixels per beat
        ' with ViewBeatPos = 8 gives beat 12.
        Dim PointPos As Double = ((X / ViewPixelsPerBeat) + ViewBeatPos)
        ' Maps the click height to a value from 1 at the top down to 0 at the bottom. Example:
        ' Height 100 and Y = 25 gives 0.75.
        Dim PointValue As Double = (Sender.Rect.Height - Y) / CDbl((Sender.Rect.Height))
        Select Case LCase(GlobalContextMenu_ClickedItem)
            Case "add point"

                Dim UndoObj As New Project.UndoClass
                UndoObj.ChannelID = Sender.SourceChannelID
                UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Automation
                UndoObj.Title = "add automation point"

                ' Only the clicked automation is snapshotted, so undo restores that one
                ' automation's points on the sender's channel.
                Dim oAutomationEventsUndoState As New Project.UndoState.AutomationEvents
                oAutomationEventsUndoState.AutomationID = AutomationID
                oAutomationEventsUndoState.SaveState(wProject, Sender.SourceChannelID)
                UndoObj.States.Add(oAutomationEventsUndoState)

                Dim wAutomation As AudioEngine.AutomationClass = wProject.Util.GetAutomationObj(Sender.SourceChannelID, AutomationID)
                ' The point is added while the automation's event list is locked, and the control
                ' is redrawn after unlocking.
                wAutomation.LockEventList()
                wProject.Edit.Automation.AddPoint(wAutomation, PointPos, PointValue)
                wAutomation.UnLockEventList()
                Sender.Redraw()
                wProject.Undo.AddUndo(UndoObj)
        End Select
    End Sub

    ''' <summary>
    ''' Shows the channel title bar menu, then deletes channels, opens the properties or clone
    ''' dialogs, or adds a new channel placed before the clicked one. Each add and delete is
    ''' recorded for undo.
    ''' </summary>
    Private Sub Show_ChannelTitleBar_ContextMenu(ByVal ChannelID As Long)
        Dim oMnuItem() As MenuItem
        Dim n As String
        Dim c As String
        Dim oChnProperties As iChannelCommonProperties
        Dim oObj As Object
        Dim i As Long
        Dim oChannelOrderUndoState As Project.UndoState.ChannelOrder
        Dim oChannelRemoved As Project.UndoState.ChannelRemoved
        Dim oChannelAdded As Project.UndoState.ChannelAdded
        Dim UndoObj As Project.UndoClass
        Dim bSel As Boolean
        Dim oChannelData As ChannelData

        'Add new channel
        Dim NewChannelID As Long
        Dim tList As List(Of Long)
        Dim cnt As Integer

        GlobalContextMenu_ClickedItem = ""

        ' Find with True also searches submenus. If no "Main" item exists, indexing the empty
        ' result throws and the exception is swallowed, so the menu still opens.
        Try
            oMnuItem = ChannelTitleBar_ContextMenu.MenuItems.Find("Main", True)
            oMnuItem(0).Enabled = Project.Audio.CanAddNewMainChannel
        Catch ex As Exception

        End Try

        ChannelTitleBar_ContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
        Application.DoEvents()
        If GlobalContextMenu_ClickedItem = "" Then Exit Sub

        Select Case LCase(GlobalContextMenu_ClickedItem)
            Case "delete"
                Dim lChannelids As New List(Of Long)
                ' With more than one channel selected, every selected channel is listed and
                ' deleted after a Yes. A selected list does not have to include the clicked
                ' channel. Otherwise only the clicked channel is removed, with no prompt.
                If Project.Util.TotalSelectedChannels > 1 Then
                    c = ""
                    For Each oObj In Project.Channels
                        oChnProperties = CType(oObj, iChannelCommonProperties)
                        If oChnProperties.Selected Then
                            c &= "-" & oChnProperties.Title & vbCrLf
                            lChannelids.Add(oChnProperties.iID)
                        End If
                    Next
                    n = "Delete the following channels ?" & vbCrLf & vbCrLf & c
                    If MsgBox(n, vbYesNo, "Delete channels") = MsgBoxResult.No Then Exit Sub
                Else
                    lChannelids.Add(ChannelID)
                End If

                'Create Undo object
                UndoObj = New Project.UndoClass
                If lChannelids.Count = 1 Then
                    UndoObj.ChannelID = ChannelID
                    UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Track
                    UndoObj.Title = "remove channel (" & wProject.Util.GetChannelName(ChannelID) & ")"
                Else
                    UndoObj.ChannelID = 0
                    UndoObj.UndoType = BriteRel.UndoStateTypeENUM.Track
                    UndoObj.Title = "remove channels"
                End If
                'Add channel order to undo
                oChannelOrderUndoState = New Project.UndoState.ChannelOrder
                ' The channel order is saved before any removal and added to the undo entry after
                ' all ChannelRemoved states.
                oChannelOrderUndoState.SaveState(wProject, 0)

                For Each i In lChannelids
                    oChannelRemoved = New Project.UndoState.ChannelRemoved
                    oChannelRemoved.SaveState(wProject, i)
                    UndoObj.States.Add(oChannelRemoved)

                    ' Read before RemoveChannel, while the channel still exists, so the selection
                    ' event can be raised after its controls are gone.
                    bSel = wProject.Util.ChannelHasSelectedEvents(i)

                    ' A ChannelRemoved state is added even when RemoveChannel returns False, but
                    ' the controls and ChannelData are removed only on success.
                    If wProject.Edit.Track.RemoveChannel(i) Then
                        oChannelData = GetChannelData(i)
                        GfControlContainer1.RemoveControl(oChannelData.Controller)
                        GfControlContainer1.RemoveControl(oChannelData.TrackEventsCtrl)
                        GfControlContainer1.RemoveControl(oChannelData.TrackSettingsCtrl)
                        Channels.Remove(oChannelData)
                        UpdateChannelsControls()
                        If bSel Then RaiseEvent Editor_SelectionChanged()
                    End If
                Next

                UndoObj.States.Add(oChannelOrderUndoState)
                wProject.Undo.AddUndo(UndoObj)

                wProject.Undo.ScanAndFillVstData()

            Case "properties"
                Dim frmpro As New frmChnProperties
                frmpro.Project = wProject
                frmpro.ChannelID = ChannelID
                frmpro.ShowDialog(Me)

            Case "clone..."
                Dim frmClone As New frmCloneAudioChannel
                frmClone.SrcChannelID = ChannelID
                frmClone.Project = Me.Project
                frmClone.ShowDialog(Me)

            Case Else
                ' ";addchannel" is 11 characters. Example: "Music Channel;addchannel" leaves
                ' "Music Channel", which lowercases to "music channel". "auxiliar" and "subgroup"
                ' both create a subgroup.
                If Strings.Right(GlobalContextMenu_ClickedItem, 11) = ";addchannel" Then
                    Select Case LCase(Mid(GlobalContextMenu_ClickedItem, 1, Len(GlobalContextMenu_ClickedItem) - 11))
                        Case "music channel"
                            NewChannelID = Project.Edit.Track.AddNewMusicTrack()
                            utilAddNewChannelUndo(NewChannelID, "music channel")
                        Case "recording channel", "audio channel"
                            NewChannelID = Project.Edit.Track.AddNewAudioTrack
                            utilAddNewChannelUndo(NewChannelID, "channel")
                        Case "auxiliar"
                            NewChannelID = Project.Edit.Track.AddNewSubGroup()
                            utilAddNewChannelUndo(NewChannelID, "subgroup")
                        Case "subgroup"
                            NewChannelID = Project.Edit.Track.AddNewSubGroup()
                            utilAddNewChannelUndo(NewChannelID, "subgroup")
                        Case "main"
                            ' Checked again at click time as well as when the menu item is
                            ' enabled, with a message when no output is free.
                            If Project.Audio.CanAddNewMainChannel = False Then
                                MsgBox("All outputs already have main faders assigned to them")
                                Exit Sub
                            Else
                                NewChannelID = Project.Edit.Track.AddNewMain()
                                utilAddNewChannelUndo(NewChannelID, "main")
                            End If
                        Case "midi channel"
                            NewChannelID = Project.Edit.Track.AddNewMidiTrack()
                            utilAddNewChannelUndo(NewChannelID, "midi")
                    End Select

                    'Add this channel before the clicked channel (Channels order is the opposite to view)
                    Dim lChannelsOrder As New List(Of Long)
                    ' The loop stops one short of the end, so the final entry of ChannelsOrder is
                    ' not copied, and NewChannelID enters the rebuilt list only in front of
                    ' ChannelID. Example: order 4, 7, 9, 12 with ChannelID 7 and NewChannelID 12
                    ' becomes 4, 12, 7, 9.
                    For cnt = 0 To wProject.ChannelsOrder.Count - 2
                        If wProject.ChannelsOrder(cnt) = ChannelID And wProject.ChannelsOrder(cnt) <> NewChannelID Then
                            lChannelsOrder.Add(NewChannelID)
                        End If
                        lChannelsOrder.Add(wProject.ChannelsOrder(cnt))
                    Next
                    wProject.ChannelsOrder = lChannelsOrder
                    ' After reordering, main channels are moved back to the end of the order.
                    Project.Edit.Track.PutMainsAtLast()
                Else
                    Beep()
                End If

        End Select

        Exit Sub

    End Sub

    ''' <summary>
    ''' Builds a one-state undo entry for a channel that was just created. The state is saved after
    ''' creation, and the caption becomes, for example, "add music channel".
    ''' </summary>
    Private Sub utilAddNewChannelUndo(ByVal NewChannelID As Long, UndoCaption As String)
        Dim UndoObj As New Project.UndoClass("add " & UndoCaption, NewChannelID, BriteRel.UndoStateTypeENUM.Track, Global.Project.UndoClass.InternalType.None)
        Dim oChannelAdded As New Project.UndoState.ChannelAdded()

        oChannelAdded.ChannelID = NewChannelID
        oChannelAdded.UndoType = BriteRel.UndoStateTypeENUM.Track
        oChannelAdded.SaveState(Project, NewChannelID)
        UndoObj.States.Add(oChannelAdded)
        Project.Undo.AddUndo(UndoObj)
    End Sub

    ''' <summary>
    ''' Lets the user pick an audio file, checks that AudioFileInfo reports it valid, and opens the
    ''' add dialog at the project cursor position. Unless that dialog is cancelled, the file is
    ''' added to the channel stored in mnuAudChannelGridRClick.Tag.
    ''' </summary>
    Private Sub ctBtn_AddAudioFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctBtn_AddAudioFile.Click
        Dim oDlg As New OpenFileDialog
        Dim oInfo As AudioEngine.AudioFileInfo
        Dim frmAdd As GlobalDefinitions.ifrmAddAudioFile
        Dim CurPos As Double
        Dim oChn As Project.AudioChannel

        oDlg.Title = "Add audio file"
        oDlg.AddExtension = True
        oDlg.DefaultExt = "*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac"
        oDlg.Filter = "Music files|*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac|All files|*.*"
        oDlg.RestoreDirectory = True
        oDlg.CheckFileExists = True
        oDlg.CheckPathExists = True
        oDlg.Multiselect = False
        If oDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If oDlg.FileName <> "" Then
                oInfo = New AudioEngine.AudioFileInfo(oDlg.FileName)
                If oInfo.Valid Then
                    CurPos = Project.Cursor.Position
                    frmAdd = iMainFormObj.Create_frmAddAudioFile
                    frmAdd.File = oDlg.FileName
                    frmAdd.Project = Project
                    frmAdd.CurPosition = CurPos
                    frmAdd.Checkbox1_Checked = False
                    If Not frmAdd.ShowDialog(Me) = DialogResult.Cancel Then
                        ' The channel ID comes from the Tag set in evGridRightClick, so this
                        ' button depends on the grid menu having been opened from a grid
                        ' right-click.
                        oChn = Project.AudioChannel(CLng(Me.mnuAudChannelGridRClick.Tag))
                        iMainFormObj.pvAddAudioFile(oInfo, oChn, frmAdd.CurPosition, frmAdd.Checkbox2_Checked)
                    End If
                    ' The add dialog is disposed whether it was cancelled or accepted.
                    DirectCast(frmAdd, IDisposable).Dispose()
                Else
                    MsgBox("Invalid file", , "Error")
                End If
            End If
        End If
    End Sub

    Private Sub ctBtn_Paste1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctBtn_Paste1.Click
        ' The Tag holds the cursor position stored in evGridRightClick when the paste button was
        ' enabled.
        Dim newPos As Double = CDbl(ctBtn_Paste1.Tag)
        ProjectClass.Clipboard.PasteAt(newPos, Me, False)
    End Sub

    ''' <summary>
    ''' Backed directly by the shuffle checkbox, so reading and writing it follows the checkbox
    ''' state.
    ''' </summary>
    Public Property ShuffleMode As Boolean
        Get
            Return chkShuffle.Checked
        End Get
        Set(value As Boolean)
            chkShuffle.Checked = value
        End Set
    End Property

    Public Property AlignToClips As Boolean
        Get
            Return wAlignToClips
        End Get
        Set(value As Boolean)
            wAlignToClips = value
        End Set
    End Property

    ''' <summary>
    ''' Subscribes this form to every event of a track events control. Each call adds another
    ''' subscription, so calling it twice for one control makes each handler run twice.
    ''' </summary>
    Public Sub AddHandler_iGFTrackEventCtrl(ByVal TrackEventsCtrl As iGFTrackEventCtrl)
        AddHandler TrackEventsCtrl.evClearSelection, AddressOf evClearSelection
        AddHandler TrackEventsCtrl.evSelectionChanged, AddressOf evSelectionChanged
        AddHandler TrackEventsCtrl.evStartSelection, AddressOf evStartSelection
        AddHandler TrackEventsCtrl.evStartMove, AddressOf evStartMove
        AddHandler TrackEventsCtrl.evStartResizeRight, AddressOf evStartResizeRight
        AddHandler TrackEventsCtrl.evStartResizeLeft, AddressOf evStartResizeLeft
        AddHandler TrackEventsCtrl.evPaintGrid, AddressOf evPaintGrid
        AddHandler TrackEventsCtrl.evClickPlaybackCursor, AddressOf evClickPlaybackCursor
        AddHandler TrackEventsCtrl.evStartBrush, AddressOf evStartBrush
        AddHandler TrackEventsCtrl.evStartFadeIn, AddressOf evStartFadeIn
        AddHandler TrackEventsCtrl.evStartFadeOut, AddressOf evStartFadeOut
        AddHandler TrackEventsCtrl.evRightClicked, AddressOf evRightClicked
        AddHandler TrackEventsCtrl.evStartAutomationMove, AddressOf evStartAutomationMove
        AddHandler TrackEventsCtrl.evAutomationPointRightClick, AddressOf evAutomationPointRightClick
        AddHandler TrackEventsCtrl.evAutomationLineRightClick, AddressOf evAutomationLineRightClick
        AddHandler TrackEventsCtrl.evGridRightClick, AddressOf evGridRightClick
    End Sub

    ''' <summary>
    ''' Ignored during playback or recording, or when there is no sender. The playback cursor moves
    ''' to the click first, so Project.Cursor.Position is the clicked spot when it is stored as the
    ''' paste position.
    ''' </summary>
    Private Sub evGridRightClick(ByVal Sender As GFTrackEventsCtrlParentClass,
                                      ByVal X As Integer, ByVal Y As Integer)
        If Project.IsPlayingOrRecording Then Exit Sub
        If Sender Is Nothing Then Exit Sub

        'Move Playback cursor there
        Me.evClickPlaybackCursor(Sender, X)

        ' The menu opens only for audio track controls whose channel is of Input type.
        If TypeOf Sender Is GFAudioTrackEventsCtrl Then
            Dim oChannel As Project.AudioChannel = Project.AudioChannel(Sender.SourceChannelID)
            If oChannel.Type = Global.Project.AudioChannel.AudioChannelType.Input Then
                ' Paste is enabled only when the clipboard has data and PrepareToPaste accepts
                ' this channel. Otherwise it stays disabled and its Tag keeps its previous value.
                ctBtn_Paste1.Enabled = False
                If ProjectClass.Clipboard.HasData Then
                    If ProjectClass.Clipboard.PrepareToPaste(Sender.SourceChannelID) Then
                        ctBtn_Paste1.Enabled = True
                        ctBtn_Paste1.Tag = Project.Cursor.Position
                    End If
                End If

                Me.mnuAudChannelGridRClick.Tag = Sender.SourceChannelID
                ' The menu is shown with Y moved down by the bottom of RulerPanel, and the channel
                ' ID stored in its Tag is later read by the add-file button.
                mnuAudChannelGridRClick.Show(Me, X, Y + Me.RulerPanel.Bottom)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Invalidates the container from EventsStartX rightward, so the area left of EventsStartX is
    ''' not repainted.
    ''' </summary>
    Private Sub InvalidateAllEventsView()
        Dim rc As Rectangle = GfControlContainer1.ClientRectangle
        rc.X = EventsStartX
        GfControlContainer1.Invalidate(rc)
    End Sub

End Class
