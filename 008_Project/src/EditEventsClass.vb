' Edits clips on project channels: it adds, selects, splits, trims, moves, copies, mutes, fades
' and crossfades audio clips, and handles MIDI notes for a smaller set of these operations. Most
' entry points find an event by ID and channel through Project.Util.FindEvent. They then change
' its beat position, its source window in milliseconds or its fade lengths in beats, converting
' beats to samples through the engine's MidiClock. The brush methods test each event against a
' beat range and hand the work to RemoveEvent, SplitEvent, ResizeEventLeft/Right or SetEventGain.
' MoveEvent, MoveEventCopy and both resize methods share MoveEvent_PrevChannelID, so a call that
' names a channel also sets the channel for later calls that pass -1. Option Compare Text makes
' string comparisons here case-insensitive, including the folder check and the
' "center"/"left"/"right" tags.
Option Compare Text
Imports GlobalDefinitions
Imports VSTManager

Public Class EditEventsClass
    Inherits EditParentClass

    ''' <summary>
    ''' Channel remembered from the last MoveEvent, MoveEventCopy or ResizeEvent call that passed an
    ''' explicit channel. Calls that pass -1 look the event up in this channel instead. It starts at
    ''' 0.
    ''' </summary>
    Dim MoveEvent_PrevChannelID As Int64 = 0


    Sub New(ByVal wProject As ProjectClass)
        ' Every method reaches channels, the ID counter, paths and the MidiClock through this
        ' project reference, so it must be set before any edit.
        Project = wProject
    End Sub

    '************************************************************
    '******************     AUDIO EVENTS     ********************
    '************************************************************
    Public Sub AddAudioEvent(ByVal ChannelID As Int64, ByVal wEvent As AudioEngine.WaveEventClass)
        Dim Chn As Project.AudioChannel = Project.AudioChannel(ChannelID)

        ' The event always gets a fresh ID here, whatever ID it arrived with, so clones can be
        ' added without clashing with their source.
        wEvent.ID = Project.IDCounter

        ' Fades that are known only in milliseconds are converted to beats before the event joins
        ' the channel. A fade that already has a beat length is left as it is.
        If wEvent.FadeIN_LengthMS > 0 And wEvent.FadeIN_LengthBeats = 0 Then SetFadeInMS(wEvent, wEvent.FadeIN_LengthMS)
        If wEvent.FadeOUT_LengthMS > 0 And wEvent.FadeOUT_LengthBeats = 0 Then SetFadeOutMS(wEvent, wEvent.FadeOUT_LengthMS)

        Chn.AudioEngineEvents.AddEvent(wEvent)
    End Sub


    ''' <summary>
    ''' Selection is additive. An event is selected only if it lies wholly inside [StartTime,
    ''' EndTime]. Events outside keep their current state unless ClearOutOfScopeEvents is set, in
    ''' which case they are deselected. For MIDI channels only note-on events are looked at.
    ''' </summary>
    Sub SelectEvents(ByVal ChannelID As Int64, ByVal StartTime As Double, ByVal EndTime As Double, ClearOutOfScopeEvents As Boolean)
        Dim ChnObj = Project.Channel(ChannelID)
        If TypeOf ChnObj Is AudioChannel Then
            Dim Chn As Project.AudioChannel = ChnObj
            For Each Evnt In Chn.AudioEngineEvents.EventsList
                If Evnt.BeatPos >= StartTime AndAlso Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock) <= EndTime Then
                    Evnt.Selected = True
                Else
                    ' Evaluates as Selected AND NOT Clear. A selected event stays selected when
                    ' Clear is False and becomes unselected when Clear is True. An unselected
                    ' event stays unselected either way.
                    Evnt.Selected = Evnt.Selected And Not ClearOutOfScopeEvents
                End If
            Next


        ElseIf TypeOf ChnObj Is MidiChannel Then
            Dim MChn As Project.MidiChannel = ChnObj
            For Each Evnt In MChn.AudioEngineEvents.MidiEvents
                If Evnt.IsNoteOnEvent Then
                    If Evnt.BeatN >= StartTime AndAlso Evnt.EndBeatN <= EndTime Then
                        Evnt.Selected = True
                    Else
                        Evnt.Selected = Evnt.Selected And Not ClearOutOfScopeEvents
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds a clip that covers the whole file and places it at BeatPos. It returns Nothing and
    ''' adds nothing when the file info is not valid.
    ''' </summary>
    Public Function AddAudioEvent(ByVal ChannelID As Int64, ByVal BeatPos As Double, ByVal FileInfo As AudioEngine.AudioFileInfo, ByVal CopyToAudioPath As Boolean) As AudioEngine.WaveEventClass
        If FileInfo.Valid = False Then Return Nothing

        Dim NewEV As New AudioEngine.WaveEventClass
        Dim TitleString As String = System.IO.Path.GetFileNameWithoutExtension(FileInfo.FilePath)
        Dim WavFilePath As String = FileInfo.FilePath

        ' Files already in the project's audio folder are used where they are. Others are copied
        ' in under a name that GetValidFileName keeps from clashing with existing files.
        If CopyToAudioPath = True Then
            'Enable copy to project folder
            If System.IO.Path.GetDirectoryName(WavFilePath) <> Project.Paths.AudioPath Then
                'Path is something difference than project path, so let's copy the file to the project path

                'Create a valid file name path in case there is already one record with the same name
                Dim DestFilePath = GetValidFileName(WavFilePath)

                ' GetValidFileName returns only a file name, so the audio folder is joined on
                ' here.
                DestFilePath = Project.Paths.AudioPath & "\" & DestFilePath
                Try
                    System.IO.File.Copy(FileInfo.FilePath, DestFilePath)
                    WavFilePath = DestFilePath
                Catch ex As Exception

                    ' If the copy fails, the message is shown and the clip is still created,
                    ' pointing at the original file path.
                    MsgBox("Error copying the file to the Audio Folder.", MsgBoxStyle.Exclamation, "Easy audio mixer")
                End Try
            End If
        End If

        NewEV.BeatPos = BeatPos
        NewEV.StartSampleMS = 0
        ' The source window runs from 0 to the full file length in milliseconds. For example, a
        ' 3.5 s file gives EndSampleMS = 3500.
        NewEV.EndSampleMS = FileInfo.FileLengthSecs * 1000
        NewEV.Title = TitleString
        NewEV.ID = Project.IDCounter
        NewEV.FilePath = WavFilePath


        Dim Chn As Project.AudioChannel = Project.AudioChannel(ChannelID)
        Chn.AudioEngineEvents.AddEvent(NewEV)

        Return NewEV
    End Function

    ''' <summary>
    ''' Returns a bare file name, with no folder, that does not yet exist in the project's audio
    ''' folder.
    ''' </summary>
    Function GetValidFileName(ByVal OriginalFileName As String) As String
        OriginalFileName = System.IO.Path.GetFileName(OriginalFileName)
        ' If no file of that name is in the audio folder, the name is returned unchanged.
        If System.IO.File.Exists(Project.Paths.AudioPath & "\" & OriginalFileName) = True Then
            'exist! then I need to create a new one
            Dim DTime As Date = Date.Now
            Dim DateStr As String = DTime.Year & "-" & DTime.Month & "-" & DTime.Day
            ' Appends year-month-day (unpadded), then hour and minute padded to two digits each.
            ' For example, 9:05 becomes "0905".
            DateStr = DateStr & " " & Format(DTime.Hour, "00") & Format(DTime.Minute, "00")

            Dim FNameWOExt As String = System.IO.Path.GetFileNameWithoutExtension(OriginalFileName) & " - " & DateStr
            Dim Extension As String = System.IO.Path.GetExtension(OriginalFileName)
            Dim AddStr As String = ""
            ' Tries the dated name first, then " (1)", " (2)" and so on. AddStr is updated after
            ' each test, so the last name tried carries " (999)". If every candidate exists, the
            ' loop ends without a Return and the function gives Nothing.
            For Counter As Integer = 1 To 1000
                Dim RetFName = FNameWOExt & AddStr & Extension
                If System.IO.File.Exists(Project.Paths.AudioPath & "\" & RetFName) = False Then Return RetFName
                AddStr = " (" & Counter & ")"
            Next
        Else
            Return OriginalFileName
        End If
    End Function

    Public Sub AddAudioEvent_Direct(ByVal ChannelID As Int64, ByVal wEvent As AudioEngine.WaveEventClass)
        ' Unlike AddAudioEvent, this keeps the event's existing ID and fade values and appends it
        ' as given.
        Dim Chn As Project.AudioChannel = Project.AudioChannel(ChannelID)
        Chn.AudioEngineEvents.AddEvent(wEvent)
    End Sub

    ''' <summary>
    ''' FadeLength is in beats. The new fade-in takes priority: if fade-in plus fade-out would
    ''' exceed the clip's beat length, the fade-out is shortened (never below 0). The fade-in is
    ''' then clamped to [0, Length]. For example, a 4-beat clip with a 3-beat fade-out that gets a
    ''' 2-beat fade-in ends with both fades at 2.
    ''' </summary>
    Public Sub SetFadeIn(ByVal EventID As Int64, ByVal FadeLength As Double, Optional ByVal ChannelID As Int64 = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID, True)

        If ev Is Nothing Then Exit Sub

        Dim Length As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0) - ev.BeatPos

        ev.FadeIN_LengthBeats = FadeLength

        If ev.FadeOUT_LengthBeats + ev.FadeIN_LengthBeats > Length Then
            ev.FadeOUT_LengthBeats = Length - ev.FadeIN_LengthBeats
            If ev.FadeOUT_LengthBeats < 0 Then ev.FadeOUT_LengthBeats = 0
        End If

        ev.FadeIN_LengthBeats = Util.FixBound(ev.FadeIN_LengthBeats, 0, Length)
    End Sub

    Public Sub SetFadeInMS(ByVal EventID As Int64, ByVal FadeInLengthMS As Double, Optional ByRef ChannelID As Int64 = 0)
        ' Looks the event up and hands it to the event-based overload. Nothing happens if the ID
        ' is not found.
        SetFadeInMS(Project.Util.FindEvent(EventID, ChannelID, True), FadeInLengthMS)
    End Sub

    ''' <summary>
    ''' Converts a millisecond fade-in to beats along the clock rather than by a fixed ratio. The
    ''' clip start is turned into milliseconds, the fade is added, and that time is turned back into
    ''' a beat, from which the start beat is subtracted. For example, if the clock puts beat 8 at
    ''' 4000 ms and 4250 ms at beat 8.5, a 250 ms fade becomes 0.5 beats.
    ''' </summary>
    Public Sub SetFadeInMS(ByVal ev As AudioEngine.WaveEventClass, ByVal FadeInLengthMS As Double)
        If ev Is Nothing Then Exit Sub
        Dim ObjectBeatLength As Double = ev.LengthMS
        Dim SRate As Integer = 0

        Dim EvStart As Double = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(ev.BeatPos, SRate) / AudioEngine.AE.SampleRate * 1000
        Dim EvEnd As Double = EvStart + ObjectBeatLength

        ' A fade longer than the clip is capped 1 ms short of the clip's full length in
        ' milliseconds.
        If FadeInLengthMS > ObjectBeatLength Then
            FadeInLengthMS = ObjectBeatLength - 1
        End If

        Dim FadeInLength As Double = Project.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(((FadeInLengthMS + EvStart) / 1000) * AudioEngine.AE.SampleRate, SRate)
        FadeInLength -= ev.BeatPos

        Dim ev_end = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)
        Dim Length As Double = ev_end - ev.BeatPos

        ' Shortening the fade-out here lets the new fade-in keep its full length. Leftovers below
        ' 0.001 beats are zeroed so rounding does not leave a tiny fade-out.
        If ev.FadeOUT_LengthBeats + FadeInLength > Length Then 'Fade out + fade in lengths cannot go beyond the original event length
            ev.FadeOUT_LengthBeats = Length - FadeInLength
            If ev.FadeOUT_LengthBeats < 0.001 Then ev.FadeOUT_LengthBeats = 0
        End If

        ev.FadeIN_LengthBeats = FadeInLength
    End Sub

    Public Sub SetFadeOutMS(ByVal EventID As Int64, ByVal FadeOutLengthMS As Double, Optional ByRef ChannelID As Int64 = 0)
        SetFadeOutMS(Project.Util.FindEvent(EventID, ChannelID, True), FadeOutLengthMS)
    End Sub

    ''' <summary>
    ''' Mirror of SetFadeInMS, measured back from the clip end. The end time in milliseconds minus
    ''' the fade is converted to a beat, and the fade length in beats is the end beat minus that
    ''' beat. The fade-in is shortened if the two fades would overlap.
    ''' </summary>
    Public Sub SetFadeOutMS(ByVal ev As AudioEngine.WaveEventClass, ByVal FadeOutLengthMS As Double)
        If ev Is Nothing Then Exit Sub
        Dim ObjectBeatLength As Double = ev.LengthMS
        Dim SRate As Integer = 0

        Dim ev_end = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

        Dim EvStart As Double = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(ev.BeatPos, SRate) / AudioEngine.AE.SampleRate * 1000
        Dim EvEnd As Double = EvStart + ObjectBeatLength

        If FadeOutLengthMS > ObjectBeatLength Then
            FadeOutLengthMS = ObjectBeatLength - 1
        End If

        Dim FadeOutLength As Double = Project.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(((EvEnd - FadeOutLengthMS) / 1000) * AudioEngine.AE.SampleRate, SRate)
        FadeOutLength = ev_end - FadeOutLength
        Dim Length As Double = ev_end - ev.BeatPos

        ' Here the fade-in gives way so the new fade-out keeps its full length. Leftovers below
        ' 0.001 beats are zeroed.
        If ev.FadeIN_LengthBeats + FadeOutLength > Length Then 'Fade out + fade in lengths cannot go beyond the original event length
            ev.FadeIN_LengthBeats = Length - FadeOutLength
            If ev.FadeIN_LengthBeats < 0.001 Then ev.FadeIN_LengthBeats = 0
        End If

        ev.FadeOUT_LengthBeats = FadeOutLength
    End Sub

    Public Sub SetEventGain(ByVal EventID As Int64, ByVal Gain As Double, Optional ByVal ChannelID As Int64 = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID, False)

        If ev Is Nothing Then Exit Sub

        ' Gain is clamped to the range -12 to 6. For example, a request of 8 is stored as 6, and
        ' -20 as -12.
        ev.Gain = Util.FixBound(Gain, -12, 6)
    End Sub

    ''' <summary>
    ''' Sets the fade-in so it ends at the cursor, but only when the cursor is inside the clip (ends
    ''' included). Returns whether a fade was applied. For example, a clip from beat 4 to 8 with the
    ''' cursor at 5.5 gets a 1.5-beat fade-in.
    ''' </summary>
    Public Function SetFadeIn_ByCursorPos(ByVal EventID As Int64, ByVal CursorPos As Double, Optional ByVal ChannelID As Int64 = 0) As Boolean
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID, False)

        If ev Is Nothing Then Return False
        Dim Length As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock) - ev.BeatPos

        If CursorPos >= ev.BeatPos And CursorPos <= ev.BeatPos + Length Then
            SetFadeIn(EventID, CursorPos - ev.BeatPos, ChannelID)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The fade-out starts at the cursor, so its length is the distance from the cursor to the clip
    ''' end. For a clip from beat 4 to 8 with the cursor at 5.5, that is 2.5 beats. Returns False
    ''' when the cursor is outside the clip.
    ''' </summary>
    Public Function SetFadeOut_ByCursorPos(ByVal EventID As Int64, ByVal CursorPos As Double, Optional ByVal ChannelID As Int64 = 0) As Boolean
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID, False)

        If ev Is Nothing Then Return False
        Dim Length As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock) - ev.BeatPos

        If CursorPos >= ev.BeatPos And CursorPos <= ev.BeatPos + Length Then
            SetFadeOut(EventID, Length - (CursorPos - ev.BeatPos), ChannelID)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mirror of SetFadeIn. The new fade-out (in beats) wins, the fade-in is trimmed to fit the
    ''' clip length, and the fade-out is then clamped to [0, Length].
    ''' </summary>
    Public Sub SetFadeOut(ByVal EventID As Int64, ByVal FadeLength As Double, Optional ByVal ChannelID As Int64 = 0)
        Dim ev As AudioEngine.WaveEventClass = Project.Util.FindEvent(EventID, ChannelID, True)

        If ev Is Nothing Then Exit Sub

        Dim Length As Double = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock) - ev.BeatPos

        ev.FadeOUT_LengthBeats = FadeLength

        If ev.FadeOUT_LengthBeats + ev.FadeIN_LengthBeats > Length Then
            ev.FadeIN_LengthBeats = Length - ev.FadeOUT_LengthBeats
            If ev.FadeIN_LengthBeats < 0 Then ev.FadeIN_LengthBeats = 0
        End If

        ev.FadeOUT_LengthBeats = Util.FixBound(ev.FadeOUT_LengthBeats, 0, Length)
    End Sub

    '************************************************************
    '******************     MIDI EVENTS      ********************
    '************************************************************

    Public Sub AddMidiEvent(ByVal ChannelID As Int64, ByVal wEvent As AudioEngine.MidiEvent)
        ' The MIDI event gets a fresh ID and is appended directly to the channel's MidiEvents
        ' list.
        Dim Chn As Project.MidiChannel = Project.MidiChannel(ChannelID)

        wEvent.ID = Project.IDCounter

        Chn.AudioEngineEvents.MidiEvents.Add(wEvent)
    End Sub

    ''' <summary>
    ''' Clears the beat range on a channel. Events wholly inside are removed, events overlapping one
    ''' edge are trimmed back to that edge, and an event spanning the whole range is split at the
    ''' start. On the rescan, the right-hand piece of that split is trimmed to begin at EndBeatN.
    ''' For example, a clip from 2 to 10 with range 4..6 becomes two clips, 2..4 and 6..10. Returns
    ''' whether anything changed.
    ''' </summary>
    Public Function Brush_RemoveEvents(ByVal ChannelID As Int64, ByVal StartBeatN As Double, ByVal EndBeatN As Double, ByVal Shuffle As Boolean) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)
        Dim Chn = Project.Channel(ChannelID)
        Dim AnyEventDeleted As Boolean = False


        If TypeOf Chn Is AudioChannel Then
            Dim ChnAudio As AudioChannel = Chn
            Dim DeletedEvents As New List(Of Int64)
