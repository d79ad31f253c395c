' Handles the keyboard controller's button and menu clicks, turning each into an edit, transport
' or channel command on the project. It also listens to project and main-form events to keep the
' controller's display in step. Several clip commands share one sequence: read the cursor
' position, call PrepareSingleClipEdit to find the clip under it, record an undo state, change the
' event (often while the channel's audio-engine event list is locked), refresh with
' UpdateEventsView and report through Notify. Mute, solo, record, volume, pan, rename and delete
' act on SelectedChannelID and return at once when it is 0. Listeners are attached to each audio
' channel as it is added and detached as it is removed, and the isUpdatingChannel flag is raised
' while this form tells the main form to select a channel.
Imports DravaTix.Visuals
Imports DravaTix.Util
Imports Project
Imports AudioEngine


Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form

#Region "Channel Controls Click Events"

    ''' <summary>
    ''' Splits the clip under the cursor at the cursor position. The split runs while the channel's
    ''' event list is locked, and the view is refreshed only after unlocking.
    ''' </summary>
    Private Sub btnSplit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSplit.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        ' PrepareSingleClipEdit decides whether a clip lies under the cursor; on success EventRef
        ' supplies the channel, event ID and event object used below, and otherwise nothing
        ' happens.
        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then

            Util_CreateEventsUndo("split", 0) 'prepare undo BEFORE SAVING STATE

            Dim ChannelOBJ As Project.AudioChannel = Project.AudioChannel(EventRef.ChannelID)
            ChannelOBJ.AudioEngineEvents.LockEventList()

            wProject.Edit.Events.SplitEvent(EventRef.EventID, CursorPos, EventRef.ChannelID, 0)

            ChannelOBJ.AudioEngineEvents.UnLockEventList()
            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

            Notify("Clip Splitted", 0)

        End If

    End Sub

    ''' <summary>
    ''' One handler serves both fade buttons: the sender's Name picks the direction, and the fade
    ''' length comes from where the cursor lies inside the clip.
    ''' </summary>
    Private Sub btnSetFadeIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetFadeIn.Click, btnSetFadeOut.Click
        Dim tButton As Button
        tButton = DirectCast(sender, Button)

        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Dim wstr As String
            Dim fadein As Boolean = True

            ' The comparison ignores case, so "BtnSetFadeIn" matches the control btnSetFadeIn; any
            ' other sender, including btnSetFadeOut, takes the fade-out path.
            If StrComp(tButton.Name, "BtnSetFadeIn", CompareMethod.Text) = 0 Then
                wstr = "set fade in"
                Util_CreateEventsUndo(wstr, 0) 'prepare undo BEFORE SAVING STATE
            Else
                wstr = "set fade out"
                Util_CreateEventsUndo(wstr, 0) 'prepare undo BEFORE SAVING STATE
                fadein = False
            End If

            If fadein Then
                wProject.Edit.Events.SetFadeIn_ByCursorPos(EventRef.EventID, CursorPos, EventRef.ChannelID)
                Notify("Set fade in", 0)
            Else
                wProject.Edit.Events.SetFadeOut_ByCursorPos(EventRef.EventID, CursorPos, EventRef.ChannelID)
                Notify("Set fade out", 0)
            End If

            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID) 'update trackC

        End If

    End Sub

    ''' <summary>
    ''' Moves the clip under the cursor from the selected channel to one picked in a channel browser
    ''' dialog. Cancelling, or picking the channel already selected, changes nothing and records no
    ''' undo.
    ''' </summary>
    Private Sub btnMoveToChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveToChannel.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then

            Dim fChannelBrowser As New frmKC_ChannelBrowser

            fChannelBrowser.Project = wProject
            fChannelBrowser.SelectedChannelID = SelectedChannelID
            fChannelBrowser.DialogTitle = "Move to another channel"
            fChannelBrowser.DialogText = "Please select the destination channel for the clip"
            If fChannelBrowser.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim ResultCH As Long = fChannelBrowser.ResultChannelID
                If ResultCH = SelectedChannelID Then Exit Sub

                ' One undo entry holds two EventsCopy states, one for the source and one for the
                ' destination channel, so a single undo restores both lists; its ChannelID is 0
                ' rather than either channel's ID.
                Dim NewUndo As New UndoClass
                NewUndo.ChannelID = 0
                NewUndo.UndoType = BriteRel.UndoStateTypeENUM.Events
                NewUndo.Title = "move clip to another channel"

                Dim Eventstate As UndoState.EventsCopy

                'save old events state
                Eventstate = New UndoState.EventsCopy
                ' Both states are captured before any edit, so they hold the two lists as they
                ' were before the move.
                Eventstate.SaveState(wProject, SelectedChannelID)
                NewUndo.States.Add(Eventstate)

                'save new events state
                Eventstate = New UndoState.EventsCopy
                Eventstate.SaveState(wProject, ResultCH)
                NewUndo.States.Add(Eventstate)

                wProject.Undo.AddUndo(NewUndo) 'add undo

                Dim wChannel As Project.AudioChannel = Project.AudioChannel(SelectedChannelID)
                Dim wTargetChannel As Project.AudioChannel = Project.AudioChannel(ResultCH)

                ' Both channels' lists stay locked across the add and the remove, and are unlocked
                ' only after both are done.
                wChannel.AudioEngineEvents.LockEventList()
                wTargetChannel.AudioEngineEvents.LockEventList()

                ' The same event object is first added to the target channel and then removed from
                ' the source by its ID.
                Dim NewEvent As WaveEventClass = EventRef.EventOBJ

                'add event to the target channel
                Project.Edit.Events.AddAudioEvent_Direct(wTargetChannel.ID, NewEvent)

                'remove event from the old channel
                Project.Edit.Events.RemoveEvent(NewEvent.ID, wChannel.ID)

                wChannel.AudioEngineEvents.UnLockEventList()
                wTargetChannel.AudioEngineEvents.UnLockEventList()

                ' Both views are refreshed because both channels' event lists changed.
                wProject.Edit.UpdateEventsView(Me, wChannel.ID)
                wProject.Edit.UpdateEventsView(Me, wTargetChannel.ID)

                Notify("Clip moved to another channel", 0)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Deletes the clip under the cursor after recording undo; the removal runs with the channel's
    ''' event list locked, and ScanAndFillVstData is called after the view refresh.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Util_CreateEventsUndo("delete clip", 0) 'prepare undo BEFORE SAVING STATE

            Dim ChannelOBJ As Project.AudioChannel = Project.AudioChannel(EventRef.ChannelID)

            ChannelOBJ.AudioEngineEvents.LockEventList()
            wProject.Edit.Events.RemoveEvent(EventRef.EventID, EventRef.ChannelID)
            ChannelOBJ.AudioEngineEvents.UnLockEventList()

            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)
            wProject.Undo.ScanAndFillVstData()

            Notify("Clip deleted", 0)
        End If

    End Sub
    ''' <summary>
    ''' Mirrors the set-fade handler, but clears by setting the fade length to 0. The name test
    ''' against "btnClearFadeIn" ignores case; any other sender clears the fade out.
    ''' </summary>
    Private Sub btnClearFadeIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearFadeIn.Click, btnClearFadeOut.Click
        Dim tButton As Button
        tButton = DirectCast(sender, Button)

        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Dim wstr As String
            Dim fadein As Boolean = True

            If StrComp(tButton.Name, "btnClearFadeIn", CompareMethod.Text) = 0 Then
                wstr = "clear fade in"
                Util_CreateEventsUndo(wstr, 0) 'prepare undo BEFORE SAVING STATE
            Else
                wstr = "clear fade out"
                Util_CreateEventsUndo(wstr, 0) 'prepare undo BEFORE SAVING STATE
                fadein = False
            End If

            If fadein = True Then
                wProject.Edit.Events.SetFadeIn(EventRef.EventID, 0, EventRef.ChannelID)
                Notify("Fade in removed", 0)
            Else
                wProject.Edit.Events.SetFadeOut(EventRef.EventID, 0, EventRef.ChannelID)
                Notify("Fade out removed", 0)
            End If

            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

        End If

    End Sub

    ''' <summary>
    ''' Cycles the clip's fade-in through QuickFadeTimeMS: the current length in beats is converted
    ''' to milliseconds at the clip's BeatPos, looked up in the array, and the next entry is
    ''' applied, wrapping to the first after the last.
    ''' </summary>
    Private Sub btnQuickFadeIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuickFadeIn.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Util_CreateEventsUndo("set quick fade in", 0) 'prepare undo BEFORE SAVING STATE

            Dim tmpval As Double
            tmpval = EventRef.EventOBJ.FadeIN_LengthBeats

            Dim FadeTimeMS As Integer
            FadeTimeMS = Project.Util.ConvertBeatsToMs(EventRef.EventOBJ.BeatPos, tmpval)
            ' Matching is exact integer equality. FindIndex returns -1 when the current time is
            ' not in the list, so after the increment index is 0. Example: with four entries and a
            ' match at index 3, index becomes 4, exceeds upper bound 3 and wraps to 0.
            Dim index As Integer = Array.FindIndex(QuickFadeTimeMS, Function(x As Integer) x = FadeTimeMS)
            index += 1
            If index > QuickFadeTimeMS.GetUpperBound(0) Then index = 0

            Dim nextTime As Integer
            nextTime = QuickFadeTimeMS(index)
            ' The chosen milliseconds are converted back to beats from the clip's BeatPos, so the
            ' stored fade length stays in beats.
            tmpval = wProject.Util.ConvertMStoBeatN(EventRef.EventOBJ.BeatPos, nextTime)

            wProject.Edit.Events.SetFadeIn(EventRef.EventID, tmpval, EventRef.ChannelID)
            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

            Notify("Fade in set to " & nextTime & " MS", 0)

        End If
    End Sub
    ''' <summary>
    ''' Same cycling as the quick fade in, applied to FadeOUT_LengthBeats and SetFadeOut.
    ''' </summary>
    Private Sub btnQuickFadeOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuickFadeOut.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Util_CreateEventsUndo("set quick fade out", 0) 'prepare undo BEFORE SAVING STATE

            Dim tmpval As Double
            tmpval = EventRef.EventOBJ.FadeOUT_LengthBeats

            Dim FadeTimeMS As Integer
            FadeTimeMS = Project.Util.ConvertBeatsToMs(EventRef.EventOBJ.BeatPos, tmpval)
            Dim index As Integer = Array.FindIndex(QuickFadeTimeMS, Function(x As Integer) x = FadeTimeMS)
            index += 1
            If index > QuickFadeTimeMS.GetUpperBound(0) Then index = 0

            Dim nextTime As Integer
            nextTime = QuickFadeTimeMS(index)
            tmpval = wProject.Util.ConvertMStoBeatN(EventRef.EventOBJ.BeatPos, nextTime)

            wProject.Edit.Events.SetFadeOut(EventRef.EventID, tmpval, EventRef.ChannelID)
            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

            Notify("Fade out set to " & nextTime & " MS", 0)

        End If
    End Sub

    ''' <summary>
    ''' Four buttons share this handler. Each button's Tag holds the dB step added to the clip's
    ''' current gain, and Val turns that text into a number, giving 0 for an empty or non-numeric
    ''' Tag. Example: Gain -3 with Tag "1.5" gives -1.5.
    ''' </summary>
    Private Sub btnIncClipGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnIncClipGain.Click, btnDecClipGain.Click, _
                btnDecClipGainFINE.Click, btnIncClipFINE.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then

            Dim tmpval As Double
            tmpval = Val(DirectCast(sender, System.Windows.Forms.Button).Tag)

            ' An undo entry is recorded only when ShouldAddUndo agrees for this channel and the
            ' events type, so not every press creates one; the same value 5 goes to both calls.
            If Project.Undo.ShouldAddUndo(EventRef.ChannelID, BriteRel.UndoStateTypeENUM.Events, 5) Then
                Util_CreateEventsUndo("change clip gain", 5) 'prepare undo BEFORE SAVING STATE
            End If

            Dim WaveLength As Double = CursorPos - EventRef.EventOBJ.BeatPos

            wProject.Edit.Events.SetEventGain(EventRef.EventID, EventRef.EventOBJ.Gain + tmpval, EventRef.ChannelID)
            wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

            ' The message and DisplayClipData show whatever Gain the event object holds after the
            ' edit.
            Notify(CStr(EventRef.EventOBJ.Gain) & " dB new clip gain", 500)
            DisplayClipData(EventRef.EventOBJ)
        End If

    End Sub

    ''' <summary>
    ''' The button's Tag is text made of a channel ID followed by event IDs, separated by
    ''' semicolons, e.g. "3;10;12" for channel 3 with clips 10 and 12. If that channel is still
    ''' selected, a popup menu lists those clips; otherwise the current clip is re-evaluated at the
    ''' cursor.
    ''' </summary>
    Private Sub btnSelectedClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectedClip.Click
        If Not btnSelectedClip.Tag Is Nothing Then
            Dim wstr As String = CStr(btnSelectedClip.Tag)
            If wstr.Contains(";") Then
                Dim ChannelID As Long
                Dim arr() As String
                arr = Split(wstr, ";")
                ChannelID = CLng(arr(0))
                If SelectedChannelID = ChannelID Then


                    ' Removing from index 0 until the collection is empty clears the previous
                    ' entries before the menu is rebuilt.
                    While mnuClipSelection.Items.Count > 0
                        mnuClipSelection.Items.RemoveAt(0)
                    End While

                    ' Index 0 holds the channel ID, so clip IDs start at 1; empty fields, such as
                    ' one after a trailing semicolon, are skipped.
                    For i As Integer = 1 To arr.Count - 1
                        Dim title As String
                        title = ""
                        If arr(i) = "" Then Continue For
                        Dim EventObj As WaveEventClass
                        EventObj = DirectCast(Project.Util.FindEvent(CLng(arr(i)), ChannelID, True), WaveEventClass)
                        title = GlobalDefinitions.Util.GetMinutesSecsCaption(EventObj.BeatPos, False, False)

                        Dim nitm As System.Windows.Forms.ToolStripItem
                        ' Each entry reads "(time) title", where time is the caption
                        ' GetMinutesSecsCaption builds from the clip's BeatPos. Its Tag
                        ' "channel;clip" is parsed by mnuSelectedClip_Click.
                        nitm = mnuClipSelection.Items.Add("(" & title & ") " & EventObj.Title)
                        nitm.Tag = CStr(SelectedChannelID) & ";" & CStr(EventObj.ID)
                        AddHandler nitm.Click, AddressOf mnuSelectedClip_Click

                    Next

                    ' The menu opens at 80% of the button's width and height, relative to the
                    ' button; a 100x40 button gives point (80, 32).
                    mnuClipSelection.Show(DirectCast(sender, System.Windows.Forms.Control), New System.Drawing.Point(btnSelectedClip.Width * 0.8, btnSelectedClip.Height * 0.8))

                Else
                    UpdateCurrentClip(Project.Cursor.Position)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies a clip picked from the popup menu. The item's Tag "channel;clip" is split, and
    ''' SelectedClipID changes only if that channel is still the selected one.
    ''' </summary>
    Private Sub mnuSelectedClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nitem As System.Windows.Forms.ToolStripItem = DirectCast(sender, System.Windows.Forms.ToolStripItem)

        Dim arr() As String
        Dim ChannelID As Long
        Dim ClipID As Long

        arr = Split(CStr(nitem.Tag), ";")
        ChannelID = CLng(arr(0))
        ClipID = CLng(arr(1))

        If SelectedChannelID = ChannelID Then
            SelectedClipID = ClipID
        End If

    End Sub

    Private Sub btnJumpToEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJumpToEnd.Click
        ' Seeks to whatever GetProjectLength returns, on the same scale as Cursor.Position.
        Project.Seek(Project.Util.GetProjectLength)
    End Sub
    Private Sub btnJumpToStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJumpToStart.Click
        Project.Seek(0)
    End Sub
    Private Sub btnJumpForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJumpForward.Click

        ' Holding Ctrl gives a step of 1, otherwise 5, added to Cursor.Position. Example: from 12
        ' the seek goes to 17, or to 13 with Ctrl.
        If GlobalDefinitions.Util.IsCtrlKeyPressed() Then
            Project.Seek(Project.Cursor.Position + 1)
        Else
            Project.Seek(Project.Cursor.Position + 5)
        End If
    End Sub
    Private Sub btnJumpBackward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJumpBackward.Click
        ' The same steps are subtracted: from 12 the seek goes to 7, or to 11 with Ctrl.
        If GlobalDefinitions.Util.IsCtrlKeyPressed() Then
            Project.Seek(Project.Cursor.Position - 1)
        Else
            Project.Seek(Project.Cursor.Position - 5)
        End If
    End Sub

    'CLIPBOARD
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        ' The clip under the cursor becomes the only selection first, so the clipboard copy covers
        ' that clip alone. Cut passes True as Copy's first argument, where Copy passes False.
        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            wProject.Util.SelectSingleClip(EventRef.ChannelID, ClipID)
            Project.Clipboard.Copy(False, False)
            Notify("Clip copied to clipboard", 0)
        End If

    End Sub
    Private Sub btnCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCut.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            wProject.Util.SelectSingleClip(EventRef.ChannelID, ClipID)
            Project.Clipboard.Copy(True, False)
            Notify("Clip cut", 0)
        End If
    End Sub

    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click

        ' Paste needs a selected channel. PrepareToPaste decides whether the clipboard content can
        ' go to that channel, the paste lands at the cursor, and project-length listeners are
        ' notified after each successful paste.
        If SelectedChannelID = 0 Then Exit Sub

        If Project.Clipboard.PrepareToPaste(SelectedChannelID) Then

            Project.Clipboard.PasteAt(Project.Cursor.Position, Me, False)
            Project.RaiseEvent_ProjectLengthChanged(Me)

            Notify("Clip pasted", 0)

        End If

    End Sub

    ''' <summary>
    ''' Only remembers the clip under the cursor in TaggedClipID; the actual move happens in
    ''' btnMoveClip_Click.
    ''' </summary>
    Private Sub btnTagClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTagClip.Click

        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then

            TaggedClipID = ClipID

            Notify("Tagged for movement: " & EventRef.EventOBJ.Title, 0)

        End If
    End Sub
    ''' <summary>
    ''' Moves the tagged clip so it starts at the cursor. This happens only when the tagged channel
    ''' is the selected one and the tagged clip is still found there. Every other case falls past
    ''' the Exit Sub to the message asking the user to tag a clip.
    ''' </summary>
    Private Sub btnMoveClip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveClip.Click

        Dim CursorPos As Double = wProject.Cursor.Position

        If SelectedChannelID = wTaggedClipChannelID Then

            Dim EventOBJ As WaveEventClass = DirectCast(Project.Util.FindEvent(wTaggedClipID, wTaggedClipChannelID, False), WaveEventClass)
            If Not EventOBJ Is Nothing Then
                Util_CreateEventsUndo("move clip", 0) 'prepare undo BEFORE SAVING STATE

                Dim ChannelOBJ As iEventsCommonFunctions = DirectCast(wProject.Channel(SelectedChannelID), ChannelParentClass).EventsObj

                ChannelOBJ.LockEventList()

                ' The position changes by assigning BeatPos directly, inside the lock, rather than
                ' through an Edit.Events call.
                EventOBJ.BeatPos = CursorPos

                ChannelOBJ.UnLockEventList()
                wProject.Edit.UpdateEventsView(Me, SelectedChannelID)

                Notify("Clip moved", 0)

                Exit Sub
            End If
        End If

        MsgBox("Please Tag a clip before pressing the Move button", MsgBoxStyle.Information, "Move")
    End Sub
    ''' <summary>
    ''' Asks for a new start time for the clip under the cursor, with the clip's current time as
    ''' default text, and moves the clip there.
    ''' </summary>
    Private Sub btnClipSetPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClipSetPosition.Click
        Dim CursorPos As Double
        Dim ClipID As Long
        Dim EventRef As Project_Util.EventReference

        CursorPos = wProject.Cursor.Position

        If PrepareSingleClipEdit(CursorPos, EventRef, ClipID) Then
            Dim EventOBJ As WaveEventClass = EventRef.EventOBJ

            Dim OLDbeat As Double = EventOBJ.BeatPos
            ' Measured from beat 0, this gives the clip's absolute time, which the InputBox shows
            ' in seconds as its default text.
            Dim OLDms As Double = Project.Util.ConvertBeatsToMs(0, OLDbeat)

            ' Cancelling or clearing the box returns "", which skips the whole edit, including the
            ' undo.
            Dim tmp As String = InputBox("New position: ", "Set clip position", GlobalDefinitions.Util.GetMinutesSecsCaption(OLDms / 1000, False, True), -1, -1)

            Dim NewBeat As Double
            If tmp <> "" Then
                Dim NewPos As Double = GlobalDefinitions.Util.TextToSecs(tmp)
                If NewPos = -1 Then '-1 = invalid time
                    MsgBox("Invalid Time: " & tmp, MsgBoxStyle.OkOnly, "Set clip position")
                    Exit Sub
                Else
                    'NewPos to SAMPLES
                    Dim sampleX As Double = NewPos * AudioEngine.AE.SampleRate
                    NewBeat = Project.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(sampleX, 0)
                End If

                ' The undo is recorded only after the text parses, so an invalid entry leaves no
                ' undo entry behind.
                Util_CreateEventsUndo("Set clip position", 0) 'prepare undo BEFORE SAVING STATE

                Dim ChannelOBJ As iEventsCommonFunctions = DirectCast(wProject.Channel(SelectedChannelID), ChannelParentClass).EventsObj

                ChannelOBJ.LockEventList()

                EventOBJ.BeatPos = NewBeat
                ChannelOBJ.UnLockEventList()
                wProject.Edit.UpdateEventsView(Me, EventRef.ChannelID)

                Notify("Clip position set to " & tmp, 0)

            End If

        End If

    End Sub
    ''' <summary>
    ''' Uses the same seconds-to-samples-to-beat conversion as btnClipSetPosition_Click on the jump
    ''' dialog's text and seeks to the result. Cancel leaves the position unchanged.
    ''' </summary>
    Private Sub btnPosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPosition.Click
        Dim fJump As frmKC_JumpTo
        fJump = New frmKC_JumpTo
        fJump.Project = Project
        If fJump.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim NewPos As Double
            NewPos = GlobalDefinitions.Util.TextToSecs(fJump.TextBox1.Text)
            If NewPos = -1 Then '-1 = invalid time
                MsgBox("Invalid Time: " & fJump.TextBox1.Text, MsgBoxStyle.OkOnly, "Jump to")
                Exit Sub
            Else
                'NewPos to SAMPLES
                Dim sampleX As Double = NewPos * AudioEngine.AE.SampleRate
                Dim NewBeat As Double = Project.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(sampleX, 0)
                Project.Seek(NewBeat)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips Mute on the selected audio channel; nothing happens when the lookup returns Nothing.
    ''' </summary>
    Private Sub btnMute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMute.Click
        If SelectedChannelID <> 0 Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then
                ChannelOBJ.Mute = Not (ChannelOBJ.Mute)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Flips Solo under the same conditions as mute.
    ''' </summary>
    Private Sub btnSolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSolo.Click
        If SelectedChannelID <> 0 Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then
                ChannelOBJ.Solo = Not (ChannelOBJ.Solo)
            End If
        End If
    End Sub
    Private Sub mnuClearAllMute_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearAllMute.Click
        MainFormCalls.ClearAllMute()
    End Sub
    Private Sub mnuClearAllSolo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClearAllSolo.Click
        MainFormCalls.ClearAllSolo()
    End Sub
    ''' <summary>
    ''' Works as a record toggle. A music channel is refused with a message. If the project is
    ''' already recording, the main form's stop handler runs. Otherwise the channel is armed, and
    ''' recording starts only if Record reads back as True.
    ''' </summary>
    Private Sub btnRec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRec.Click
        If SelectedChannelID <> 0 Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then
                If ChannelOBJ.IsMusicChannel Then
                    MsgBox("Please select a recording channel", MsgBoxStyle.Exclamation) : Exit Sub
                End If

                If wProject.IsRecording = True Then
                    MainFormCalls.btnStop_Click(Me, Nothing)
                Else
                    'recording = FALSE
                    ChannelOBJ.Record = True
                    ' Reading Record back right after setting it shows whether the channel
                    ' accepted arming; if not, the handler only beeps.
                    If ChannelOBJ.Record = True Then
                        'recording = TRUE
                        MainFormCalls.btnRecord_ButtonClick(Me, Nothing)
                    Else
                        Beep() 'can rec happen at the moment ?
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' A hint dialog appears first, only while KCSettings.ShowVolumeDialog is True. The volume
    ''' dialog then starts from the channel's current volume, and the new value is applied only on
    ''' OK, after the undo is recorded.
    ''' </summary>
    Private Sub btnVolume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVolume.Click
        If SelectedChannelID <> 0 Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then

                If KCSettings.ShowVolumeDialog Then
                    frmDialogEX.ShowDialogEX(Me, KCSettings.ShowVolumeDialog, "Change volume", "Remember you can change the volume of the channel" & ControlChars.NewLine & _
                                           "directly by pressing + and - (minus) numpad keys." & ControlChars.NewLine & ControlChars.NewLine & _
                                           "For fine tuning hold the CONTROL key.", True, False _
                                        )
                End If

                Dim fChangeVolume As New frmKC_VolDialog
                fChangeVolume.Value = ChannelOBJ.Volume

                If fChangeVolume.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                    Util_CreateChannelSettingsUndo("change volume", 1) 'prepare undo BEFORE SAVING STATE
                    ChannelOBJ.Volume = fChangeVolume.Value
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Same flow as volume, gated by KCSettings.ShowPanDialog, with the pan dialog and a
    ''' channel-settings undo.
    ''' </summary>
    Private Sub btnPan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPan.Click
        If SelectedChannelID <> 0 Then

            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then

                If KCSettings.ShowPanDialog Then
                    frmDialogEX.ShowDialogEX(Me, KCSettings.ShowPanDialog, "Change panning", "Remember you can change the stereo panning of the channel" & ControlChars.NewLine & _
                                             "directly by pressing / and * numpad keys." & ControlChars.NewLine & ControlChars.NewLine & _
                                             "For fine tuning hold the CONTROL key.", True, False _
                                        )
                End If


                Dim fChangePan As New frmKC_PanDialog
                fChangePan.Pan = ChannelOBJ.Pan

                If fChangePan.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then

                    Util_CreateChannelSettingsUndo("change pan", 2) 'prepare undo BEFORE SAVING STATE
                    ChannelOBJ.Pan = fChangePan.Pan
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the main form to add a music channel and selects the new channel here first.
    ''' isUpdatingChannel is then raised while the main form is told to select it too, and
    ''' MainFormCalls_BottomPanelUpdate_Finished checks that flag.
    ''' </summary>
    Private Sub mnuAddMusicChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddMusicChannel.Click
        Dim NewChannelID As Long
        NewChannelID = MainFormCalls.mnuAddMusicChannel_Click(Me)

        SelectChannel(DirectCast(Project.Channel(NewChannelID), Project.AudioChannel))

        isUpdatingChannel = True 'avoid recall effect
        MainFormCalls.SelectChannel(NewChannelID)
        isUpdatingChannel = False 'avoid recall effect
    End Sub

    ''' <summary>
    ''' Same sequence as adding a music channel, for a recording channel.
    ''' </summary>
    Private Sub mnuAddRecordingChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddRecordingChannel.Click
        Dim NewChannelID As Long
        NewChannelID = MainFormCalls.mnuAddRecordingChannel_Click(Me)

        SelectChannel(DirectCast(Project.Channel(NewChannelID), Project.AudioChannel))

        isUpdatingChannel = True 'avoid recall effect
        MainFormCalls.SelectChannel(NewChannelID)
        isUpdatingChannel = False 'avoid recall effect
    End Sub

    Private Sub mnuChangeChannelName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChangeChannelName.Click
        If SelectedChannelID <> 0 Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            If Not ChannelOBJ Is Nothing Then

                ' The current Title is the default. Empty input, including Cancel, leaves the name
                ' unchanged.
                Dim tmp As String = InputBox("Please enter the channel's name:", "Change name", ChannelOBJ.Title, -1, -1)
                If tmp <> "" Then

                    ' The channel properties are saved into the undo entry before ChannelName is
                    ' set, so undo returns the old name. RaiseEvent_RedrawTrackController then
                    ' notifies listeners for this channel.
                    Dim NewUndo As New UndoClass("change channel name", SelectedChannelID, BriteRel.UndoStateTypeENUM.ChannelSettings, UndoClass.InternalType.None)
                    Dim ChannelPropState As UndoState.ChannelPropertiesChange

                    ChannelPropState = New UndoState.ChannelPropertiesChange
                    ChannelPropState.SaveState(Project, SelectedChannelID)
                    NewUndo.States.Add(ChannelPropState)

                    'save undo
                    Project.Undo.AddUndo(NewUndo)

                    'change title
                    ChannelOBJ.ChannelName = tmp
                    Project.RaiseEvent_RedrawTrackController(Me, ChannelOBJ.ID)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then saves a ChannelRemoved state before calling RemoveChannel. The
    ''' undo entry joins the history, and the tracks view is updated, only when RemoveChannel
    ''' returns True.
    ''' </summary>
    Private Sub mnuDeleteChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteChannel.Click
        Dim wHCHAN As Long

        wHCHAN = SelectedChannelID

        If SelectedChannelID = 0 Then Exit Sub

        Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
        If ChannelOBJ Is Nothing Then Beep() : Exit Sub

        Dim ChannelName As String = ChannelOBJ.Title

        If MsgBox("Delete channel ?" & ControlChars.NewLine & ChannelName, MsgBoxStyle.YesNo, "Delete channel") = MsgBoxResult.No Then
            Exit Sub
        End If

        'create undo obj
        Dim NewUndo As New UndoClass
        NewUndo.ChannelID = wHCHAN
        NewUndo.UndoType = BriteRel.UndoStateTypeENUM.Track
        NewUndo.Title = "delete channel (" & wProject.Util.GetChannelName(wHCHAN) & ")"
        '-- save channel removed state
        Dim ChannelRemovedState As New UndoState.ChannelRemoved
        ChannelRemovedState.SaveState(wProject, wHCHAN)
        NewUndo.States.Add(ChannelRemovedState)

        If wProject.Edit.Track.RemoveChannel(wHCHAN) Then
            wProject.Undo.AddUndo(NewUndo) 'add undo process

            wProject.RaiseEvent_UpdateTracksView(Me)
        End If

        Notify("Channel deleted: " & ChannelName, 0)

    End Sub
#End Region

#Region "MainFormCalls Events Handling"

    'On scrubbing process
    Private Sub MainFormCalls_BottomPanel_ValuesChanged(ByVal ChannelID As Long) Handles MainFormCalls.BottomPanel_ValuesChanged
        ' Scrubbing updates refresh the view only when they concern the selected channel; updates
        ' for other channels are ignored.
        If SelectedChannelID = ChannelID Then
            Dim ChannelOBJ As Project.AudioChannel = DirectCast(Project.Channel(SelectedChannelID), Project.AudioChannel)
            UpdateChannelView(ChannelOBJ)
        End If
    End Sub

    'Occurs after BottomPanel Update Operation is completed in the main form.
    Private Sub MainFormCalls_BottomPanelUpdate_Finished() Handles MainFormCalls.BottomPanelUpdate_Finished

        '-- Note that the event BottomPanel_ValueChanged triggers an update through the procedure
        'MainFormCalls_BottomPanel_ValuesChanged, but while this happens, updates to Noise and EQ
        'are not made. This is because this event is raised when the music is actively being scrubbed.
        'Hence visual reponsiveness is more important than updating the Noise and EQ data.

        If isUpdatingChannel = True Then
            ' Captions are re-read only while isUpdatingChannel is True, as in the add-channel
            ' handlers while they call MainFormCalls.SelectChannel.
            btnNoiseGate.Text = GetNoiseGateBtnCaption(MainFormCalls.GetNoiseGateSelectedSetting())
            btnPostEQ.Text = GetEQBtnCaption(MainFormCalls.GetEQSelectedSetting())
        End If

    End Sub


    'ACTIVATE LISTENERS ON NEW AUDIO CHANNELS
    Private Sub ProjectChannelEvents_ChannelAdded(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelAdded
        Dim wObj As Object
        wObj = Project.Channel(ChannelID)
        ' Only audio channels get listeners. The seven handlers attached here must match the
        ' RemoveHandler list in ProjectChannelEvents_ChannelRemoved, or a removed channel's events
        ' keep a reference to this form and keep calling it.
        If TypeOf wObj Is Project.AudioChannel Then
            Dim wAudioChannel As Project.AudioChannel = DirectCast(wObj, Project.AudioChannel)

            'ACTIVATE LISTENERS
            AddHandler wAudioChannel.UpdateALL, AddressOf Handler_UpdateALL
            AddHandler wAudioChannel.UpdateAllAux, AddressOf Handler_UpdateAllAux
            AddHandler wAudioChannel.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            AddHandler wAudioChannel.UpdateAux, AddressOf Handler_UpdateAux
            AddHandler wAudioChannel.UpdateInsert, AddressOf Handler_UpdateInsert
            AddHandler wAudioChannel.UpdateProperties, AddressOf Handler_UpdateProperties
            AddHandler wAudioChannel.UpdateTitleBar, AddressOf Handler_UpdateTitleBar

        End If
    End Sub
    'DEACTIVATE LISTENERS ON REMOVED AUDIO CHANNELS
    Private Sub ProjectChannelEvents_ChannelRemoved(ByVal ChannelObj As Object) Handles ProjectChannelEvents.ChannelRemoved
        If TypeOf ChannelObj Is Project.AudioChannel Then
            Dim wAudioChannel As Project.AudioChannel = DirectCast(ChannelObj, Project.AudioChannel)
            RemoveHandler wAudioChannel.UpdateALL, AddressOf Handler_UpdateALL
            RemoveHandler wAudioChannel.UpdateAllAux, AddressOf Handler_UpdateAllAux
            RemoveHandler wAudioChannel.UpdateAllInserts, AddressOf Handler_UpdateAllInserts
            RemoveHandler wAudioChannel.UpdateAux, AddressOf Handler_UpdateAux
            RemoveHandler wAudioChannel.UpdateInsert, AddressOf Handler_UpdateInsert
            RemoveHandler wAudioChannel.UpdateProperties, AddressOf Handler_UpdateProperties
            RemoveHandler wAudioChannel.UpdateTitleBar, AddressOf Handler_UpdateTitleBar

            ' If the removed channel was the selected one, the selection is cleared by passing
            ' Nothing to SelectChannel.
            If SelectedChannelID = wAudioChannel.ID Then
                Me.SelectChannel(Nothing)
            End If
        End If
    End Sub

    'SELECTED CHANNEL
    Private Sub ProjectChannelEvents_ChannelSelected(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelSelected

    End Sub

    'UPDATE CHANNEL ELEMENTS
    Private Sub Handler_UpdateAux(ByVal Sender As Object, ByVal ID As Object)

    End Sub
    Private Sub Handler_UpdateInsert(ByVal Sender As Object, ByVal ID As Object)

    End Sub
    Private Sub Handler_UpdateAllAux(ByVal Sender As Object)

    End Sub
    Private Sub Handler_UpdateAllInserts(ByVal Sender As Object)

    End Sub
    Private Sub Handler_UpdateProperties(ByVal Sender As Object)
        ' Refreshes the channel view only when the sender is the selected audio channel.
        If util_SenderIsSelectedChannel(Sender) Then
            UpdateChannelView(DirectCast(Sender, Project.AudioChannel))
        End If
    End Sub
    Private Sub Handler_UpdateAutomatedProperties(ByVal Sender As Object)


    End Sub
    Private Sub Handler_UpdateALL(ByVal Sender As Object)

    End Sub
    Private Sub Handler_UpdateTitleBar(ByVal Sender As Object)
        ' Title-bar changes refresh the channel button only for the selected channel.
        If util_SenderIsSelectedChannel(Sender) Then
            UpdateBtn_Channel(DirectCast(Sender, Project.AudioChannel))
        End If
    End Sub

    ''' <summary>
    ''' Returns False for any sender that is not an AudioChannel, so handlers taking Object senders
    ''' need no type checks of their own.
    ''' </summary>
    Private Function util_SenderIsSelectedChannel(ByVal Sender As Object) As Boolean
        If TypeOf Sender Is Project.AudioChannel Then
            Dim wchannel As Project.AudioChannel = DirectCast(Sender, Project.AudioChannel)
            If wchannel.ID = SelectedChannelID Then Return True
        End If
        Return False
    End Function

    Private Sub ProjectChannelEvents_ChannelSoloMuteChanged() Handles ProjectChannelEvents.ChannelSoloMuteChanged
        ' Refreshes the mute and solo buttons for SelectedChannelOBJ, whichever channel changed.
        Update_BtnsMuteSolo(SelectedChannelOBJ)
    End Sub

    Private Sub MainFormCalls_FXTemplateListChanged(ByVal ChannelID As Long) Handles MainFormCalls.FXTemplateListChanged
        Dim sender As Object

        ' Rebuilds the effects tree on every template-list change, whatever ChannelID is passed,
        ' and then marks the template of the selected channel when it is an audio channel.
        FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView, "")


        sender = Project.Channel(SelectedChannelID)

        If Not sender Is Nothing Then
            If TypeOf sender Is Project.AudioChannel Then
                Update_SelectedEffectTemplate(DirectCast(sender, Project.AudioChannel))
            End If
        End If
    End Sub

    Private Sub MainFormCalls_NoiseGateClicked(ByVal ChannelID As Long, ByVal Caption As String) Handles MainFormCalls.NoiseGateClicked
        ' Captions from the main form are applied only when they concern the selected channel.
        If ChannelID <> SelectedChannelID Then Exit Sub
        btnNoiseGate.Text = GetNoiseGateBtnCaption(Caption)
    End Sub

    Private Sub MainFormCalls_PostEQClicked(ByVal ChannelID As Long, ByVal Caption As String) Handles MainFormCalls.PostEQClicked
        If ChannelID <> SelectedChannelID Then Exit Sub
        btnPostEQ.Text = GetEQBtnCaption(Caption)
    End Sub

#End Region

End Class
