''' <summary>
''' Provides channel, event, timing and file-housekeeping helpers for one project, reading and
''' changing everything through the ProjectClass reference handed to the constructor. Time
''' conversions between beats and milliseconds go through sample positions from the audio engine's
''' MidiClock, so tempo is handled by the clock. Copy helpers duplicate effects, automation, sends
''' and audio events between channels and give the copies IDs read from Project.IDCounter. Event
''' lookups, selection queries and mute/solo updates walk Project.AudioChannels and
''' Project.MidiChannels. Cleanup deletes audio and snapshot files no audio event or the loaded
''' video uses. Video import hands parameters to an external tool through a temp file and reads its
''' results back from the same file.
''' </summary>
Public Class Project_Util
    ''' <summary>
    ''' Set once by the constructor; every member except the shared FindMidiEventInList dereferences
    ''' it, so an instance is only usable with a non-null project.
    ''' </summary>
    Private Project As ProjectClass

    Public Sub ClearChannelSelection()
        ' Project.Channels holds untyped objects, so each is tested by type; items that are
        ' neither AudioChannel nor MidiChannel are left alone.
        For Each wCh As Object In Project.Channels
            If TypeOf wCh Is AudioChannel Then
                CType(wCh, AudioChannel).Selected = False
            ElseIf TypeOf wCh Is MidiChannel Then
                CType(wCh, MidiChannel).Selected = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps the start beat to a sample position, adds the length converted to samples, maps that
    ''' end sample back to a beat, and returns the beat difference, so any tempo handling happens
    ''' inside the clock. Example at 48000 Hz: LengthMS 500 adds 24000 samples; if the clock maps
    ''' those 24000 samples to one beat, the result is 1.0.
    ''' </summary>
    Public Function ConvertMStoBeatN(ByVal StartBeatN As Double, ByVal LengthMS As Long) As Double
        Dim xStartDS As Long
        Dim CTR As Integer = 0
        xStartDS = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(StartBeatN, CTR)
        ' The product is a Double and is converted to Long on assignment, so the end position is a
        ' whole sample.
        Dim xEndDS As Long = xStartDS + LengthMS * AudioEngine.AE.SampleRate / 1000.0
        Return Project.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(xEndDS, CTR) - StartBeatN
    End Function

    ''' <summary>
    ''' Inverse of ConvertMStoBeatN: both beat positions become sample positions and their
    ''' difference is turned into milliseconds. Example at 48000 Hz: a sample difference of 24000
    ''' gives 24000 / 48000 * 1000 = 500. The Double result is converted to Long on return.
    ''' </summary>
    Public Function ConvertBeatsToMs(ByVal StartBeatN As Double, ByVal LengthBeats As Double) As Long
        Dim EndBeatN As Double = StartBeatN + LengthBeats
        Dim xStartDS, xEndDS As Long
        Dim CTR As Integer = 0
        xStartDS = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(StartBeatN, CTR)
        xEndDS = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(EndBeatN, CTR)
        Return (xEndDS - xStartDS) / AudioEngine.AE.SampleRate * 1000.0
    End Function

    ''' <summary>
    ''' Counts the user's Mute flags, not the engine's Muted state that UpdateChannelsMute derives.
    ''' Audio channels are always counted; MIDI channels only when asked.
    ''' </summary>
    Public Function MutedChannelsCount(ByVal IncludeMidiChannels As Boolean) As Integer
        Dim Count As Integer = 0
        For Each AudioChn As AudioChannel In Project.AudioChannels
            If AudioChn.Mute Then Count += 1
        Next
        If IncludeMidiChannels Then
            For Each MidiChn As MidiChannel In Project.MidiChannels
                If MidiChn.Mute Then Count += 1
            Next
        End If
        Return Count
    End Function

    ''' <summary>
    ''' Same counting scheme as MutedChannelsCount, applied to the Solo flags.
    ''' </summary>
    Public Function SoloedChannelsCount(ByVal IncludeMidiChannels As Boolean) As Integer
        Dim Count As Integer = 0
        For Each AudioChn As AudioChannel In Project.AudioChannels
            If AudioChn.Solo Then Count += 1
        Next
        If IncludeMidiChannels Then
            For Each MidiChn As MidiChannel In Project.MidiChannels
                If MidiChn.Solo Then Count += 1
            Next
        End If
        Return Count
    End Function

    ''' <summary>
    ''' Only audio channels are checked for record-arm; the first armed one ends the search.
    ''' </summary>
    Public Function RecordReadyEnabled() As Boolean
        For Each objChn As Object In Project.Channels
            If TypeOf objChn Is AudioChannel Then
                If CType(objChn, AudioChannel).Record Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes one program-state file per effect, named SavePath-N.dat with N the zero-based
    ''' position in FXList, and then SavePath.txt listing each effect's dll path on its own line in
    ''' the same order. LoadChannelFX pairs line N with file N, so the order of both must stay
    ''' matched.
    ''' </summary>
    Public Function SaveChannelFX(wChn As AudioChannel, ByVal SavePath As String) As Boolean
        Dim Ctr As Integer = 0
        'Save a text file with the list of VST dll's paths:
        Dim VstListPath As String = ""
        For Each wVst As AudioEngine.VSTFx In wChn.AudioEngineChannel.FXList
            VstListPath &= wVst.Info.dllPath & vbCrLf
            Dim srcPath As String = SavePath & "-" & CStr(Ctr) & ".dat"
            ' A failed state save returns False at once; the .txt list is then not written, and
            ' .dat files already written stay on disk.
            If wVst.Program_SaveToFile(srcPath) = False Then Return False
            Ctr += 1
        Next
        Try
            ' An empty FXList still writes an empty list file and returns True.
            IO.File.WriteAllText(SavePath & ".txt", VstListPath)
        Catch ex As Exception : Return False : End Try
        Return True
    End Function

    ''' <summary>
    ''' Looks the channel up by ID and delegates to the AudioChannel overload.
    ''' </summary>
    Public Function SaveChannelFX(ChannelID As Long, ByVal SavePath As String) As Boolean
        Dim wChn As AudioChannel = Project.AudioChannel(ChannelID)
        Return SaveChannelFX(wChn, SavePath)
    End Function

    ''' <summary>
    ''' The source channel's type decides which branch runs, and the destination is stored into a
    ''' variable of that same type. The destination must therefore be the same kind of channel as
    ''' the source, or the assignment fails at run time.
    ''' </summary>
    Public Sub CopyChannelAutomation(SrcChannelID As Long, DestChannelID As Long)
        Dim AudioChn As AudioChannel
        Dim AutoListSrc As List(Of AudioEngine.AutomationClass)
        Dim IsAudioChannel As Boolean = False
        Dim MidiChn As MidiChannel
        Dim CloneObj As Object = Project.Channel(SrcChannelID)
        If TypeOf CloneObj Is AudioChannel Then
            AudioChn = Project.Channel(DestChannelID)
            AutoListSrc = CType(CloneObj, AudioChannel).Automation
            IsAudioChannel = True
        Else
            MidiChn = Project.Channel(DestChannelID)
            AutoListSrc = CType(CloneObj, MidiChannel).Automation
            IsAudioChannel = False
        End If
        For Each xAuto As AudioEngine.AutomationClass In AutoListSrc
            ' Each automation is cloned and appended to the destination, keeping any automation
            ' the destination already has. The clone and each of its points get their ID from
            ' Project.IDCounter instead of the source's IDs.
            Dim xClone As AudioEngine.AutomationClass = xAuto.Clone()
            xClone.ID = Project.IDCounter
            '++++++++++++++++++++++++++++++++++++++++
            'Assign new point IDs:
            For Each wPoint As AudioEngine.AutomationClass.AutomationPointClass In xClone.Points
                wPoint.ID = Project.IDCounter
            Next
            '++++++++++++++++++++++++++++++++++++++++
            If IsAudioChannel Then
                AudioChn.AudioEngineChannel.Automation_Add(xClone)
            Else
                MidiChn.AudioEngineChannel.Automation_Add(xClone)
            End If
            ' Each clone's event list is unlocked only after Automation_Add has placed it on the
            ' destination channel.
            xClone.UnLockEventList()
        Next
    End Sub

    ''' <summary>
    ''' Both IDs must resolve to audio channels. Cloned sends are appended to the destination's
    ''' existing sends. For each one, GetAuxiliarConnector is called for the destination channel and
    ''' the send's AuxID. The list is then sorted and one update event is raised at the end.
    ''' </summary>
    Public Sub CopyChannelSends(SrcChannelID As Long, DestChannelID As Long)
        Dim SrcChn As AudioChannel = Project.Channel(SrcChannelID)
        Dim DestChn As AudioChannel = Project.Channel(DestChannelID)
        For Each wSend As SendClass In SrcChn.Sends
            Dim NewSend As SendClass = wSend.Clone()
            DestChn.Sends.Add(NewSend)
            Project.Audio.GetAuxiliarConnector(DestChn, NewSend.AuxID, True)
        Next
        DestChn.Sends.Sort()
        DestChn.RaiseEvent_UpdateAllAux()
    End Sub

    ''' <summary>
    ''' Only an audio source is copied; a MIDI source leaves the destination untouched. The
    ''' destination list is locked for the whole batch and unlocked once after the last clone is
    ''' added. The clones are appended with IDs from Project.IDCounter.
    ''' </summary>
    Public Sub CopyChannelEvents(SrcChannelID As Long, DestChannelID As Long)
        Dim ChnObj As Object = Project.Channel(SrcChannelID)
        If TypeOf ChnObj Is AudioChannel Then
            Dim SrcChn As AudioChannel = CType(ChnObj, AudioChannel)
            Dim DestChn As AudioChannel = Project.AudioChannel(DestChannelID)
            DestChn.AudioEngineEvents.LockEventList()
            For Each wEvent As AudioEngine.WaveEventClass In SrcChn.AudioEngineEvents.EventsList
                Dim wClone As AudioEngine.WaveEventClass = wEvent.Clone()
                wClone.ID = Project.IDCounter
                DestChn.AudioEngineEvents.AddEvent(wClone)
            Next
            DestChn.AudioEngineEvents.UnLockEventList()
        End If
    End Sub

    ''' <summary>
    ''' Linear search by ObjectID; Nothing when the channel has no matching effect.
    ''' </summary>
    Public Function GetChannelVST(audChannel As AudioChannel, ByVal vstID As Long) As AudioEngine.VSTFx
        For Each wVST As AudioEngine.VSTFx In audChannel.AudioEngineChannel.FXList
            If wVST.ObjectID = vstID Then Return wVST
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Reverses SaveChannelFX. If the list file is missing or unreadable, it returns False before
    ''' the channel is touched. Each non-empty line is a dll path: it is loaded, added to the
    ''' channel, and then its program state is read from SavePath-N.dat. A failure on one effect
    ''' shows a message and moves on, so True means the list was read, not that every effect loaded.
    ''' </summary>
    Public Function LoadChannelFX(ByVal DestChannelID As Long, ByVal SavePath As String) As Boolean
        Dim ListPath As String = SavePath & ".txt"
        Dim Lines() As String
        If IO.File.Exists(ListPath) Then
            Try
                Lines = IO.File.ReadAllLines(ListPath)
            Catch ex As Exception : Return False : End Try
        Else
            Return False
        End If
        Dim DestChn As AudioChannel = Project.AudioChannel(DestChannelID)
        Dim Ctr As Integer = 0
        For Each Line As String In Lines
            If Line <> "" Then
                Dim NewVST As AudioEngine.VSTFx
                ' The new effect is built with the engine's current sample rate and MidiClock.
                NewVST = VSTManager.Manager.GetVSTObj(Line, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                If NewVST.LoadVST(Line, Project.GetHashCode()) Then
                    ' The effect is added to the channel before its saved program is loaded into
                    ' it; a failed program load leaves it on the channel with its default state.
                    DestChn.AddVstToChannel(NewVST, Line, False)
                    Dim SrcPath As String = SavePath & "-" & CStr(Ctr) & ".dat"
                    If NewVST.Program_LoadFromFile(SrcPath) = False Then
                        MsgBox("Error loading vst status: " & vbCrLf & Line)
                    End If
                Else
                    MsgBox("Error loading vst: " & vbCrLf & Line)
                End If
            End If
            ' Ctr advances on every line, blank ones included, so the .dat index stays equal to
            ' the line's position in the list file.
            Ctr += 1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies only scalar settings and the height. Events, effects, sends and automation are copied
    ''' by the separate Copy and LoadChannelFX helpers.
    ''' </summary>
    Public Sub CopyChannelProperties(SrcChannel As AudioChannel, DestChannel As AudioChannel)
        DestChannel.ChannelName = SrcChannel.ChannelName
        DestChannel.EditMode = SrcChannel.EditMode
        DestChannel.Enabled = SrcChannel.Enabled
        DestChannel.EventsColorRGB = SrcChannel.EventsColorRGB
        ' Height goes through SetHeight rather than a property assignment.
        DestChannel.SetHeight(SrcChannel.HeightPixels)
        DestChannel.InputDeviceVSTChannel = SrcChannel.InputDeviceVSTChannel
        DestChannel.InputDeviceID = SrcChannel.InputDeviceID
        DestChannel.MonitorInput = SrcChannel.MonitorInput
        DestChannel.Mute = SrcChannel.Mute
        DestChannel.OutputDeviceID = SrcChannel.OutputDeviceID
        DestChannel.Pan = SrcChannel.Pan
        DestChannel.PhaseInvert = SrcChannel.PhaseInvert
        DestChannel.Record = SrcChannel.Record
        DestChannel.ShowRecordButton = SrcChannel.ShowRecordButton
        DestChannel.Solo = SrcChannel.Solo
        DestChannel.Trim = SrcChannel.Trim
        DestChannel.VoiceRemoval = SrcChannel.VoiceRemoval
        DestChannel.Volume = SrcChannel.Volume
    End Sub

    ''' <summary>
    ''' Returns an empty string when the ID resolves to neither an audio nor a MIDI channel,
    ''' including when the lookup gives Nothing, since TypeOf is False for Nothing.
    ''' </summary>
    Public Function GetChannelName(ByVal ChannelID As Long) As String
        Dim wChn As Object = Project.Channel(ChannelID)
        If TypeOf wChn Is AudioChannel Then
            Return CType(wChn, AudioChannel).ChannelName
        ElseIf TypeOf wChn Is MidiChannel Then
            Return CType(wChn, MidiChannel).ChannelName
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Builds a display title from the automation type. Send automations name their destination
    ''' channel, found through DestinationID, which must resolve to an audio channel. Unlisted types
    ''' fall back to the enum member's name.
    ''' </summary>
    Public Function GetAutomationTitle(Auto As AudioEngine.AutomationClass) As String
        Select Case Auto.AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Custom
                Return Auto.CustomName_String
            Case AudioEngine.AutomationClass.AutomationType_ENUM.SendLevel
                Dim DestChn As AudioChannel = Project.AudioChannel(Auto.DestinationID)
                Return "Send level [" & DestChn.ChannelName & "]"
            Case AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                Dim DestChn As AudioChannel = Project.AudioChannel(Auto.DestinationID)
                Return "Send Pan [" & DestChn.ChannelName & "]"
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Midi_VelocityFactor
                Return "Velocity factor"
            Case Else
                Return Auto.AutomationType.ToString
        End Select
    End Function

    ''' <summary>
    ''' First gathers the lower-cased file paths of every audio event, then removes cache entries
    ''' whose wave file is in none of them. Removing from a list being enumerated by For Each would
    ''' break the enumeration. So each pass removes at most one entry, leaves the loop, and starts a
    ''' new pass. The loop stops after a pass that removes nothing. Example: three unused snapshots
    ''' take four passes.
    ''' </summary>
    Public Sub ClearWaveSnapshotCache()
        Dim UsedWavePaths As New List(Of String)
        For Each Chn As AudioChannel In Project.AudioChannels
            For Each wEvent As AudioEngine.WaveEventClass In Chn.AudioEngineEvents.EventsList
                ' Matching is case-insensitive only; unlike GetUsedAudioFiles, path separators are
                ' not normalised here.
                UsedWavePaths.Add(LCase(wEvent.FilePath))
            Next
        Next
        Dim SearchSnapshots As Boolean = True
        Do Until SearchSnapshots = False
            SearchSnapshots = False
            For Each wSnap As WaveSnapshot In Project.WaveFormSnapshotCache
                If UsedWavePaths.Contains(LCase(wSnap.FilePath)) = False Then
                    'Delete temp snapshot files:
                    If wSnap.SnapshotPath <> "" Then
                        Try
                            IO.File.Delete(wSnap.SnapshotPath & ".xml")
                        Catch ex As Exception
                        End Try
                        Try
                            IO.File.Delete(wSnap.SnapshotPath & ".dat")
                        Catch ex As Exception
                        End Try
                    End If
                    'Remove from cache list
                    Project.WaveFormSnapshotCache.Remove(wSnap)
                    ' Setting the flag and leaving the For Each forces a fresh enumeration of the
                    ' changed list.
                    SearchSnapshots = True
                    Exit For
                End If
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Pushes the user's Mute and Solo flags into each channel's engine Muted state. With no solo
    ''' active, every channel follows its Mute flag, and record-armed audio channels are forced
    ''' muted by the punch rule. With a solo active, non-soloed Input audio channels are muted and
    ''' other non-soloed audio channels keep their current engine state. Soloed audio channels
    ''' follow Mute plus the punch rule, and MIDI channels are muted exactly when not soloed,
    ''' whatever their Mute flag.
    ''' </summary>
    Public Sub UpdateChannelsMute(ByVal Recording As Boolean, ByVal Playing As Boolean, ByVal RecordMode As Project_Settings.RecordModeENUM)
        If IsSoloEnabled() = False Then
            For Each AudioChn As AudioChannel In Project.AudioChannels
                AudioChn.AudioEngineChannel.Muted = AudioChn.Mute
                ' Punch rule: PunchIn forces muting only while recording, while PunchInWithMute
                ' forces it whether or not recording. Example: Recording False with PunchIn leaves
                ' an armed channel at its Mute flag; with PunchInWithMute it is muted.
                If (Recording And RecordMode = Project_Settings.RecordModeENUM.PunchIn) Or RecordMode = Project_Settings.RecordModeENUM.PunchInWithMute Then
                    If AudioChn.Record Then
                        AudioChn.AudioEngineChannel.Muted = True
                    End If
                End If
            Next
            For Each MidiChn As MidiChannel In Project.MidiChannels
                MidiChn.AudioEngineChannel.Muted = MidiChn.Mute
            Next
        Else
            For Each AudioChn As AudioChannel In Project.AudioChannels
                If AudioChn.Solo = False Then
                    If AudioChn.Type = AudioChannel.AudioChannelType.Input Then
                        AudioChn.AudioEngineChannel.Muted = True
                    End If
                Else
                    AudioChn.AudioEngineChannel.Muted = AudioChn.Mute
                    If (Recording And RecordMode = Project_Settings.RecordModeENUM.PunchIn) Or RecordMode = Project_Settings.RecordModeENUM.PunchInWithMute Then
                        If AudioChn.Record Then
                            AudioChn.AudioEngineChannel.Muted = True
                        End If
                    End If
                End If
            Next
            For Each MidiChn As MidiChannel In Project.MidiChannels
                If MidiChn.Solo = False Then
                    MidiChn.AudioEngineChannel.Muted = True
                Else
                    MidiChn.AudioEngineChannel.Muted = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True as soon as any audio or MIDI channel has Solo set.
    ''' </summary>
    Private Function IsSoloEnabled() As Boolean
        For Each wChn As AudioChannel In Project.AudioChannels
            If wChn.Solo Then Return True
        Next
        For Each wChn As MidiChannel In Project.MidiChannels
            If wChn.Solo Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a bar|beat|hundredths caption for BeatN. The loop walks the time signatures, adding
    ''' the whole bars between each pair using the earlier signature's bar length. Before the first
    ''' signature it counts whole bars of 4 beats. It stops at the pair that brackets BeatN, so
    ''' wPrevTS ends as the signature in force there. UseBold is set True only when the position
    ''' falls exactly on a bar's first beat. An empty list gives "-".
    ''' </summary>
    Public Function GetBarBeatsCaption(ByVal BeatN As Double, ByRef UseBold As Boolean) As String
        Dim Bar, Beats As Double
        Dim BarInt As Double
        Dim BeatsStr As String
        Dim wTSev As AudioEngine.MidiEvent = Nothing
        Dim wPrevTS As AudioEngine.MidiEvent = Nothing 'Find latest TimeSign from Requested BeatN
        Dim BarDelta As Double
        Dim BarCounter As Integer = 0
        For CK = 0 To Project.TimeSignatureList.Count - 1
            wTSev = Project.TimeSignatureList(CK)
            ' A signature sitting exactly at BeatN counts as in force, because the test is
            ' wPrevTS.BeatN <= BeatN and only a later signature ends the walk.
            If Not wPrevTS Is Nothing AndAlso wPrevTS.BeatN <= BeatN And wTSev.BeatN > BeatN Then
                Exit For
            End If
            If Not wPrevTS Is Nothing Then
                BarDelta = wTSev.BeatN - wPrevTS.BeatN
                ' Bar length in beats is Data(0) * 4 / 2^Data(1); for example, Data(0)=3 and
                ' Data(1)=2 give 3 * 4 / 4 = 3 beats. Int drops any partial bar left before the
                ' next signature.
                BarCounter += Int(BarDelta / (wPrevTS.Data(0) * (4.0 / (2 ^ wPrevTS.Data(1)))))
            Else
                BarDelta = wTSev.BeatN
                BarCounter += Int(BarDelta / (4.0))
            End If
            wPrevTS = wTSev
            wTSev = Nothing
        Next
        If wPrevTS Is Nothing Then Return "-"
        Dim BeatNDelta As Double = BeatN - wPrevTS.BeatN
        ' Worked example with one signature at beat 0, Data(0)=4 and Data(1)=2 (bar length 4).
        ' BeatN 10 gives Bar 2.5, fraction 0.5, and Beats 0.5 * 4 + 1 = 3. BarCounter becomes 0 +
        ' 2 + 1 = 3, which formats as "03|03.00".
        Bar = BeatNDelta / (wPrevTS.Data(0) * (4.0 / (2 ^ wPrevTS.Data(1))))
        BarInt = Bar - Int(Bar)
        Beats = BarInt * wPrevTS.Data(0) + 1
        UseBold = False
        If Beats = 1 Then UseBold = True
        BarCounter += Int(Bar) + 1
        BeatsStr = Format(BarCounter, "#00") & "|" & Format(Beats, "00.00")
        ' Overwrites the character two places before the end, the decimal separator of whatever
        ' culture Format used, with "|". The example "03|03.00" becomes "03|03|00".
        Mid(BeatsStr, BeatsStr.Length - 2, 1) = "|"
        Return BeatsStr
    End Function

    Public Function TextToBeats(Text As String) As Double
        Throw New Exception("Error (Implement function)")
    End Function

    ''' <summary>
    ''' The only constructor; it stores the project every other instance member relies on.
    ''' </summary>
    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub

    ''' <summary>
    ''' Overwrites every event's ID with a value read from Project.IDCounter, one read per event.
    ''' </summary>
    Public Sub AssignIDsToMidiEventList(ByVal wList As List(Of AudioEngine.MidiEvent))
        For Each wEvent As AudioEngine.MidiEvent In wList
            wEvent.ID = Project.IDCounter
        Next
    End Sub


    ''' <summary>
    ''' Searches every channel, because the ChannelID argument passed to FindEvent is zero. Instead
    ''' of returning False, it throws when the ID matches no event or when the found object is of
    ''' another type.
    ''' </summary>
    Public Function IsEventSelected(ByVal ID As Long) As Boolean
        Dim wEv As Object = FindEvent(ID, Nothing)
        If Not wEv Is Nothing Then
            If TypeOf wEv Is AudioEngine.WaveEventClass Then
                Return CType(wEv, AudioEngine.WaveEventClass).Selected
            ElseIf TypeOf wEv Is AudioEngine.MidiEvent Then
                Return CType(wEv, AudioEngine.MidiEvent).Selected
            Else
                Throw New Exception("IsEventSelected - Unsupported event type")
            End If
        Else
            Throw New Exception("IsEventSelected - Event not found: " & CStr(ID))
        End If
    End Function

    ''' <summary>
    ''' Shared linear search by ID over a caller-supplied list; Nothing when absent.
    ''' </summary>
    Public Shared Function FindMidiEventInList(ByVal EventID As Long, ByVal wList As List(Of AudioEngine.MidiEvent)) As AudioEngine.MidiEvent
        For Each wEvent As AudioEngine.MidiEvent In wList
            If wEvent.ID = EventID Then Return wEvent
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A non-zero ChannelID is used as a hint: that channel is searched first whatever its type,
    ''' and a hit there returns without changing ChannelID. Otherwise Input audio channels are
    ''' searched, then MIDI channels unless SkipMidiChannels is set. On a hit, ChannelID is set to
    ''' the owning channel's ID. When nothing is found, Nothing is returned and ChannelID is left as
    ''' passed.
    ''' </summary>
    Public Function FindEvent(ByVal EventID As Long, ByRef ChannelID As Long, Optional SkipMidiChannels As Boolean = False) As Object
        If ChannelID Then 'Note: ChannelID may not have value. Checked it has when calling the method
            Dim wChn As Object = Project.Channel(ChannelID)
            If wChn IsNot Nothing Then
                Dim EventObj As Object
                Dim EventsObj As AudioEngine.iEventsCommonFunctions
                ' Any hinted channel that is not an AudioChannel is treated as a MidiChannel.
                If TypeOf wChn Is AudioChannel Then EventsObj = CType(wChn, AudioChannel).AudioEngineEvents Else EventsObj = CType(wChn, MidiChannel).AudioEngineEvents
                EventObj = EventsObj.GetEvent(EventID)
                If Not EventObj Is Nothing Then Return EventObj
            End If
        End If

        'Event not in current channel, search the rest of the channels
        'Search Audio tracks:
        For Each wChn As AudioChannel In Project.AudioChannels
            ' In the fallback search only Input-type audio channels are checked.
            If wChn.Type = AudioChannel.AudioChannelType.Input Then
                Dim wEvent As AudioEngine.WaveEventClass = CType(wChn.AudioEngineEvents.GetEvent(EventID), AudioEngine.WaveEventClass)
                If Not wEvent Is Nothing Then ChannelID = wChn.ID : Return wEvent
            End If
        Next

        If SkipMidiChannels = False Then
            For Each wChn As MidiChannel In Project.MidiChannels
                Dim wEvent As AudioEngine.MidiEvent = CType(wChn.AudioEngineEvents.GetEvent(EventID), AudioEngine.MidiEvent)
                If Not wEvent Is Nothing Then ChannelID = wChn.ID : Return wEvent
            Next
        End If

        'Event not found, return nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes the largest ChannelLength over all channels, or 0 when the project has none. Every
    ''' item in Project.Channels must convert to ChannelParentClass.
    ''' </summary>
    Public Function GetProjectLength() As Double
        'Return the length where the last event currently finishes
        Dim wColl As ArrayList = Project.Channels
        Dim LastChannelEndBeat As Double = 0
        For Each wChObj In wColl
            Dim wChnPar As ChannelParentClass = wChObj
            Dim wEventsObj As AudioEngine.iEventsCommonFunctions = wChnPar.EventsObj
            Dim EvLen As Double = wEventsObj.ChannelLength
            If EvLen > LastChannelEndBeat Then LastChannelEndBeat = EvLen
        Next
        Return LastChannelEndBeat
    End Function

    ''' <summary>
    ''' Looks up an automation by ID on either channel type; Nothing when the channel or the ID is
    ''' not found.
    ''' </summary>
    Public Function GetAutomationObj(ByVal ChannelID As Long, ByVal ObjectID As Long) As AudioEngine.AutomationClass
        Dim wChn As Object = Project.Channel(ChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim AudioChn As AudioChannel = CType(wChn, AudioChannel)
            For Each Auto As AudioEngine.AutomationClass In AudioChn.Automation
                If Auto.ID = ObjectID Then Return Auto
            Next
        ElseIf TypeOf wChn Is MidiChannel Then
            Dim MidiChn As MidiChannel = CType(wChn, MidiChannel)
            For Each Auto As AudioEngine.AutomationClass In MidiChn.Automation
                If Auto.ID = ObjectID Then Return Auto
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the channel's Automation property for either channel type, or Nothing when the ID
    ''' resolves to neither.
    ''' </summary>
    Public Function GetChannelAutomationList(ByVal ChannelID As Long) As List(Of AudioEngine.AutomationClass)
        Dim wChn As Object = Project.Channel(ChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim AudioChn As AudioChannel = CType(wChn, AudioChannel)
            Return AudioChn.Automation
        ElseIf TypeOf wChn Is MidiChannel Then
            Dim MidiChn As MidiChannel = CType(wChn, MidiChannel)
            Return MidiChn.Automation
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Stops at the first audio channel that has a selected event.
    ''' </summary>
    Public Function ProjectHasSelectedAudioEvents() As Boolean
        For Each wChnl As AudioChannel In Project.AudioChannels
            If ChannelHasSelectedEvents(wChnl.ID) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the clip only when exactly one clip is selected across all audio channels. As soon
    ''' as a second selection is seen, it returns Nothing with MultipleSelection True. With no
    ''' selection it returns Nothing and leaves MultipleSelection untouched, so the caller should
    ''' pass False.
    ''' </summary>
    Public Function GetSingleSelectedAudioClip(Optional ByRef MultipleSelection As Boolean = False) As AudioEngine.WaveEventClass
        Dim FoundClip As AudioEngine.WaveEventClass = Nothing
        For Each wChn As AudioChannel In Project.AudioChannels
            Dim SelClips As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs()
            If SelClips.Count > 1 Then MultipleSelection = True : Return Nothing
            If SelClips.Count = 1 Then
                If FoundClip Is Nothing Then
                    FoundClip = CType(wChn.AudioEngineEvents.GetEvent(SelClips(0)), AudioEngine.WaveEventClass)
                Else
                    MultipleSelection = True : Return Nothing
                End If
            End If
        Next
        Return FoundClip
    End Function

    ''' <summary>
    ''' Takes the first audio channel, in AudioChannels order, that has a selection, and returns the
    ''' event for the first ID in its selected list.
    ''' </summary>
    Public Function GetFirstSelectedAudioClip() As AudioEngine.WaveEventClass
        Dim FoundClip As AudioEngine.WaveEventClass = Nothing
        For Each wChn As AudioChannel In Project.AudioChannels
            Dim SelClips As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs()
            If SelClips.Count > 0 Then
                FoundClip = CType(wChn.AudioEngineEvents.GetEvent(SelClips(0)), AudioEngine.WaveEventClass)
                If Not FoundClip Is Nothing Then Return FoundClip
            End If
        Next
        Return FoundClip
    End Function

    ''' <summary>
    ''' Selects the clip only where both the clip ID and the channel ID match and deselects every
    ''' other clip on every audio channel. An events-view update is raised once per channel.
    ''' </summary>
    Public Sub SelectSingleClip(ByVal ChannelID As Long, ByVal ClipID As Long)
        For Each wChn As AudioChannel In Project.AudioChannels
            For Each wClip As AudioEngine.WaveEventClass In wChn.AudioEngineEvents.EventsList
                If ClipID = wClip.ID AndAlso ChannelID = wChn.ID Then
                    wClip.Selected = True
                Else
                    wClip.Selected = False
                End If
            Next
            Project.RaiseEvent_UpdateEventsView(Me, wChn.ID)
        Next
    End Sub

    ''' <summary>
    ''' Checks the wave events of an audio channel or the MIDI events of a MIDI channel; False for
    ''' any other ID.
    ''' </summary>
    Public Function ChannelHasSelectedEvents(ByVal ChannelID As Long) As Boolean
        Dim wChn As Object = Project.Channel(ChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim AudioChn As AudioChannel = CType(wChn, AudioChannel)
            For Each wEV As AudioEngine.WaveEventClass In AudioChn.AudioEngineEvents.EventsList
                If wEV.Selected Then Return True
            Next
        ElseIf TypeOf wChn Is MidiChannel Then
            Dim MidiChn As MidiChannel = CType(wChn, MidiChannel)
            For Each wEV As AudioEngine.MidiEvent In MidiChn.AudioEngineEvents.MidiEvents
                If wEV.Selected Then Return True
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Paths are lower-cased and use "/" so CleanUp can compare them with a directory listing.
    ''' Duplicates are kept when several events share a file.
    ''' </summary>
    Public Function GetUsedAudioFiles() As List(Of String)
        Dim UsedFiles As New List(Of String)
        For Each AudioChn As AudioChannel In Project.AudioChannels
            For Each wEvent As AudioEngine.WaveEventClass In AudioChn.AudioEngineEvents.EventsList
                UsedFiles.Add(LCase(wEvent.FilePath).Replace("\", "/"))
            Next
        Next
        Return UsedFiles
    End Function

    '----------------------------------------------------
    'NOTE: this method is also used in Cleanup Method
    '       or changes must be checked
    '----------------------------------------------------
    Public Sub CleanUp(ByVal UpdateDialog As Boolean, Optional ByVal wForm As ifrmCleanUp = Nothing)
        'Remove empty files and check no more used files, supposing that nothing should be open

        Dim FileList() As String = IO.Directory.GetFiles(Project.Paths.AudioPath)
        ' The listing covers only the top level of the audio folder and every file in it. Any file
        ' there that no audio event references ends up in DelList, whatever its type.
        Dim UsedFiles As List(Of String) = GetUsedAudioFiles()
        '--------------------------------
        Dim DelList As New List(Of String)

        If FileList Is Nothing Then Exit Sub
        ' Each listed file is compared against the whole used list, so the work grows with files
        ' times events.
        For CK = 0 To FileList.Count - 1
            ' Both lists are lower-cased, with "\" read as "/" (the listing may mix the two). If an
            ' event path differs from the listing in anything else, the file looks unused and is
            ' sent to the recycle bin.
            Dim wFile As String = LCase(FileList(CK)).Replace("\", "/")
            Dim wFileInUse As Boolean = False
            For CK2 = 0 To UsedFiles.Count - 1
                Dim wUsedFile As String = UsedFiles(CK2)
                If wUsedFile = wFile Then
                    wFileInUse = True
                    Exit For
                End If
            Next
            If wFileInUse = False Then
                ' The unaltered listing path is kept for deletion, since only the comparison copy
                ' was lower-cased and had its separators swapped.
                DelList.Add(FileList(CK))
            End If
        Next

        'Delete:
        Dim Deleted As Boolean = False
        Dim ctr As Integer = 1
        For Each wFile As String In DelList
            ' Progress labels are only touched when updating is requested and a form was given.
            ' DoEvents lets the form repaint during the loop.
            If UpdateDialog = True AndAlso wForm IsNot Nothing Then
                wForm.Label2.Text = "File: " & ctr & "/" & DelList.Count
                wForm.Label1.Text = wFile
                ctr += 1
                System.Windows.Forms.Application.DoEvents()
            End If
            Try
                ' Deletion errors are ignored. Deleted becomes True after the first successful
                ' delete.
                ' Where there is no recycle bin the file is deleted outright.
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    IO.File.Delete(wFile)
                Else
                    My.Computer.FileSystem.DeleteFile(wFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                End If
                Deleted = True
            Catch ex As Exception
            End Try
        Next
        ' Video snapshot cleanup always runs after the audio files are handled. The undo history
        ' is then cleared if either step removed at least one file.
        Dim VideoDeleted As Boolean = CleanUp_VideoSnaps(UpdateDialog, wForm)
        '--------------------------------
        'Clear undo here
        If Deleted OrElse VideoDeleted Then Project.Undo.ClearAllUndo()
    End Sub

    '----------------------------------------------------
    'NOTE: this method is also used in Cleanup Method
    '       any change must be check there
    '----------------------------------------------------
    Public Function CleanUp_VideoSnaps(ByVal UpdateDialog As Boolean, Optional ByVal wForm As ifrmCleanUp = Nothing) As Boolean
        ' The prefix stays empty when no video file is loaded.
        Dim VideoPreFix As String = ""
        If Project.Video IsNot Nothing AndAlso Project.Video.HasVideoFile Then VideoPreFix = Project.Video.FilePrefix
        'Remove current project files that does not go with current video
        Dim WorkPath As String = Project.Paths.VideoSnapshotsPath
        ' A trailing backslash is added when missing.
        If Right(WorkPath, 1) <> "\" Then WorkPath &= "\"
        ' A missing folder means nothing was deleted.
        If IO.Directory.Exists(WorkPath) = False Then Return False
        Dim FileList As ObjectModel.ReadOnlyCollection(Of String)
        Try
            ' Only top-level .jpg files are considered.
            FileList = My.Computer.FileSystem.GetFiles(WorkPath, FileIO.SearchOption.SearchTopLevelOnly, "*.jpg")
        Catch ex As Exception : Return False : End Try
        Dim Ctr As Integer = 0
        If FileList.Count > 0 Then
            For Each wFile As String In FileList
                ' Prefixes made by AddVideoFile_GetFilePrefix are five characters, so the first
                ' five characters of each name are compared. With no video loaded the prefix is
                ' empty, so every snapshot with a non-empty name differs and is deleted.
                If Left(IO.Path.GetFileName(wFile), 5) <> VideoPreFix Then
                    Try
                        IO.File.Delete(wFile)
                        ' Ctr counts successful deletes only, and the return value is True when at
                        ' least one file went.
                        Ctr += 1
                    Catch ex As Exception : End Try
                    ' This branch does not check wForm for Nothing, unlike CleanUp's progress
                    ' branch. Label3 and Label4 are made visible on the first delete.
                    If UpdateDialog Then
                        wForm.Label4.Text = Ctr
                        If Ctr = 1 Then
                            wForm.Label3.Visible = True
                            wForm.Label4.Visible = True
                        End If
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            Next
        End If
        Return (Ctr > 0)
    End Function

    ''' <summary>
    ''' Finds the audio event whose BeatPos is closest after BeatPos, never equal to it. Example:
    ''' events at 4, 6 and 9 with BeatPos 5 give the event at 6. A ChannelID of -1 scans every audio
    ''' channel; any other value limits the scan to that channel. ChannelID is set to the owning
    ''' channel. When nothing is found, -1 is returned and ChannelID becomes 0.
    ''' </summary>
    Public Function GetNextEventID(BeatPos As Double, ByRef ChannelID As Long) As Long
        Dim Disp As Double
        Dim xBeat As Double
        Dim Chn As AudioChannel
        Dim FoundChnID As Long
        Dim IDmin As Long = -1
        Dim EndChnIndex As Integer
        Dim StartChnIndex As Integer = 0
        EndChnIndex = Project.AudioChannels.Count

        ' For a given channel the start index is set non-zero so the loop runs exactly once, and
        ' Chn keeps the channel looked up here instead of being replaced by index.
        If ChannelID <> -1 Then StartChnIndex = 10 : EndChnIndex = StartChnIndex + 1 : Chn = Project.Channel(ChannelID)

        For CI = StartChnIndex To EndChnIndex - 1
            If StartChnIndex = 0 Then Chn = Project.AudioChannels(CI)
            With Chn.AudioEngineEvents
                For Each wEv As AudioEngine.WaveEventClass In .EventsList
                    If wEv.BeatPos > BeatPos Then
                        ' The IDmin = -1 test accepts the first hit, since Disp has no meaningful
                        ' value until then. Later hits must be strictly closer, so ties keep the
                        ' first one found.
                        If IDmin = -1 OrElse wEv.BeatPos - BeatPos < Disp Then
                            Disp = wEv.BeatPos - BeatPos
                            xBeat = wEv.BeatPos
                            IDmin = wEv.ID
                            FoundChnID = Chn.ID
                        End If
                    End If
                Next
            End With
        Next
        ChannelID = FoundChnID
        Return IDmin
    End Function

    ''' <summary>
    ''' Finds the audio event closest before BeatPos, using the same channel selection and ByRef
    ''' result rules as GetNextEventID. Disp starts at the project length, so only candidates less
    ''' than that distance back qualify.
    ''' </summary>
    Public Function GetPreviousEventID(BeatPos As Double, ByRef ChannelID As Long) As Long
        Dim Disp As Double
        Dim xBeat As Double
        Dim Chn As AudioChannel
        Dim FoundChnID As Long
        Dim IDmin As Long = -1
        Dim EndChnIndex As Integer
        Dim StartChnIndex As Integer = 0

        Dim Project_Length As Double = GetProjectLength()
        Disp = Project_Length
        EndChnIndex = Project.AudioChannels.Count
        If ChannelID <> -1 Then StartChnIndex = 10 : EndChnIndex = StartChnIndex + 1 : Chn = Project.Channel(ChannelID)

        For CI = StartChnIndex To EndChnIndex - 1
            If StartChnIndex = 0 Then Chn = Project.AudioChannels(CI)
            With Chn.AudioEngineEvents
                'Get the last event before position, but ignore an event at same position:
                Dim Candidate As AudioEngine.WaveEventClass = Nothing
                ' The walk stops at the first event not before BeatPos, so it relies on EventsList
                ' being ordered by BeatPos. Example: events at 2, 5 and 8 with BeatPos 8 leave the
                ' event at 5 as the candidate, at distance 3.
                For Each wEv As AudioEngine.WaveEventClass In .EventsList
                    If wEv.BeatPos < BeatPos Then
                        Candidate = wEv
                    Else
                        Exit For
                    End If
                Next
                If Not Candidate Is Nothing Then
                    Dim EndBeatPos = BeatPos - Candidate.BeatPos
                    If EndBeatPos < Disp Then
                        ' Distances within 0.00001 beats are ignored, so an event at practically
                        ' the same position is never returned.
                        If Math.Abs(EndBeatPos) > 0.00001 Then
                            Disp = EndBeatPos
                            xBeat = Candidate.BeatPos
                            IDmin = Candidate.ID
                            FoundChnID = Chn.ID
                        End If
                    End If
                End If
            End With
        Next
        ChannelID = FoundChnID
        Return IDmin
    End Function

    ''' <summary>
    ''' Counts how many Input audio channels use each palette colour and returns the least-used one,
    ''' taking the lowest index on a tie. Channel colours outside the palette are not counted.
    ''' Example: counts [1, 0, 2] return the second palette colour.
    ''' </summary>
    Public Function GetNextAudioChannelColor() As Integer
        Dim wList(GlobalDefinitions.ColorSettings.AudioChn_ColorList.Count - 1) As Integer
        For Each wChn As AudioChannel In Project.AudioChannels
            If wChn.Type = AudioChannel.AudioChannelType.Input Then
                If GlobalDefinitions.ColorSettings.AudioChn_ColorList.Contains(wChn.EventsColorRGB) Then
                    wList(Array.IndexOf(GlobalDefinitions.ColorSettings.AudioChn_ColorList, wChn.EventsColorRGB)) += 1
                End If
            End If
        Next

        Dim minval As Integer = 99999
        Dim minIndex As Integer = 0
        For CK = 0 To wList.Count - 1
            If wList(CK) < minval Then
                minval = wList(CK)
                minIndex = CK
            End If
        Next
        Return GlobalDefinitions.ColorSettings.AudioChn_ColorList(minIndex)
    End Function

    ''' <summary>
    ''' Imports a video through the external video tool. Parameters are serialised to a temp file,
    ''' the tool runs with that path as its argument, and the same file is read back for the result.
    ''' ExitCode 0 or -2 records undo states and, unless only audio is wanted, loads the video.
    ''' ExitCode 0 also adds a "Video" track holding the extracted wav. The return value is True
    ''' only on those two exit codes.
    ''' </summary>
    Public Function AddVideoFile(ByVal VideoPath As String, ByVal ExtractAudioOnly As Boolean, ByVal OwnerForm As System.Windows.Forms.Form) As Boolean
        If IO.File.Exists(VideoPath) = False Then
            MsgBox("File does not exist: " & vbCrLf & VideoPath,
                   MsgBoxStyle.Critical, "Error")
            Return False
        End If

        'Decode video to audio (wav) and many images - runs an application
        'Wait until application find ends
        'Disable form
        'Add wave file to channel

        'Find available image files prefix:
        If IO.Directory.Exists(Project.Paths.VideoSnapshotsPath) = False Then
            Try
                IO.Directory.CreateDirectory(Project.Paths.VideoSnapshotsPath)
            Catch ex As Exception
                MsgBox("Error creating folder: " & vbCrLf & Project.Paths.VideoSnapshotsPath, MsgBoxStyle.Critical, "Error")
                Return False
            End Try
        End If

        'Generate wav file name and available extracted images prefix:
        Dim DestWavPath As String = Project.Paths.AudioPath & "\" & IO.Path.GetFileNameWithoutExtension(VideoPath) & ".wav"
        ' The wav goes to the project's audio folder under the video's base name, replaced by
        ' whatever path GetFreeFilePath returns.
        DestWavPath = GlobalDefinitions.Util.GetFreeFilePath(DestWavPath)
        Dim SnapPrefix As String

        'Save parameters to temp file:
        Dim TempFilePath As String = IO.Path.GetTempFileName
        Dim vtParams As New GlobalDefinitions.vtParameters
        vtParams.Mode = GlobalDefinitions.vtParameters.ModeEnum.Extract
        With vtParams.ExtractOptions
            .FrameIntervalSecs = 2.0
            .OutputAudioFile = DestWavPath
            .ReadOnlyTextBoxes = True
            .SnapshotsFolder = Project.Paths.VideoSnapshotsPath
            ' The snapshot prefix is chosen from the folder's current contents and kept in
            ' SnapPrefix. It becomes Project.Video.FilePrefix, which CleanUp_VideoSnaps compares
            ' file names against.
            .SnapFilesPrefix = AddVideoFile_GetFilePrefix(.SnapshotsFolder)
            .SourceVideo = VideoPath
            .StartWhenLoaded = True
            .CloseWhenFinished = True
            .ExtractAudioOnly = ExtractAudioOnly
            SnapPrefix = .SnapFilesPrefix
        End With

        ' A failed write only shows a message; the tool is still started.
        If GlobalDefinitions.Util.SerializeOBJ_ToFile(TempFilePath, vtParams) = False Then
            MsgBox("Error passing parameters", MsgBoxStyle.Critical, "Add video file")
        End If
        Dim PR As New Process
        Dim XMLSuccess As Boolean = True
        Try
            PR.StartInfo.UseShellExecute = False
            PR.StartInfo.FileName = GlobalDefinitions.Util.GetAbsolutePath(GlobalDefinitions.GlobalSettings.VideoToolsExe, False)
            PR.StartInfo.CreateNoWindow = True
            ' The temp path is wrapped in quotes so spaces in it reach the tool as one argument.
            PR.StartInfo.Arguments = """" & TempFilePath & """"
            PR.Start()

            ' The owner form is disabled while the tool runs. DoEvents every 100 ms keeps the UI
            ' responsive during the wait, and the form is re-enabled afterwards.
            If OwnerForm IsNot Nothing Then OwnerForm.Enabled = False
            Do Until PR.HasExited
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            Loop

            If OwnerForm IsNot Nothing Then
                Try : OwnerForm.Enabled = True : OwnerForm.Focus() : Catch ex As Exception : End Try
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "VideoTools app")
            XMLSuccess = False
        End Try

        If XMLSuccess = True Then
            'Read result
            If GlobalDefinitions.Util.DeSerializeOBJ_FromFile(TempFilePath, vtParams) Then
                With vtParams.Result
                    If .ExitCode = 0 OrElse .ExitCode = -2 Then
                        ' Both undo states are saved before the video or channels change, so they
                        ' capture the state to return to.
                        Dim undo_VideoFile As New UndoState.VideoChange
                        undo_VideoFile.SaveState(Project, 0)
                        Dim undo_MultiChn As New UndoState.ChannelOrder
                        undo_MultiChn.UndoType = BriteRel.UndoStateTypeENUM.MultipleChannels
                        undo_MultiChn.SaveState(Project, 0)

                        If ExtractAudioOnly = False Then
                            'Load video to project:
                            Project.Video.ClearCurrentVideo()
                            Project.Video.FilePrefix = SnapPrefix
                            Project.Video.SetVideoFile(VideoPath, .TotalSnaps, vtParams.ExtractOptions.FrameIntervalSecs)
                        End If

                        Dim ChannelID As Long
                        ' ChannelID is still 0 here; the undo object gets the real ID once the
                        ' track exists.
                        Dim Undo_AddChannel As New UndoClass("add video to project", ChannelID, BriteRel.UndoStateTypeENUM.Video, UndoClass.InternalType.None)

                        If .ExitCode = 0 Then
                            'Add wav file to project:
                            ChannelID = Project.Edit.Track.AddNewMusicTrack()
                            Undo_AddChannel.ChannelID = ChannelID
                            Project.AudioChannel(ChannelID).ChannelName = "Video"
                            Project.AudioChannel(ChannelID).IsVideoAudio = Not ExtractAudioOnly
                            'Place in first place:
                            Project.ChannelsOrder.Remove(ChannelID)
                            Project.ChannelsOrder.Insert(0, ChannelID)

                            Dim NewWave As New AudioEngine.AudioFileInfo(DestWavPath)

                            ' The event list is locked around adding the wav event and unlocked
                            ' straight after.
                            Project.AudioChannel(ChannelID).AudioEngineEvents.LockEventList()
                            Project.Edit.Events.AddAudioEvent(ChannelID, 0, NewWave, False)
                            Project.AudioChannel(ChannelID).AudioEngineEvents.UnLockEventList()

                            Project.RaiseEvent_UpdateTracksView(Me)
                            Project.RaiseEvent_UpdateEventsView(Me, -1)

                            ' The channel-added state is saved after the track is named, ordered
                            ' and filled, then grouped into the same undo entry as the video and
                            ' order states.
                            Dim Undo_Channel As New UndoState.ChannelAdded
                            Undo_Channel.ChannelID = ChannelID
                            Undo_Channel.UndoType = BriteRel.UndoStateTypeENUM.Track
                            Undo_Channel.SaveState(Project, ChannelID)
                            Undo_AddChannel.States.Add(Undo_Channel)
                        End If

                        Undo_AddChannel.States.Add(undo_VideoFile)
                        Undo_AddChannel.States.Add(undo_MultiChn)
                        Project.Undo.AddUndo(Undo_AddChannel)

                        Project.RaiseEvent_ProjectLengthChanged(Me)
                        ' Assigning the function name sets the return value; paths that never
                        ' reach here return the default False.
                        AddVideoFile = True
                    End If
                End With
            Else
                MsgBox("Error parsing result", MsgBoxStyle.Critical, "Add video file")
            End If
        End If
        ' The temp file is removed on every path that gets this far, and a failed delete is
        ' ignored.
        Try : IO.File.Delete(TempFilePath) : Catch ex As Exception : End Try

        Try : GlobalDefinitions.RuntimeSettings.frmMainObj.Focus() : Catch ex As Exception : End Try
    End Function

    ''' <summary>
    ''' Tries four-letter prefixes from "AAAA-" to "ZZZZ-" in order, character codes 65 to 90 being
    ''' the uppercase ASCII letters. It returns the first prefix with no matching .jpg in the
    ''' folder. A listing error counts as free. Example: with AAAA-*.jpg present and no AAAB- files,
    ''' "AAAB-" is returned. An empty string comes back only if all 456976 prefixes are taken.
    ''' </summary>
    Private Function AddVideoFile_GetFilePrefix(WorkPath As String) As String
        If Right(WorkPath, 1) <> "\" Then WorkPath &= "\"
        For CK1 As Integer = 65 To 90
            For CK2 As Integer = 65 To 90
                For CK3 As Integer = 65 To 90
                    For CK4 As Integer = 65 To 90
                        Dim wFile As String = Chr(CK1) & Chr(CK2) & Chr(CK3) & Chr(CK4) & "-"
                        Dim FileList As ObjectModel.ReadOnlyCollection(Of String)
                        Try
                            FileList = My.Computer.FileSystem.GetFiles(WorkPath,
                                                                       FileIO.SearchOption.SearchTopLevelOnly,
                                                                       wFile & "*.jpg")
                        Catch ex As Exception
                            FileList = Nothing
                        End Try
                        If FileList Is Nothing Then Return wFile
                        If FileList.Count = 0 Then Return wFile
                    Next
                Next
            Next
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A ChannelID of 0 scans every audio channel. GetRange makes shallow copies of the channel and
    ''' event lists, so the loops enumerate snapshots. An event matches when BeatN lies within its
    ''' start and engine-computed end beats, both ends inclusive.
    ''' </summary>
    Public Function GetEventsAtBeatN(BeatN As Double, ByVal ChannelID As Long) As List(Of EventReference)
        'Find events with requested BeatN and return them
        Dim Res As New List(Of EventReference)
        Dim ChList As List(Of AudioChannel) = Project.AudioChannels.GetRange(0, Project.AudioChannels.Count)
        For Each Chn As AudioChannel In ChList
            If ChannelID = Chn.ID OrElse ChannelID = 0 Then
                With Chn.AudioEngineEvents
                    Dim Elist As List(Of AudioEngine.WaveEventClass) = .EventsList.GetRange(0, .EventsList.Count)
                    For Each wEvent As AudioEngine.WaveEventClass In Elist
                        Dim BeatP As Double = wEvent.BeatPos
                        Dim EndBeatP As Double = wEvent.GetEndBeatN(Project.AudioEngineOBJ.MidiClock, 0)
                        If BeatP <= BeatN AndAlso EndBeatP >= BeatN Then
                            Res.Add(New EventReference(Chn.ID, wEvent.ID, wEvent))
                        End If
                    Next
                End With
            End If
        Next
        Return Res
    End Function

    ''' <summary>
    ''' Reports the fade-in and fade-out lengths in ms shared by all given clips, or Nothing for a
    ''' side where clips differ or when the list is empty. Example: fade-ins of 500, 500 and 300 ms
    ''' return Nothing for the fade-in. IDs are resolved with FindEvent across audio channels only,
    ''' so each must belong to a wave event.
    ''' </summary>
    Public Sub GetSelectedClipsFadeTimes(wFoundClipsID As List(Of Long), ByRef FadeInTimeMS As Integer?, ByRef FadeOutTimeMS As Integer?)
        Dim FadeInVary, FadeOutVary As Boolean
        Dim FadeIn As Integer?
        Dim FadeOut As Integer?
        Dim wMClock As AudioEngine.MidiClock = Project.AudioEngineOBJ.MidiClock
        For Each wID As Long In wFoundClipsID
            Dim wEvent As AudioEngine.WaveEventClass = CType(Project.Util.FindEvent(wID, 0, True), AudioEngine.WaveEventClass)
            Dim tmpFadeIn, tmpFadeOut As Integer
            If FadeInVary = False Then
                If wEvent.FadeIN_LengthBeats > 0 Then
                    ' Fade-in ms is the sample distance from the clip start to start plus the fade
                    ' length in beats, divided by the sample rate, times 1000 and rounded.
                    tmpFadeIn = Math.Round((wMClock.GetSample_From_BeatN(wEvent.BeatPos + wEvent.FadeIN_LengthBeats, 0) -
                                 wMClock.GetSample_From_BeatN(wEvent.BeatPos, 0)) / wMClock.SampleRate * 1000.0)
                Else
                    tmpFadeIn = 0
                End If
            End If
            If FadeOutVary = False Then
                If wEvent.FadeOUT_LengthBeats > 0 Then
                    ' The clip end is found in samples, from the start sample plus LengthMS worth
                    ' of samples, and converted back to a beat. The fade-out is measured backwards
                    ' from that end.
                    Dim xEndDS As Long = wMClock.GetSample_From_BeatN(wEvent.BeatPos, 0) + wEvent.LengthMS * wMClock.SampleRate / 1000.0
                    Dim xEndBeatN As Double = wMClock.GetBeatN_From_Sample(xEndDS, 0)
                    tmpFadeOut = Math.Round((wMClock.GetSample_From_BeatN(xEndBeatN, 0) -
                                 wMClock.GetSample_From_BeatN(xEndBeatN - wEvent.FadeOUT_LengthBeats, 0)) / wMClock.SampleRate * 1000.0)
                Else
                    tmpFadeOut = 0
                End If
            End If
            ' Once both sides vary nothing more can change, so the loop stops. A side that already
            ' varies is no longer recomputed.
            If FadeInVary And FadeOutVary Then Exit For
            If Not FadeIn.HasValue Then
                FadeIn = tmpFadeIn
            ElseIf FadeIn <> tmpFadeIn Then
                FadeInVary = True
            End If
            If Not FadeOut.HasValue Then
                FadeOut = tmpFadeOut
            ElseIf FadeOut <> tmpFadeOut Then
                FadeOutVary = True
            End If
        Next
        wMClock = Nothing
        If FadeInVary Then FadeIn = Nothing
        If FadeOutVary Then FadeOut = Nothing
        FadeInTimeMS = FadeIn
        FadeOutTimeMS = FadeOut
    End Sub

    ''' <summary>
    ''' Values below 2000 show as whole milliseconds; larger ones show seconds rounded to two
    ''' decimals. Example: 1999 gives "1999 ms" and 2500 gives "2.5 s", with the decimal mark from
    ''' the current culture.
    ''' </summary>
    Public Function GetSecsOrMS_Caption(ByVal ms As Integer) As String
        If ms < 2000 Then
            Return ms & " ms"
        Else
            Return Math.Round(ms / 1000.0, 2) & " s"
        End If
    End Function

    ''' <summary>
    ''' Parses a number followed by a unit of "ms", "s" or "sec", case-insensitive. Examples: "250
    ''' ms" gives 250, "1,5 s" gives 1500 and "2sec" gives 2000. Text with no unit, or with any
    ''' other unit, gives Nothing.
    ''' </summary>
    Public Function ConvertSecsOrMS_To_IntMS(text As String) As Integer?
        text = Trim(text)
        Dim wValStr As String = GetTextLeftNumericPart(text, True)
        ' LenDif counts the characters not in the collected number. The unit is taken as that many
        ' characters from the end, which is the text after the number when the number starts the
        ' string.
        Dim LenDif As Integer = text.Length - wValStr.Length
        If LenDif = 0 Then Return Nothing
        Dim TimeCode As String = LCase(Trim(Right(text, LenDif)))
        If TimeCode = "ms" Then
            ' Val always reads "." as the decimal point, and GetTextLeftNumericPart turns "," into
            ' ".", so either mark is accepted.
            Return Int(Val(wValStr))
        ElseIf TimeCode = "s" OrElse TimeCode = "sec" Then
            Return Val(wValStr) * 1000
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Skips characters before the first digit, then collects digits and, when allowed, one "." or
    ''' "," stored as ".". It stops at the next other character. A "-" directly before the first
    ''' digit becomes the sign. Examples: "-1,25s" gives "-1.25" and "12.5.3" gives "12.5".
    ''' </summary>
    Private Function GetTextLeftNumericPart(text As String, ByVal AllowPeriod As Boolean) As String
        Dim FoundNumber As Boolean = False
        Dim FoundPeriod As Boolean = False
        Dim wText As String = ""
        Dim LastChr As Char, wChr As Char
        For CK As Integer = 0 To text.Length - 1
            wChr = text.Chars(CK)
            If IsNumeric(wChr) Then
                If CStr(LastChr) = "-" Then wText = LastChr
                wText &= CStr(wChr)
                FoundNumber = True
            Else
                If FoundNumber Then
                    If (wChr = "." OrElse wChr = ",") AndAlso (AllowPeriod And Not FoundPeriod) Then
                        wText &= "."
                        FoundPeriod = True
                    Else
                        Exit For
                    End If
                End If
            End If
            LastChr = wChr
        Next
        Return wText
    End Function

    ''' <summary>
    ''' Every item in Project.Channels must implement iChannelCommonProperties for the conversion to
    ''' work.
    ''' </summary>
    Public ReadOnly Property TotalSelectedChannels() As Integer
        Get
            Dim Total As Integer = 0
            For Each wObj In Project.Channels
                Dim wChn As iChannelCommonProperties = wObj
                If wChn.Selected Then Total += 1
            Next
            Return Total
        End Get
    End Property

    ''' <summary>
    ''' Pairs an audio event with its channel and event IDs. GetEventsAtBeatN fills all three
    ''' fields; the empty constructor leaves them at their defaults, so HasEventObj is False until
    ''' EventOBJ is set.
    ''' </summary>
    Public Class EventReference
        Public EventID As Long, ChannelID As Long
        Public EventOBJ As AudioEngine.WaveEventClass
        Sub New(ChannelID As Long, EventID As Long, EventOBJ As AudioEngine.WaveEventClass)
            Me.EventID = EventID
            Me.ChannelID = ChannelID
            Me.EventOBJ = EventOBJ
        End Sub
        Sub New()
        End Sub
        Public ReadOnly Property HasEventObj As Boolean
            Get
                Return (EventOBJ Is Nothing) = False
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Progress surface used by cleanup: CleanUp writes the current file and a counter to Label1
    ''' and Label2, and CleanUp_VideoSnaps shows its deleted-snapshot count in Label3 and Label4.
    ''' </summary>
    Public Interface ifrmCleanUp
        ReadOnly Property Label1 As System.Windows.Forms.Label
        ReadOnly Property Label2 As System.Windows.Forms.Label
        ReadOnly Property Label3 As System.Windows.Forms.Label
        ReadOnly Property Label4 As System.Windows.Forms.Label
    End Interface
End Class