' Every handled case jumps back here and restarts the scan, because removing or adding an event
' changes the list that the For Each is walking. DeletedEvents holds the IDs already dealt with,
' so a rescan skips them. Split originals are not recorded, so both halves are tested again.
L1:
            For Each Evnt As AudioEngine.WaveEventClass In ChnAudio.AudioEngineEvents.EventsList
                If Not DeletedEvents.Contains(Evnt.ID) Then
                    Dim EStart = Evnt.BeatPos
                    Dim EEnd = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                    If EStart >= StartBeatN And EEnd <= EndBeatN Then
                        RemoveEvent(Evnt.ID, ChnAudio.ID)
                        DeletedEvents.Add(Evnt.ID)
                        AnyEventDeleted = True
                        GoTo L1
                    ElseIf EStart < StartBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnAudio.ID)
                        AnyEventDeleted = True
                        GoTo L1
                    ElseIf EStart < StartBeatN And EEnd > StartBeatN Then
                        ' StartBeatN - EEnd is negative, so the clip is shortened to end exactly
                        ' at StartBeatN. Its fade-out is cleared because the original fade no
                        ' longer sits at the clip's end.
                        ResizeEventRight(Evnt.ID, StartBeatN - EEnd, ChnAudio.ID)
                        Evnt.FadeOUT_LengthBeats = 0
                        Evnt.FadeOUT_LengthMS = 0

                        DeletedEvents.Add(Evnt.ID)

                        AnyEventDeleted = True
                        GoTo L1
                    ElseIf EStart < EndBeatN And EEnd > EndBeatN Then
                        ' Moves the clip's start forward to EndBeatN while keeping its end. The
                        ' fade-in is cleared because the original start is gone.
                        ResizeEventLeft(Evnt.ID, EndBeatN - EStart, ChnAudio.ID)

                        Evnt.FadeIN_LengthBeats = 0
                        Evnt.FadeIN_LengthMS = 0

                        DeletedEvents.Add(Evnt.ID)

                        AnyEventDeleted = True
                        GoTo L1
                    End If
                End If
            Next

            If Shuffle = True Then
                ' Closes the gap. Events starting at or after StartBeatN move back by the range
                ' width, so for range 4..6 the trimmed piece at 6 moves to 4.
                ShuffleAudio(ChannelID, 0, StartBeatN, StartBeatN - EndBeatN)
            End If

        ElseIf TypeOf Chn Is MidiChannel Then
            Dim ChnMIDI As MidiChannel = Chn
            Dim DeletedEvents As New List(Of Int64)
L1A:
            ' The MIDI pass applies the same four cases to notes, using BeatN plus Length as the
            ' end. It does not change fades and does not shuffle.
            For Each Evnt As AudioEngine.MidiEvent In ChnMIDI.AudioEngineEvents.MidiEvents

                If Not DeletedEvents.Contains(Evnt.ID) Then
                    Dim ENote As Double = Evnt.BeatN
                    Dim EEnd As Double = Evnt.Length + ENote

                    If ENote >= StartBeatN And EEnd <= EndBeatN Then
                        RemoveEvent(Evnt.ID, ChnMIDI.ID)
                        DeletedEvents.Add(Evnt.ID)
                        AnyEventDeleted = True
                        GoTo L1A
                    ElseIf ENote < StartBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnMIDI.ID)
                        AnyEventDeleted = True
                        GoTo L1A
                    ElseIf ENote < StartBeatN And EEnd > StartBeatN Then
                        ResizeEventRight(Evnt.ID, StartBeatN - EEnd, ChnMIDI.ID)
                        DeletedEvents.Add(Evnt.ID)
                        AnyEventDeleted = True
                        GoTo L1A
                    ElseIf ENote < EndBeatN And EEnd > EndBeatN Then
                        ResizeEventLeft(Evnt.ID, EndBeatN - ENote, ChnMIDI.ID)
                        DeletedEvents.Add(Evnt.ID)
                        AnyEventDeleted = True
                        GoTo L1A
                    End If
                End If
            Next

        End If


        Return AnyEventDeleted
    End Function

    ''' <summary>
    ''' Splits audio clips at both range edges so the part inside the range becomes its own clip.
    ''' For example, a clip from 2 to 10 with range 4..6 is split at 4, and on the rescan its
    ''' right-hand piece is split at 6, giving 2..4, 4..6 and 6..10. Clips already wholly inside are
    ''' only marked. The return value is True only when a split happened.
    ''' </summary>
    Public Function Brush_SplitEvents(ByVal ChannelID As Int64, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)
        Dim Chn = Project.Channel(ChannelID)
        Dim AnyEventSplit As Boolean = False

        If TypeOf Chn Is AudioChannel Then
            Dim ChnAudio As AudioChannel = Chn
            Dim SplitEvents As New List(Of Int64)
L1:
            For Each Evnt As AudioEngine.WaveEventClass In ChnAudio.AudioEngineEvents.EventsList

                If Not SplitEvents.Contains(Evnt.ID) Then
                    Dim EStart = Evnt.BeatPos
                    Dim EEnd = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                    ' A clip already inside the range needs no split. Marking it stops later
                    ' rescans from looking at it again.
                    If EStart >= StartBeatN And EEnd <= EndBeatN Then
                        SplitEvents.Add(Evnt.ID)
                    ElseIf EStart < StartBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                        GoTo L1
                    ElseIf EStart < StartBeatN And EEnd > StartBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                        GoTo L1
                    ElseIf EStart < EndBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, EndBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                        GoTo L1
                    End If
                End If
            Next

        End If

        Return AnyEventSplit
    End Function

    ''' <summary>
    ''' Toggles mute on the part of each audio clip that lies in the range. Clips crossing an edge
    ''' are split first, and the inside piece is toggled either on the rescan or directly in the
    ''' right-edge case. For example, a clip from 2 to 10 with range 4..6 leaves 4..6 toggled and
    ''' 2..4 and 6..10 unchanged. Mute is inverted, not set, so muted clips in the range become
    ''' unmuted.
    ''' </summary>
    Public Function Brush_MuteEvents(ByVal ChannelID As Int64, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)
        Dim Chn = Project.Channel(ChannelID)
        Dim AnyEventSplit As Boolean = False

        If TypeOf Chn Is AudioChannel Then
            Dim ChnAudio As AudioChannel = Chn
            Dim SplitEvents As New List(Of Int64)
L1:
            For Each Evnt As AudioEngine.WaveEventClass In ChnAudio.AudioEngineEvents.EventsList
                If Not SplitEvents.Contains(Evnt.ID) Then
                    Dim EStart = Evnt.BeatPos
                    Dim EEnd = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                    If EStart >= StartBeatN And EEnd <= EndBeatN Then
                        Evnt.Muted = Not Evnt.Muted
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                    ElseIf EStart < StartBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                        GoTo L1
                    ElseIf EStart < StartBeatN And EEnd > StartBeatN Then
                        SplitEvent(Evnt.ID, StartBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        AnyEventSplit = True
                        GoTo L1
                    ElseIf EStart < EndBeatN And EEnd > EndBeatN Then
                        SplitEvent(Evnt.ID, EndBeatN, ChnAudio.ID)
                        SplitEvents.Add(Evnt.ID)
                        ' After the split at EndBeatN, Evnt is the left piece, which lies inside
                        ' the range, so it is the piece that gets toggled.
                        Evnt.Muted = Not Evnt.Muted
                        AnyEventSplit = True
                        GoTo L1
                    End If
                End If
            Next

        End If

        Return AnyEventSplit
    End Function

    ''' <summary>
    ''' Applies Gain as an offset to each affected clip's recorded initial gain, taken from
    ''' ClipsInitialGain, not to its current gain. ToleranceBeats widens the inside test so clip
    ''' edges near a range boundary count as inside instead of being split off. Clips are classified
    ''' in a first pass and split in a second, because splitting adds events to the list being
    ''' walked.
    ''' </summary>
    Public Function Brush_SetEventsGain(ByVal ChannelID As Int64, ByVal StartBeatN As Double, ByVal EndBeatN As Double, ToleranceBeats As Double, ByVal Gain As Double, ByVal ClipsInitialGain As List(Of SelectedClipsGain)) As Boolean
        If StartBeatN > EndBeatN Then Util.Swap(StartBeatN, EndBeatN)
        Dim Chn = Project.Channel(ChannelID)
        Dim AnyEventGainChanged As Boolean = False

        If TypeOf Chn Is AudioChannel Then
            Dim ChnAudio As AudioChannel = Chn
            Dim GainChangedEvents As New List(Of Int64)
            Dim SplitEvents_Center As New List(Of Util.IDwithTag)

            For Each Evnt As AudioEngine.WaveEventClass In ChnAudio.AudioEngineEvents.EventsList
                Dim EventStartBeat = Evnt.BeatPos
                Dim EventEndBeat = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                If EventStartBeat >= StartBeatN - ToleranceBeats And EventEndBeat <= EndBeatN + ToleranceBeats Then
                    GainChangedEvents.Add(Evnt.ID)
                    AnyEventGainChanged = True
                ElseIf EventStartBeat < StartBeatN And EventEndBeat > EndBeatN Then
                    ' "center" marks a clip that starts before the range and ends after it.
                    ' "right" marks a clip whose right-hand part lies in the range. "left" marks a
                    ' clip whose left-hand part lies in the range.
                    SplitEvents_Center.Add(New Util.IDwithTag(Evnt.ID, "center"))
                    AnyEventGainChanged = True
                ElseIf EventStartBeat < StartBeatN And EventEndBeat > StartBeatN + ToleranceBeats Then
                    SplitEvents_Center.Add(New Util.IDwithTag(Evnt.ID, "right"))
                    AnyEventGainChanged = True
                ElseIf EventStartBeat < EndBeatN - ToleranceBeats And EventEndBeat > EndBeatN Then
                    SplitEvents_Center.Add(New Util.IDwithTag(Evnt.ID, "left"))
                    AnyEventGainChanged = True
                End If
            Next

            For Each Item In GainChangedEvents
                Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, Item)

                ' The new gain is initial plus Gain, so the result depends only on the recorded
                ' starting value, not on earlier calls.
                SetEventGain(Item, InitialGain + Gain, ChannelID)
            Next

            For Each item As Util.IDwithTag In SplitEvents_Center
                Select Case item.Tag
                    Case "center"
                        Dim ev As AudioEngine.WaveEventClass = ChnAudio.AudioEngineEvents.GetEvent(item.ID)
                        Dim start_beat = ev.BeatPos
                        Dim end_beat = ev.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

                        ' If the clip's start is within tolerance of StartBeatN, a single split at
                        ' EndBeatN is enough. The left piece keeps the original ID and gets the
                        ' gain.
                        If start_beat + ToleranceBeats >= StartBeatN Then
                            Dim NewID As Int64
                            SplitEvent(item.ID, EndBeatN, ChannelID, NewID)
                            Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, item.ID, ChannelID)
                            ClipsInitialGain.Add(New SelectedClipsGain(NewID, ChannelID, InitialGain))
                            SetEventGain(item.ID, InitialGain + Gain, ChannelID)
                        ElseIf end_beat - ToleranceBeats <= EndBeatN Then
                            Dim NewID As Int64
                            SplitEvent(item.ID, StartBeatN, ChannelID, NewID)
                            Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, item.ID, ChannelID)
                            ClipsInitialGain.Add(New SelectedClipsGain(NewID, ChannelID, InitialGain))
                            SetEventGain(NewID, InitialGain + Gain, ChannelID)
                        Else
                            Dim NewID As Int64
                            ' Otherwise the clip is split at StartBeatN, then the new piece is
                            ' split again at EndBeatN. NewID then covers exactly the range and
                            ' gets the gain. The piece after EndBeatN keeps the gain it was given
                            ' by the clone.
                            If SplitEvent(item.ID, StartBeatN, ChannelID, NewID) Then
                                SplitEvent(NewID, EndBeatN, ChannelID)
                                Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, item.ID, ChannelID)
                                ClipsInitialGain.Add(New SelectedClipsGain(NewID, ChannelID, InitialGain))
                                SetEventGain(NewID, InitialGain + Gain, ChannelID)
                            End If
                        End If

                    Case "right"
                        Dim NewID As Int64
                        If SplitEvent(item.ID, StartBeatN, ChannelID, NewID) Then
                            Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, item.ID, ChannelID)
                            ' New pieces are added to ClipsInitialGain with the original's initial
                            ' gain, so later calls find a starting value for them.
                            ClipsInitialGain.Add(New SelectedClipsGain(NewID, ChannelID, InitialGain))
                            SetEventGain(NewID, InitialGain + Gain, ChannelID)
                        End If

                    Case "left"
                        Dim NewID As Int64
                        ' The split at EndBeatN leaves the original ID covering the part inside
                        ' the range, so that ID gets the gain.
                        If SplitEvent(item.ID, EndBeatN, ChannelID, NewID) Then
                            Dim InitialGain As Double = SelectedClipsGain.GetInitialGain(ClipsInitialGain, item.ID, ChannelID)
                            SetEventGain(item.ID, InitialGain + Gain, ChannelID)
                        End If
                End Select
            Next

        End If

        Return AnyEventGainChanged
    End Function

    ''' <summary>
    ''' The type of the found event decides which channel collection it is removed from. ChannelID
    ''' is passed on as given, default 0 included.
    ''' </summary>
    Public Sub RemoveEvent(ByVal EventID As Int64, Optional ByVal ChannelID As Int64 = 0)
        Dim ev As Object = Project.Util.FindEvent(EventID, ChannelID, False)

        If ev Is Nothing Then Exit Sub

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Project.AudioChannel(ChannelID).AudioEngineEvents.RemoveEvent(EventID)
        Else
            Project.MidiChannel(ChannelID).AudioEngineEvents.RemoveEvent(EventID)
        End If
    End Sub

    ''' <summary>
    ''' Splits ev1 in place at BeatN and returns the right-hand part in ev2, which is not added to
    ''' any channel here. It splits only when BeatN is more than ToleranceBeats inside both ends.
    ''' Otherwise it returns the default False and leaves ev2 untouched.
    ''' </summary>
    Public Function SplitEventManual(ByVal BeatN As Double, ByVal ev1 As AudioEngine.WaveEventClass, ByRef ev2 As AudioEngine.WaveEventClass, Optional ByVal ToleranceBeats As Double = 0.00000001) As Boolean
        Dim AE As AudioEngine.AE = Project.AudioEngineOBJ
        Dim EndBeat_ev1 = ev1.GetEndBeatN(AE.MidiClock)
        If BeatN - ev1.BeatPos > ToleranceBeats AndAlso EndBeat_ev1 - BeatN > ToleranceBeats Then
            ev2 = ev1.Clone

            Dim ev1end As Double = ev1.EndSampleMS
            Dim ev1startSample As Long = AE.MidiClock.GetSample_From_BeatN(ev1.BeatPos)
            Dim SplitEndStart As Long = AE.MidiClock.GetSample_From_BeatN(BeatN)

            ' The source window is cut in samples. ev1 ends one sample before the split and ev2
            ' starts at the split. For example, at 48000 Hz with StartSampleMS 1000 and the split
            ' 48000 samples in, ev1 ends at about 1999.98 ms and ev2 starts at 2000 ms.
            ev1.EndSampleMS = ((SplitEndStart - ev1startSample - 1) / AE.MidiClock.SampleRate) * 1000 + ev1.StartSampleMS
            ev1.FadeOUT_LengthMS = 0

            ev2.ID = Project.IDCounter
            ev2.BeatPos = BeatN
            ev2.StartSampleMS = ((SplitEndStart - ev1startSample) / AE.MidiClock.SampleRate) * 1000 + ev1.StartSampleMS
            ev2.EndSampleMS = ev1end
            ev2.FadeIN_LengthMS = 0
            ev2.FadeIN_LengthBeats = 0

            ' ev2 takes over the original fade-out, capped to its own length, and gets no fade-in.
            ' ev1 loses its fade-out, and its fade-in is capped to its new length.
            ev2.FadeOUT_LengthBeats = ev1.FadeOUT_LengthBeats
            If ev2.FadeOUT_LengthBeats > EndBeat_ev1 - BeatN Then ev2.FadeOUT_LengthBeats = EndBeat_ev1 - BeatN

            ev1.FadeOUT_LengthBeats = 0

            If BeatN - ev1.BeatPos < ev1.FadeIN_LengthBeats Then ev1.FadeIN_LengthBeats = BeatN - ev1.BeatPos

            ' Each effect on the new piece is replaced by the object returned from
            ' Manager.CloneVST, loaded, initialised, and then given the source effect's saved program.
            ' If cloning fails, the original effect stays at that index.
            ReAssignClonedClipVSTs(ev2)

            Return True
        End If
    End Function

    ''' <summary>
    ''' Replaces the effect list of the event it is given, index by index. An effect that cannot be
    ''' cloned or loaded is left in place and its object ID is collected.
    ''' </summary>
    Sub ReAssignClonedClipVSTs(ByVal ev As AudioEngine.WaveEventClass)
        Dim src_fx = ev.FXSettings
        Dim VSTs_fail As New List(Of Int64)(10)

        For index As Int32 = 0 To src_fx.FXCount - 1
            Dim src_vst = src_fx.FXList(index)
            Dim dest_vst = Manager.CloneVST(src_vst, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)

            ' The copy is loaded from the source's path, as every place that recreates an effect does.
            If dest_vst IsNot Nothing AndAlso VSTUtil.LoadVstEX(dest_vst, src_vst.Info.dllPath, Project.GetHashCode) Then
                dest_vst.DisplayName = src_vst.DisplayName : dest_vst.workMode = src_vst.workMode : dest_vst.Bypass = src_vst.Bypass
                src_fx.ReplaceFX_at_Index(index, dest_vst)

                ' Each replacement is initialised with the engine's buffer size and sample rate.
                ' The program is loaded only after that, and only if saving it from the source
                ' effect succeeded.
                dest_vst.Init(0, AudioEngine.AE.ASIO_BufferSize, AudioEngine.AE.SampleRate, False)
                Dim prog_array As Byte()
                Dim prog_load_result As Boolean = src_vst.Program_SaveToArray(prog_array)

                If prog_load_result Then dest_vst.Program_LoadFromArray(prog_array)

            Else
                VSTs_fail.Add(CType(src_vst, AudioEngine.DataFlow_ParentClass).ObjectID)
            End If
        Next

        ' The change flag is raised after the loop even when nothing was replaced.
        src_fx.ChangeFXPathOrderFLAG = True
    End Sub

    ''' <summary>
    ''' Splits an audio clip or a MIDI note at BeatN and puts the new right-hand event's ID in
    ''' NewEventID. Returns False when the event is not found or the split point is not strictly
    ''' inside it.
    ''' </summary>
    Public Function SplitEvent(ByVal EventID As Int64, ByVal BeatN As Double, Optional ByVal ChannelID As Int64 = 0, Optional ByRef NewEventID As Int64 = Nothing) As Boolean
        Dim ev As Object = Project.Util.FindEvent(EventID, ChannelID, False)

        If ev Is Nothing Then Return False

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim ev1 As AudioEngine.WaveEventClass
            If SplitEventManual(BeatN, ev, ev1) Then
                NewEventID = ev1.ID
                ' SplitEventManual does not add the right-hand piece to any channel, so it is
                ' added here.
                Project.AudioChannel(ChannelID).AudioEngineEvents.AddEvent(ev1)
                Return True
            End If
            Return False
        Else
            Dim ev1 As AudioEngine.MidiEvent = ev
            ' Worked example for a note at beat 2 with length 6, split at 5. The original becomes
            ' length 3, and the clone starts at 5 with length 2 + 6 - 5 = 3.
            If ev1.BeatN < BeatN And ev1.EndBeatN > BeatN Then
                Dim ev2 As AudioEngine.MidiEvent = ev1.Clone()
                Dim Length As Double = ev1.Length
                ev1.Length = BeatN - ev1.BeatN

                ev2.ID = Project.IDCounter
                NewEventID = ev2.ID
                ev2.BeatN = BeatN
                ev2.Length = ev1.BeatN + Length - BeatN
                Project.MidiChannel(ChannelID).AudioEngineEvents.MidiEvents.Add(ev2)

                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies the selected clips of every audio channel by DifBeats beats and DifTrackI channels
    ''' down the channel order. Target indices are clamped to the channel range, so copies past the
    ''' first or last channel land on that channel. For example, with three channels and DifTrackI =
    ''' 2, every copy lands on the last channel.
    ''' </summary>
    Public Sub DragCopySelectedEvents(ByVal DifBeats As Double, ByVal DifTrackI As Int32)
        Dim ChnAudio As New List(Of AudioChannel)
        Dim ChnMidi As New List(Of MidiChannel)
        For Each ChnID In Project.ChannelsOrder
            Dim Chn = Project.Channel(ChnID)
            If TypeOf Chn Is AudioChannel Then
                ChnAudio.Add(Chn)
            ElseIf TypeOf Chn Is MidiChannel Then
                ChnMidi.Add(Chn)
            End If
        Next

        Dim IndexMaxA As Int32 = ChnAudio.Count - 1
        Dim IndexMaxM As Int32 = ChnMidi.Count - 1

        For n As Int32 = 0 To IndexMaxA
            ' Copies moving down start from the last channel, so no copy is copied again.
            Dim IndexSrc As Int32 = If(DifTrackI > 0, IndexMaxA - n, n)
            Dim IndexDest As Int32 = Util.FixBound(IndexSrc + DifTrackI, 0, IndexMaxA)

            Dim SrcChn = ChnAudio(IndexSrc)
            Dim DestChn = ChnAudio(IndexDest)

            CopySelectedAudioEvents(SrcChn, DestChn, DifBeats)
        Next

        ' Reached after the audio copies are done. It raises an exception whenever the project has
        ' two or more MIDI channels.
        If IndexMaxM > 0 Then Throw New Exception("TODO: DragCopySelectedEvents, implement MIDI")

    End Sub

    ''' <summary>
    ''' Clones are collected first and added afterwards in one locked AddRange. Because of this the
    ''' source list is never changed while it is being walked, even when the source and destination
    ''' are the same channel.
    ''' </summary>
    Private Sub CopySelectedAudioEvents(ByVal srcChn As AudioChannel, ByVal destChn As AudioChannel, ByVal offsetBeatsN As Double)
        Dim ClonedEventsList As New List(Of AudioEngine.WaveEventClass)

        For Each Evnt In srcChn.AudioEngineEvents.EventsList
            If Evnt.Selected = True Then
                Dim CloneEvnt As AudioEngine.WaveEventClass = Evnt.Clone
                ' Each copy gets a new ID and is shifted by the offset. Copies that would land
                ' before beat 0 are placed at 0.
                CloneEvnt.ID = Project.IDCounter
                CloneEvnt.BeatPos += offsetBeatsN
                If CloneEvnt.BeatPos < 0 Then CloneEvnt.BeatPos = 0
                ClonedEventsList.Add(CloneEvnt)
            End If
        Next

        With destChn.AudioEngineEvents
            .LockEventList()
            .EventsList.AddRange(ClonedEventsList)
            .UnLockEventList()
        End With

    End Sub

    ''' <summary>
    ''' Closes gaps in list order. Each selected clip is moved to the end of the event just before
    ''' it in the list, or to beat 0 if it is first. The end is read after the move, so consecutive
    ''' selected clips pack together. For example, unselected A at 0..2 and selected B at 5..8 and C
    ''' at 9..10 become B at 2..5 and C at 5..6. The list is locked on the first real move.
    ''' </summary>
    Public Function Move_SelectedClips_Left(ByVal ChannelID As Int64) As Boolean
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        Dim PrevEvEndBeat As Double = 0
        Dim AnyEventMoved As Boolean = False
        Dim LockFLAG As Boolean = False

        For Each Evnt In Chn.AudioEngineEvents.EventsList
            If Evnt.Selected = True Then
                If Evnt.BeatPos <> PrevEvEndBeat Then
                    pvLockAudioChannel(Chn, LockFLAG)
                    AnyEventMoved = True
                    Evnt.BeatPos = PrevEvEndBeat
                End If
            End If
            PrevEvEndBeat = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)
        Next

        pvUnlockAudioChannel(Chn, LockFLAG)

        Return AnyEventMoved
    End Function

    ''' <summary>
    ''' Walks the list backwards. Each selected clip is shifted so that its end meets the start of
    ''' the event after it. The last event has nothing after it, marked by -1, and is never moved.
    ''' For example, with C at 10 and selected B at 3..5, B moves to 8..10.
    ''' </summary>
    Public Function Move_SelectedClips_Right(ByVal ChannelID As Int64) As Boolean
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        Dim NextEvStarBeat As Double = -1
        Dim AnyEventMoved As Boolean = False
        Dim LockFLAG As Boolean = False

        Dim EvList = Chn.AudioEngineEvents.EventsList
        For index = EvList.Count - 1 To 0 Step -1
            Dim Evnt = EvList(index)
            If Evnt.Selected And NextEvStarBeat <> -1 Then
                Dim EEndBeat = Evnt.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)
                If EEndBeat <> NextEvStarBeat Then
                    pvLockAudioChannel(Chn, LockFLAG)
                    AnyEventMoved = True
                    Evnt.BeatPos += NextEvStarBeat - EEndBeat
                End If
            End If
            NextEvStarBeat = Evnt.BeatPos
        Next

        pvUnlockAudioChannel(Chn, LockFLAG)

        Return AnyEventMoved
    End Function

    ''' <summary>
    ''' The ByRef flag makes sure the list is locked at most once per operation, however many events
    ''' change.
    ''' </summary>
    Private Sub pvLockAudioChannel(ByVal Chn As Project.AudioChannel, ByRef LockCheckVar As Boolean)
        If LockCheckVar = False Then
            Chn.AudioEngineEvents.LockEventList()
            LockCheckVar = True
        End If
    End Sub

    ''' <summary>
    ''' Unlocks only if this operation took the lock, so a method whose pass moved nothing does not
    ''' unlock.
    ''' </summary>
    Private Sub pvUnlockAudioChannel(ByVal Chn As Project.AudioChannel, ByRef LockCheckVar As Boolean)
        If LockCheckVar = True Then
            Chn.AudioEngineEvents.UnLockEventList()
            LockCheckVar = False
        End If
    End Sub

    ''' <summary>
    ''' Shifts one event by DifBeats, clamped at beat 0. With Shuffle, every other event starting at
    ''' or after the event's old position is shifted by the same amount first. For MIDI, Shuffle
    ''' leads to ShuffleMidi, which throws.
    ''' </summary>
    Public Sub MoveEvent(ByVal EventID As Int64, ByVal DifBeats As Double, Optional ByVal ChannelID As Int64 = -1, Optional ByVal Shuffle As Boolean = False)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID

        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID, False)

        If ev Is Nothing Then Exit Sub

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim ev2 As AudioEngine.WaveEventClass = ev

            If Shuffle Then ShuffleAudio(MoveEvent_PrevChannelID, EventID, ev2.BeatPos, DifBeats)
            ev2.BeatPos += DifBeats

            If ev2.BeatPos < 0 Then ev2.BeatPos = 0
        Else
            Dim ev2 As AudioEngine.MidiEvent = ev

            If Shuffle Then ShuffleMidi(MoveEvent_PrevChannelID, EventID, ev2.BeatN, DifBeats)
            ev2.BeatN += DifBeats

            If ev2.BeatN < 0 Then ev2.BeatN = 0
        End If
    End Sub

    ''' <summary>
    ''' Adds AddBeatN to every event starting at or after StartBeatN, except SkipEventID, and clamps
    ''' results at 0. No lock is taken here.
    ''' </summary>
    Public Sub ShuffleAudio(ByVal ChannelID As Int64, ByVal SkipEventID As Int64, ByVal StartBeatN As Double, ByVal AddBeatN As Double)
        Dim Chn As Project.AudioChannel = Project.AudioChannel(ChannelID)

        With Chn.AudioEngineEvents
            For Each ev In .EventsList
                If ev.ID <> SkipEventID Then
                    If ev.BeatPos >= StartBeatN Then
                        ev.BeatPos += AddBeatN
                        If ev.BeatPos < 0 Then ev.BeatPos = 0
                    End If
                End If
            Next
        End With

    End Sub

    Public Sub ShuffleMidi(ByVal ChannelID As Int64, ByVal SkipEventID As Int64, ByVal StartBeatN As Double, ByVal AddBeatN As Double)
        ' Any call raises an exception.
        Throw New Exception("ShuffleMidi not implemented")
    End Sub

    ''' <summary>
    ''' Adds a shifted copy of the event to the same channel. Copies go through AddAudioEvent or
    ''' AddMidiEvent, so they get new IDs. A MIDI copy that would start before beat 0 raises an
    ''' exception instead of being added.
    ''' </summary>
    Public Sub MoveEventCopy(ByVal EventID As Int64, ByVal DifBeats As Double, Optional ByVal ChannelID As Int64 = -1)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID, False)
        If ev Is Nothing Then Exit Sub

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim ev2 As AudioEngine.WaveEventClass = CType(ev, AudioEngine.WaveEventClass).Clone()

            ev2.BeatPos += DifBeats
            If ev2.BeatPos < 0 Then ev2.BeatPos = 0

            AddAudioEvent(MoveEvent_PrevChannelID, ev2)
        Else
            Dim ev2 As AudioEngine.MidiEvent = CType(ev, AudioEngine.MidiEvent).Clone()
            ev2.BeatN += DifBeats
            If ev2.BeatN < 0 Then
                ev2.BeatN = 0
                Throw New Exception("MoveEventCopy: Midi not supported")
            End If
            AddMidiEvent(MoveEvent_PrevChannelID, ev2)

        End If
    End Sub

    ''' <summary>
    ''' Changes the clip's beat length by DifBeats while keeping its start, never going below 0.03
    ''' beats. The fades are refitted to the new length. The source end (EndSampleMS) is then
    ''' recomputed from the sample span between the start and the new end beat, so the new length
    ''' follows the clock. For example, at 48000 Hz a span of 96000 samples gives StartSampleMS +
    ''' 2000. With Shuffle, later events shift by the change in end beat.
    ''' </summary>
    Public Sub ResizeEventRight(ByVal EventID As Int64, ByVal DifBeats As Double, Optional ByVal ChannelID As Int64 = -1, Optional ByVal Shuffle As Boolean = False)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID, False)

        If ev Is Nothing Then Exit Sub

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim ev2 As AudioEngine.WaveEventClass = ev
            Dim EndBeatN As Double = ev2.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)
            Dim PrevEndBeatN As Double = EndBeatN
            Dim LengthBeats As Double = EndBeatN - ev2.BeatPos + DifBeats
            If LengthBeats < 0.03 Then LengthBeats = 0.03

            EndBeatN = ev2.BeatPos + LengthBeats
            ' The fade-out gives way first, then the fade-in is capped to the whole length.
            If ev2.FadeIN_LengthBeats > LengthBeats - ev2.FadeOUT_LengthBeats Then
                ev.FadeOUT_LengthBeats = LengthBeats - ev2.FadeIN_LengthBeats
                If ev.FadeOUT_LengthBeats <= 0 Then ev.FadeOUT_LengthBeats = 0
            End If
            If ev2.FadeIN_LengthBeats > LengthBeats Then ev2.FadeIN_LengthBeats = LengthBeats

            Dim SR As Integer = 0
            Dim ev2StartSample As Int64 = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(ev2.BeatPos, SR)
            Dim ev2EndSample As Int64 = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(EndBeatN, SR)

            ev2.EndSampleMS = ev2.StartSampleMS + ((ev2EndSample - ev2StartSample) / AudioEngine.AE.SampleRate) * 1000


            If Shuffle Then ShuffleAudio(MoveEvent_PrevChannelID, EventID, PrevEndBeatN, EndBeatN - PrevEndBeatN)

        Else
            Dim ev2 As AudioEngine.MidiEvent = ev
            ev2.Length += DifBeats
            If ev2.Length < 0.03 Then ev2.Length = 0.03

            If Shuffle Then Throw New Exception("ResizeEventRight, implement midi shuffle")
        End If
    End Sub

    ''' <summary>
    ''' Moves the clip's start by DifBeats while keeping its end. Positive values trim the head and
    ''' negative values reveal earlier source audio. The start is clamped at beat 0 and kept at
    ''' least 0.03 beats before the end. FirstBeatN holds the clip's current end beat.
    ''' </summary>
    Public Sub ResizeEventLeft(ByVal EventID As Int64, ByVal DifBeats As Double, Optional ByVal ChannelID As Int64 = -1, Optional ByVal Shuffle As Boolean = False)
        If ChannelID <> -1 Then MoveEvent_PrevChannelID = ChannelID
        Dim ev As Object = Project.Util.FindEvent(EventID, MoveEvent_PrevChannelID, False)

        If ev Is Nothing Then Exit Sub

        If TypeOf ev Is AudioEngine.WaveEventClass Then
            Dim ev2 As AudioEngine.WaveEventClass = ev
            Dim align_MidiPos = Project.AudioEngineOBJ.MidiClock

            Dim DestBeatPos As Double = ev.BeatPos + DifBeats
            Dim FirstBeatN As Double = ev.GetEndBeatN(align_MidiPos)
            Dim DifInBeats As Double = 0

            ' Clamping at 0 also resets DifBeats, so the sample difference below matches the
            ' clamped start.
            If DestBeatPos < 0 Then
                DifBeats = -ev.BeatPos
                DestBeatPos = 0
            End If


            Dim EvBeatStartSample As Int64 = align_MidiPos.GetSample_From_BeatN(ev.BeatPos)
            Dim DestBeatSample As Int64 = align_MidiPos.GetSample_From_BeatN(ev.BeatPos + DifBeats)
            ' DifInBeats holds a sample difference divided by the sample rate, which is seconds,
            ' so it is multiplied by 1000 to get milliseconds. For example, moving the start 24000
            ' samples later at 48000 Hz gives -0.5, and StartSampleMS grows by 500.
            DifInBeats = (EvBeatStartSample - DestBeatSample) / align_MidiPos.SampleRate

            If FirstBeatN - DestBeatPos < 0.03 Then
                DestBeatPos = FirstBeatN - 0.03
                DifInBeats = (align_MidiPos.GetSample_From_BeatN(ev.BeatPos) - align_MidiPos.GetSample_From_BeatN(DestBeatPos)) / align_MidiPos.SampleRate
            End If

            ' With Shuffle the clip keeps its beat position and only its source window changes.
            ' Later events are then moved by the difference instead.
            If Shuffle = False Then ev2.BeatPos = DestBeatPos
            ev2.StartSampleMS -= DifInBeats * 1000


            Dim ev_LengthBeats = ev2.GetEndBeatN(Project.AudioEngineOBJ.MidiClock) - DestBeatPos
            ' The fades are refitted to the new length, the fade-in giving way first.
            If ev2.FadeIN_LengthBeats > ev_LengthBeats - ev2.FadeOUT_LengthBeats Then
                ev2.FadeIN_LengthBeats = ev_LengthBeats - ev2.FadeOUT_LengthBeats
                If ev2.FadeIN_LengthBeats < 0 Then ev2.FadeIN_LengthBeats = 0
            End If
            If ev2.FadeOUT_LengthBeats > ev_LengthBeats Then ev2.FadeOUT_LengthBeats = ev_LengthBeats

            If Shuffle Then ShuffleAudio(MoveEvent_PrevChannelID, EventID, ev.BeatPos, ev.BeatPos - DestBeatPos)
        Else
            'MIDI...
            If Shuffle Then Throw New Exception("ResizeEventLeft: Implement Midi Shuffle")
            Dim ev2 As AudioEngine.MidiEvent = ev
            Dim LengthBeats As Double = ev2.Length - DifBeats
            Dim DestBeatPos As Double = ev2.BeatN + DifBeats

            ' A MIDI note moved past beat 0 starts at 0 and keeps its end. A note that would be
            ' shorter than 0.03 beats is instead placed 0.03 beats before its end. For example, a
            ' note at 2 with length 4 and DifBeats 3.99 becomes a note at 5.97 with length 0.03.
            If DestBeatPos < 0 Then
                DestBeatPos = 0
                LengthBeats = ev2.Length + ev2.BeatN
            Else
                If LengthBeats < 0.03 Then
                    DestBeatPos = ev2.Length + ev2.BeatN - 0.03
                    LengthBeats = 0.03
                End If
            End If

            ev2.Length = LengthBeats
            ev2.BeatN = DestBeatPos
        End If
    End Sub

    ''' <summary>
    ''' Gathers the selected clips from all audio channels and sorts them with the event type's
    ''' default ordering. For each clip, every later clip that starts before its end and ends after
    ''' it gets a fade-in as long as the overlap. The earlier clip's fade-out is set to the largest
    ''' such overlap. For example, clips at 0..8 and 6..12 get a 2-beat crossfade. Clips that end
    ''' inside the earlier clip are ignored.
    ''' </summary>
    Public Sub CrossfadeSelectedEvents()
        Dim SelectedEvents As New List(Of AudioEngine.WaveEventClass)
        For Each Chn As Project.AudioChannel In Project.AudioChannels
            For Each Evnt In Chn.AudioEngineEvents.EventsList
                If Evnt.Selected Then SelectedEvents.Add(Evnt)
            Next
        Next
        SelectedEvents.Sort()

        For index As Int32 = 0 To SelectedEvents.Count - 1
            Dim EndBeat As Double
            Dim FadeOutSet As Boolean = False
            Dim ev1 = SelectedEvents(index)
            EndBeat = ev1.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)

            For index2 As Int32 = index + 1 To SelectedEvents.Count - 1
                Dim ev2 As AudioEngine.WaveEventClass = SelectedEvents(index2)

                ' Leaves the inner loop at the first clip starting at or after ev1's end.
                If ev2.BeatPos >= EndBeat Then Exit For

                Dim StartOverlapBeat As Double
                Dim ev2EndBeatN As Double = ev2.GetEndBeatN(Project.AudioEngineOBJ.MidiClock)
                If ev2EndBeatN > EndBeat Then
                    StartOverlapBeat = EndBeat - ev2.BeatPos

                    If Not FadeOutSet Then
                        SetFadeOut(ev1.ID, StartOverlapBeat)
                        FadeOutSet = True
                    Else
                        If StartOverlapBeat > ev1.FadeOUT_LengthBeats Then
                            SetFadeOut(ev1.ID, StartOverlapBeat)
                        End If
                    End If

                    SetFadeIn(ev2.ID, StartOverlapBeat)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Sets the mute state of every selected clip and returns the IDs of the channels that changed.
    ''' On each channel the list is locked at its first selected clip. With AddUndo, a snapshot of
    ''' that channel's events is taken at the same point, before any mute change, and the undo entry
    ''' is added after all channels are done.
    ''' </summary>
    Public Function Mute_SelectedClips(ByVal Muted As Boolean, ByVal AddUndo As Boolean) As List(Of Int64)
        Dim US As UndoClass
        If AddUndo Then
            US = New UndoClass("change clip mute", 0, BriteRel.UndoStateTypeENUM.Events, UndoClass.InternalType.None)
        End If

        Dim ChannelList As New List(Of Int64)
        For Each Chn As Project.AudioChannel In Project.AudioChannels
            Dim locked As Boolean = False
            For Each ev In Chn.AudioEngineEvents.EventsList
                If ev.Selected Then
                    If locked = False Then
                        Chn.AudioEngineEvents.LockEventList()
                        locked = True
                        If AddUndo Then
                            Dim ev_state As New Project.UndoState.EventsCopy
                            ev_state.SaveState(Project, Chn.ID)
                            US.States.Add(ev_state)
                        End If
                    End If
                    ev.Muted = Muted
                End If
            Next
            If locked Then
                ChannelList.Add(Chn.ID)
                Chn.AudioEngineEvents.UnLockEventList()
            End If
        Next

        If AddUndo Then Project.Undo.AddUndo(US)

        Return ChannelList
    End Function

    ''' <summary>
    ''' Moves the effect at PrevPos to NewPos, where -1 means to the end, and raises the
    ''' order-changed flag. Equal positions return Nothing, which converts to False.
    ''' </summary>
    Public Function ClipFXMoveItem(ByVal Clip As AudioEngine.WaveEventClass, ByVal PrevPos As Int32, ByVal NewPos As Int32) As Boolean
        If PrevPos = NewPos Then Return Nothing

        Dim Settings_FX As AudioEngine.AudioClipFX_Settings = Clip.FXSettings
        Dim List_FX = Settings_FX.GetFXList()

        If NewPos <> -1 Then
            ' The effect is inserted before the old copy is removed, so the insert index is
            ' adjusted. Moving A from 0 to 2 in A,B,C,D inserts at 3, giving A,B,C,A,D, and
            ' removing index 0 leaves B,C,A,D. Moving backwards removes PrevPos + 1, because the
            ' insert shifted the old copy one place right.
            If NewPos > PrevPos Then
                List_FX.Insert(NewPos + 1, List_FX(PrevPos))
                List_FX.RemoveAt(PrevPos)
            Else
                List_FX.Insert(NewPos, List_FX(PrevPos))
                List_FX.RemoveAt(PrevPos + 1)
            End If
        Else
            List_FX.Add(List_FX(PrevPos))
            List_FX.RemoveAt(PrevPos)
        End If

        Settings_FX.ChangeFXPathOrderFLAG = True
        Return True
    End Function
End Class
