''' <summary>
''' Mixes wave clip events into one two-channel float buffer, placing each clip on the timeline by
''' converting its beat position to samples through MidiClock. Editors lock the list, change
''' EventsList, then unlock. Unlocking recomputes fades and resorts the list. Once Init has run, it
''' also refills PlaybackEventList and rebuilds each event's FileInput, GeneralConnector and
''' AudioClipFXConnector chain under SyncLockOBJ. Init needs MidiClock and must run before requests.
''' RequestData_Internal starts its scan at a cursor set by Seek, keeps the clips that overlap the
''' block in ActiveEvents, then fades them and sums them into Buffer.
''' </summary>
Public Class AudioEventsData
    Inherits DataFlow_ParentClass
    Implements iEventsCommonFunctions

    ''' <summary>
    ''' Editable list. Playback reads PlaybackEventList instead, which is refilled from this list
    ''' only in Init and UnLockEventList.
    ''' </summary>
    Public EventsList As New List(Of WaveEventClass)
    Private PlaybackEventList As New List(Of WaveEventClass)
    Public MidiClock As MidiClock
    Public Bypass As Boolean
    ''' <summary>
    ''' Per-event playback state, filled by Init_EventObj. Its sample positions are in the wave
    ''' file's own sample timeline, not the song timeline.
    ''' </summary>
    Private Class ActiveEventClass
        Public SrcEvent As WaveEventClass
        Public EventID As Long
        Public ConnectorOBJ As GeneralConnector
        Public FileInputOBJ As FileInput
        Public AudioFXOBJ As AudioClipFXConnector

        Public GainFactor As Double

        Public SubSampleN As Long
        Public EndSampleN As Long
        Public Remove As Boolean
        Public JustAdded As Boolean
        Public EventSamplePos As Integer

        Public FadeInEndSample As Long
        Public FadeOutStartSample As Long
        Public WaveStartSample As Long
        Public FadeInAddFactor As Double
        Public FadeOutAddFactor As Double

        Public Selected As Boolean
    End Class
    ''' <summary>
    ''' Linear search by ID that returns Nothing when there is no match. Seek and
    ''' RequestData_Internal use the result directly, so every playback event needs an object from
    ''' CreateEventObjs.
    ''' </summary>
    Private Function Get_EventObj(ByVal EventID As Long) As ActiveEventClass
        For Each i In EventObjs
            If i.EventID = EventID Then Return i
        Next
        Return Nothing
    End Function

    Private SampleRate As Integer
    Private BufferEmpty As Boolean
    Private wBufferSize As Integer
    Private EventListLocked As Boolean

    Private wMaxEventLengthID As Long
    Private wChannelLength As Double
    Private Initialized As Boolean = False

    ''' <summary>
    ''' Fixes the output format at 32-bit float with two separate channels. Buffer sizes and sample
    ''' positions still wait for Init.
    ''' </summary>
    Sub New(ByVal SampleRate As Integer, ByVal wMidiClock As MidiClock)
        Me.DataInfo.BitsPerSamples = 32
        Me.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        Me.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        Me.DataInfo.SampleDataMode = SampleDataMode_Enum.Float

        Me.DataInfo.SampleRate = SampleRate
        Me.ObjectType = AudioDataFlow_ObjEnum.DiskReader
        Me.MidiClock = wMidiClock
        Me.TotalChannels = 2
        Me.ObjectID = AE.IDCounter
    End Sub
    ''' <summary>
    ''' Starts only objects that are not started yet, so the call from UnLockEventList starts just
    ''' the newly built chains. The first failure stops the loop and copies its ErrorString.
    ''' </summary>
    Public Overrides Function Start() As Boolean
        Started = True

        Dim i As ActiveEventClass

        For Each i In EventObjs
            If i.ConnectorOBJ.WasStarted = False Then
                If i.ConnectorOBJ.Start() = False Then
                    Me.ErrorString = i.ConnectorOBJ.ErrorString
                    Return False
                End If
            End If

            If i.AudioFXOBJ.WasStarted = False Then
                If i.AudioFXOBJ.Start = False Then
                    Me.ErrorString = i.AudioFXOBJ.ErrorString
                    Return False
                End If
            End If
        Next

        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        Started = False
        Return MyBase.Stop()
    End Function
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If Me.MidiClock Is Nothing Then Throw New Exception("AudioEventsData::Init - MidiClock not set")

        SampleRate = EngineSampleRate
        wBufferSize = BufferSize_Samples
        ' Seek and RequestData_Internal stop scanning at the first clip past their target, which
        ' only works if the sorted order follows start position.
        EventsList.Sort()
        CalculateEventsFadeTime()
        CopyEventListToPlaybackList()
        If CreateEventObjs(EngineSampleRate, BufferSize_Samples, True) = False Then Return False

        BufferEmpty = True
        ' Holds two channels back to back, each wBufferSize samples long. AddAudioDataToBuffer
        ' writes the second channel from offset wBufferSize.
        ReDim Buffer(BufferSize_Samples * TotalChannels - 1)
        ' -1 keeps the first request from hitting the same-sample shortcut in
        ' RequestData_Internal.
        LastRequestedSample = -1
        Seek(StartSampleN)

        Initialized = True
        Return True
    End Function
    Public Overrides Function Free(TemporaryRelease As Boolean) As Boolean
        Initialized = False
        Return MyBase.Free(TemporaryRelease)
    End Function
    Private EventObjs As New List(Of ActiveEventClass)
    ''' <summary>
    ''' Reuses existing objects by event ID, so unchanged clips keep their chain. New IDs get a
    ''' FileInput feeding a GeneralConnector feeding an AudioClipFXConnector. With InitMode True
    ''' (from Init), the first FX init failure aborts and sets ErrorString. With False (from
    ''' unlock), failures are ignored. Objects whose IDs left the playback list are freed at the
    ''' end.
    ''' </summary>
    Private Function CreateEventObjs(ByVal EngineSampleRate As Integer, ByVal BufferSize_Samples As Integer, ByVal InitMode As Boolean) As Boolean
        For Each e In PlaybackEventList
            Dim EV As ActiveEventClass = Get_EventObj(e.ID)

            If EV Is Nothing Then
                EV = New ActiveEventClass
                EV.EventID = e.ID
                EV.ConnectorOBJ = New GeneralConnector(EngineSampleRate)
                EV.FileInputOBJ = New FileInput()
                EV.AudioFXOBJ = New AudioClipFXConnector(EngineSampleRate)
                EV.AudioFXOBJ.FXSettingsOBJ = e.FXSettings
                EV.FileInputOBJ.FilePath = e.FilePath
                EV.ConnectorOBJ.InputObj = EV.FileInputOBJ
                EV.AudioFXOBJ.InputObj = EV.ConnectorOBJ

                EventObjs.Add(EV)
            End If

            ' Points at the playback copy, so the Muted check in RequestData_Internal sees the
            ' state taken at the last Init or unlock.
            EV.SrcEvent = e

            If EV.AudioFXOBJ.FXSettingsOBJ IsNot e.FXSettings Then
                EV.AudioFXOBJ.FXSettingsOBJ = e.FXSettings
            End If

            Init_EventObj(e, EV)

            If InitMode = True Then
                ' Initialises the whole chain, positioned at the clip's first file sample.
                If EV.AudioFXOBJ.Init(EV.WaveStartSample, BufferSize_Samples, EngineSampleRate, True) = False Then
                    ErrorString = EV.AudioFXOBJ.ErrorString
                    Return False
                End If
            Else
                EV.AudioFXOBJ.Init(EV.WaveStartSample, BufferSize_Samples, EngineSampleRate, True)
            End If

        Next

        FreeUnusedEventsObjs()
        Return True
    End Function
    Public Function GetSelectedEventsIDs() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs
        Dim fList As New List(Of Long)

        For Each i In EventsList
            If i.Selected = True Then fList.Add(i.ID)
        Next

        Return fList
    End Function
    Public Function GetSelectedEventsIDs_Sorted() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs_Sorted
        Dim fList As New List(Of WaveEventClass)

        For Each i In EventsList
            If i.Selected = True Then fList.Add(i)
        Next

        fList.Sort()
        Dim fList2 As New List(Of Long)
        For Each i In fList
            fList2.Add(i.ID)
        Next

        Return fList2
    End Function
    ''' <summary>
    ''' Only sets the flag. AddEvent and RemoveEvent refuse to run without it.
    ''' </summary>
    Public Sub LockEventList() Implements iEventsCommonFunctions.LockEventList
        EventListLocked = True
    End Sub
    ''' <summary>
    ''' Returns at once without a preceding lock. The rebuild runs under SyncLockOBJ so it does not
    ''' interleave with other code holding that lock. Seek(LastRequestedSample) then restores the
    ''' cursor at the last played position, and Start starts the new chains. The channel length is
    ''' recomputed even before Init.
    ''' </summary>
    Public Sub UnLockEventList() Implements iEventsCommonFunctions.UnLockEventList
        If EventListLocked = False Then Return

        CalculateEventsFadeTime()

        EventsList.Sort()

        If Initialized = True Then
            SyncLock SyncLockOBJ
                CopyEventListToPlaybackList()
                CreateEventObjs(SampleRate, wBufferSize, False)
                Seek(LastRequestedSample)
                Start()
            End SyncLock
        End If

        CalculateMaxEventLength()

        EventListLocked = False
    End Sub
    ''' <summary>
    ''' Converts beat-based fade lengths to milliseconds through MidiClock, so tempo changes affect
    ''' them. Fade-in is measured forward from BeatPos. Fade-out first finds the end beat from the
    ''' start sample plus LengthMS, then measures back. Example: if beats 4 and 5 map to samples
    ''' 96000 and 120000 at 48000 Hz, a one-beat fade-in from beat 4 is 24000 / 48000 * 1000 = 500
    ''' ms.
    ''' </summary>
    Private Sub CalculateEventsFadeTime()
        Dim fxBeatN As Double
        Dim fxSampleN As Long
        Dim MidiClock As MidiClock = Me.MidiClock

        For Each e In EventsList
            If e.FadeIN_LengthBeats > 0 Then
                e.FadeIN_LengthMS = (MidiClock.GetSample_From_BeatN((e.BeatPos + e.FadeIN_LengthBeats), 0) - MidiClock.GetSample_From_BeatN(e.BeatPos, 0)) / MidiClock.SampleRate * 1000
            Else
                e.FadeIN_LengthMS = 0
            End If

            If e.FadeOUT_LengthBeats > 0 Then
                fxSampleN = MidiClock.GetSample_From_BeatN(e.BeatPos, 0) + e.LengthMS * MidiClock.SampleRate / 1000
                fxBeatN = MidiClock.GetBeatN_From_Sample(fxSampleN, 0)

                e.FadeOUT_LengthMS = (MidiClock.GetSample_From_BeatN(fxBeatN, 0) - MidiClock.GetSample_From_BeatN((fxBeatN - e.FadeOUT_LengthBeats), 0)) / MidiClock.SampleRate * 1000
            Else
                e.FadeOUT_LengthMS = 0
            End If
        Next
    End Sub
    Private Sub CopyEventListToPlaybackList()
        PlaybackEventList.Clear()

        For i = 0 To EventsList.Count - 1
            PlaybackEventList.Add(EventsList(i).Clone)
        Next
    End Sub
    ''' <summary>
    ''' Turns millisecond fields into file-sample positions and per-sample fade steps.
    ''' </summary>
    Private Sub Init_EventObj(ByVal SrcEvent As WaveEventClass, ByRef EvObj As ActiveEventClass)
        Dim ClipStartSample As Long = MidiClock.GetSample_From_BeatN(SrcEvent.BeatPos, 0)
        Dim WaveStartSample As Integer = MS_to_Samples(SrcEvent.StartSampleMS)

        With EvObj
            ' Adding this to a timeline sample gives the file sample. Example: clip at timeline
            ' sample 48000 and wave start 1000 give -47000, so timeline 48500 reads file sample
            ' 1500.
            .SubSampleN = -(ClipStartSample - WaveStartSample)


            .EndSampleN = MS_to_Samples(SrcEvent.EndSampleMS)

            'FadeIn
            Dim FadeInLength_samples As Long = MS_to_Samples(SrcEvent.FadeIN_LengthMS)
            Dim FadeOutLength_samples As Long = MS_to_Samples(SrcEvent.FadeOUT_LengthMS)

            ' Example: a 10 ms fade at 48000 Hz is 480 samples. With wave start 1000, the fade
            ' ends at 1480 and each sample adds a step of 1/480.
            If FadeInLength_samples > 0 Then
                .FadeInEndSample = WaveStartSample + FadeInLength_samples
            Else
                .FadeInEndSample = -1
            End If
            If FadeOutLength_samples > 0 Then
                .FadeOutStartSample = .EndSampleN - FadeOutLength_samples
                .FadeOutAddFactor = 1 / FadeOutLength_samples
            Else
                ' RequestData_Internal trims each read to end at or before EndSampleN. Placing the
                ' start 1000 samples beyond that means the fade-out test never fires.
                .FadeOutStartSample = .EndSampleN + 1000
                .FadeOutAddFactor = 0
            End If
            .WaveStartSample = WaveStartSample

            If FadeInLength_samples > 0 Then
                .FadeInAddFactor = 1 / FadeInLength_samples
            Else
                .FadeInAddFactor = 0
            End If

            .GainFactor = dB_Functions.Get_Factor_from_dB(SrcEvent.Gain)

            .Remove = False
            .JustAdded = False
        End With
    End Sub
    Private PlayBack_SeekI As Integer
    Private ActiveEvents As New List(Of ActiveEventClass)
    ''' <summary>
    ''' Clears the active clips and recomputes the scan cursor. If SampleN lies before a clip start,
    ''' the cursor goes to the previous index (or 0), so RequestData_Internal rescans a clip that
    ''' may already be playing. If SampleN lies inside a clip, that clip's file input is moved to
    ''' the matching file sample and the cursor points at it. If no clip matches, the flags are
    ''' reset and the cursor ends at Count, which RequestData_Internal reports as the end.
    ''' </summary>
    Public Sub Seek(ByVal SampleN As Long)
        ActiveEvents.Clear()
        PlayBack_SeekI = -1

        Dim i As Integer
        Dim ClipStartPos As Long

        For i = 0 To PlaybackEventList.Count - 1
            Dim CurEvent As WaveEventClass = PlaybackEventList(i)
            ClipStartPos = MidiClock.GetSample_From_BeatN(CurEvent.BeatPos, 0)

            If SampleN <= ClipStartPos And PlayBack_SeekI = -1 Then
                If i <> 0 Then
                    PlayBack_SeekI = i - 1
                Else
                    PlayBack_SeekI = 0
                End If

                Exit Sub
            ElseIf SampleN >= ClipStartPos And SampleN < ClipStartPos + MS_to_Samples(CurEvent.LengthMS) Then
                With Get_EventObj(CurEvent.ID)
                    .FileInputOBJ.Seek(SampleN + .SubSampleN)
                End With

                If PlayBack_SeekI = -1 Then
                    PlayBack_SeekI = i
                    Exit Sub
                End If
            End If

            CurEvent = Nothing
        Next

        For Each t In EventObjs
            t.Remove = False
            t.JustAdded = False
        Next

        PlayBack_SeekI = i
    End Sub
    ''' <summary>
    ''' Example: 10 ms at 48000 Hz gives 480. CLng rounds to the nearest whole number.
    ''' </summary>
    Private Function MS_to_Samples(ByVal ms As Double) As Long
        Return CLng((ms) * (SampleRate / 1000))
    End Function
    ''' <summary>
    ''' Each removal restarts the scan because RemoveAt shifts the later indices. Each chain is
    ''' freed before its object is dropped.
    ''' </summary>
    Private Sub FreeUnusedEventsObjs()
        Dim BreakIndex As Integer = 0

        While BreakIndex <> -1
            BreakIndex = -1

            For fi = 0 To EventObjs.Count - 1
                Dim Found As Boolean = False

                For Each i In PlaybackEventList
                    If i.ID = EventObjs(fi).EventID Then
                        Found = True
                    End If
                Next

                If Found = False Then BreakIndex = fi : Exit For
            Next

            If BreakIndex <> -1 Then
                EventObjs(BreakIndex).AudioFXOBJ.Free(False)
                EventObjs.RemoveAt(BreakIndex)
            End If
        End While
    End Sub
    ''' <summary>
    ''' Repeating the last CurSampleN returns Valid and leaves Buffer untouched. An earlier sample
    ''' reseeks, but a forward jump does not.
    ''' </summary>
    Protected Overrides Function RequestData_Internal(ByVal CurSampleN As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        If Bypass Then
            Return RequestDataResult.ChannelDisabled
        End If

        If CurSampleN = LastRequestedSample Then
            Return RequestDataResult.Valid
        ElseIf CurSampleN < LastRequestedSample Then
            Seek(CurSampleN)
        End If

        LastRequestedSample = CurSampleN

        ' A clip already playing at CurSampleN joins with no offset. A clip starting inside the
        ' block joins as JustAdded. The first clip starting at or after the block end stops the
        ' scan. The cursor moves past every clip that is added.
        For i = PlayBack_SeekI To PlaybackEventList.Count - 1
            Dim CurEvent As WaveEventClass = PlaybackEventList(i)
            Dim CurEventObj As ActiveEventClass = Get_EventObj(CurEvent.ID)

            Dim ClipStartPos = MidiClock.GetSample_From_BeatN(CurEvent.BeatPos, 0)
            ' The played length is EndSampleN minus WaveStartSample, measured from the clip start.
            Dim ClipEndPos = ClipStartPos + CurEventObj.EndSampleN - CurEventObj.WaveStartSample

            If ClipStartPos <= CurSampleN And ClipEndPos > CurSampleN Then
                ActiveEvents.Add(CurEventObj)
                CurEventObj.JustAdded = False
                CurEventObj.EventSamplePos = ClipStartPos
                PlayBack_SeekI = i + 1
            ElseIf ClipStartPos >= CurSampleN Then
                If ClipStartPos < CurSampleN + RequestedSamples Then
                    ActiveEvents.Add(CurEventObj)
                    CurEventObj.JustAdded = True
                    CurEventObj.EventSamplePos = ClipStartPos
                    PlayBack_SeekI = i + 1
                Else
                    Exit For
                End If
            End If

            CurEvent = Nothing
        Next

        Dim FoundRemove As Boolean = False
        Dim RequestedDataOK As Boolean = False

        For Each fActiveClip In ActiveEvents
            With fActiveClip
                Dim JustAdded_Skip As Integer = 0
                ' Example: a 1024-sample block at 10000 with a clip starting at 10300 gives a skip
                ' of 300. The clip then reads 724 samples and writes them from buffer index 300.
                If .JustAdded = True Then
                    JustAdded_Skip = .EventSamplePos - CurSampleN
                    .JustAdded = False
                End If

                Dim FileStartSample As Long = CurSampleN + .SubSampleN + JustAdded_Skip
                Dim ReqSamples As Integer = RequestedSamples - JustAdded_Skip
                ' Block end in file samples. Example: EndSampleN 5000 and Sample_End 5200 trim 200
                ' samples.
                Dim Sample_End As Long = CurSampleN + .SubSampleN + RequestedSamples

                If Sample_End > .EndSampleN Then
                    ' The clip ends inside this block, so only the samples up to its end play.
                    ' Removal is deferred until after the loop, because ActiveEvents cannot change
                    ' while For Each walks it.
                    ReqSamples -= CInt(Sample_End - .EndSampleN)
                    fActiveClip.Remove = True
                    FoundRemove = True
                End If

                ' ReqSamples can reach zero or less when the clip's end lies before the block. In
                ' that case the clip is only flagged for removal.
                If ReqSamples > 0 AndAlso .AudioFXOBJ.RequestData(FileStartSample, ReqSamples) = RequestDataResult.Valid Then
                    ''Fade-in effect
                    If .FadeInEndSample > 0 AndAlso .FadeInEndSample > FileStartSample Then
                        ' Starting gain is the progress since the wave start times the step.
                        ' Example: file sample 1240, start 1000 and step 1/480 give 0.5.
                        DoFadeIn(.AudioFXOBJ.Buffer, ReqSamples, (FileStartSample - .WaveStartSample) * .FadeInAddFactor, .FadeInAddFactor)
                    End If
                    ''Fade-out effect, also when it starts inside this block
                    If FileStartSample + ReqSamples > .FadeOutStartSample Then
                        ' When the fade starts later in this block, this factor exceeds 1.
                        ' DoFadeOut holds it at 1 until it falls below.
                        DoFadeOut(.AudioFXOBJ.Buffer, ReqSamples, 1 - (FileStartSample - .FadeOutStartSample) * .FadeOutAddFactor, .FadeOutAddFactor)
                    End If

                    If .SrcEvent.Muted = False Then
                        ' The first unmuted clip overwrites Buffer and later ones add to it. Muted
                        ' clips are still read, so their chains keep advancing.
                        AddAudioDataToBuffer(.AudioFXOBJ.Buffer, ReqSamples, Not RequestedDataOK, JustAdded_Skip, .GainFactor)
                        RequestedDataOK = True
                    End If
                End If
            End With
        Next

        ' Removes flagged clips one per pass, rescanning after each RemoveAt.
        While FoundRemove = True
            Dim i As Integer = -1
            For fi = 0 To ActiveEvents.Count - 1
                If ActiveEvents(fi).Remove = True Then i = fi : Exit For
            Next

            If i <> -1 Then
                ActiveEvents.RemoveAt(i)
            Else
                FoundRemove = False
            End If
        End While

        ' Valid when any clip wrote data. EndReached is decided against EventsList.Count.
        ' Otherwise Buffer is zeroed once and stays marked empty.
        If RequestedDataOK = True Then
            BufferEmpty = False
            Return RequestDataResult.Valid
        ElseIf PlayBack_SeekI >= EventsList.Count Then
            Return RequestDataResult.EndReached
        Else
            If Not BufferEmpty Then
                Array.Clear(Buffer, 0, Buffer.Count)
                BufferEmpty = True
            End If
            Return RequestDataResult.DataNotAvailable
        End If
    End Function
    ''' <summary>
    ''' The source holds two channels of RequestedSamples each, back to back. The gain rises
    ''' linearly by AddFactor per frame and stays at 1 once the fade ends inside the block.
    ''' </summary>
    Public Sub DoFadeIn(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal CurFactor As Double, ByVal AddFactor As Double)
        For i = 0 To RequestedSamples - 1
            Dim F As Double = Math.Min(1, CurFactor)
            wBuffer(i) = wBuffer(i) * F
            wBuffer(i + RequestedSamples) = wBuffer(i + RequestedSamples) * F

            CurFactor += AddFactor
        Next
    End Sub
    ''' <summary>
    ''' Same layout as DoFadeIn. The gain stays at 1 until the fade starts, then falls linearly by
    ''' AddFactor per frame.
    ''' </summary>
    Public Sub DoFadeOut(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal CurFactor As Double, ByVal AddFactor As Double)
        For i = 0 To RequestedSamples - 1
            ' Also clamped at 0, so frames after the fade end stay silent instead of flipping
            ' sign.
            Dim F As Double = Math.Max(0, Math.Min(1, CurFactor))
            wBuffer(i) = wBuffer(i) * F
            wBuffer(i + RequestedSamples) = wBuffer(i + RequestedSamples) * F

            CurFactor -= AddFactor
        Next
    End Sub
    ''' <summary>
    ''' Supports two channels only. Source channels sit at 0 and RequestedSamples, destination
    ''' channels at 0 and wBufferSize, both shifted by ShiftSamples. On the first copy, a partial
    ''' block clears old data first so the unwritten samples are silent.
    ''' </summary>
    Private Sub AddAudioDataToBuffer(ByRef wBuffer() As Single, ByVal RequestedSamples As Integer, ByVal FirstCopy As Boolean, ByVal ShiftSamples As Integer, ByVal GainFactor As Double)
        If Me.TotalChannels = 2 Then
            Dim i As Integer

            If FirstCopy = True Then
                'Erste Daten kopieren
                If RequestedSamples < wBufferSize And BufferEmpty = False Then
                    Array.Clear(Buffer, 0, Buffer.Count)
                End If
                For i = 0 To RequestedSamples - 1
                    Me.Buffer(i + ShiftSamples) = wBuffer(i) * GainFactor
                    Me.Buffer(i + wBufferSize + ShiftSamples) = wBuffer(i + RequestedSamples) * GainFactor
                Next
            Else
                'Nachfolgende daten addieren
                For i = 0 To RequestedSamples - 1
                    Me.Buffer(i + ShiftSamples) = Me.Buffer(i + ShiftSamples) + wBuffer(i) * GainFactor
                    Me.Buffer(i + wBufferSize + ShiftSamples) = Me.Buffer(i + wBufferSize + ShiftSamples) + wBuffer(i + RequestedSamples) * GainFactor
                Next
            End If
        Else
            Throw New Exception("AudioEventsData::AddAudioDataToBuffer - Invalid channel number")
        End If
    End Sub
    Public Function GetEvent(ByVal ID As Long) As Object Implements iEventsCommonFunctions.GetEvent
        For Each i In EventsList
            If i.ID = ID Then Return i
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Changes only EventsList, and playback sees it after the next unlock. An unknown ID leaves
    ''' the list unchanged.
    ''' </summary>
    Public Sub ReplaceEvent(ByVal ID As Long, ByVal newEvent As WaveEventClass)
        Dim i As Integer = 0

        For Each cItem In EventsList
            If cItem.ID = ID Then EventsList(i) = newEvent : Return

            i += 1
        Next
    End Sub
    ''' <summary>
    ''' Records the longest event's ID and the latest end over all events (start ms plus LengthMS),
    ''' converted back to a beat for ChannelLength.
    ''' </summary>
    Private Sub CalculateMaxEventLength()
        Dim d As Long = 0
        Dim e As Long = 0
        Dim II As Integer

        For Each i In EventsList
            If i.LengthMS > d Then
                d = i.LengthMS
                wMaxEventLengthID = i.ID
            End If

            Dim StartSampleMS As Double = MidiClock.GetSample_From_BeatN(i.BeatPos, II) / AE.SampleRate * 1000

            If i.LengthMS + StartSampleMS > e Then
                e = i.LengthMS + StartSampleMS
            End If
        Next

        wChannelLength = MidiClock.GetBeatN_From_Sample(e * AE.SampleRate / 1000, 0)
    End Sub
    Public ReadOnly Property MaxEventLength() As Double Implements iEventsCommonFunctions.MaxEventLength
        Get
            Throw New Exception("AudioEventsData::MaxEventLength - Function not ready")
        End Get
    End Property
    Public ReadOnly Property ChannelLength() As Double Implements iEventsCommonFunctions.ChannelLength
        Get
            ' Zero until the first UnLockEventList, because only CalculateMaxEventLength sets it.
            Return wChannelLength
        End Get
    End Property
    Public Sub AddEvent(ByVal wEvent As WaveEventClass)
        If EventListLocked = False Then Throw New Exception("AudioEventsData::AddAudioEvent - List not locked")

        EventsList.Add(wEvent)
    End Sub
    ''' <summary>
    ''' Removes only the first event with this ID. No match leaves the list unchanged.
    ''' </summary>
    Public Sub RemoveEvent(ByVal EventID As Long)
        If EventListLocked = False Then Throw New Exception("AudioEventsData::RemoveAudioEvent - List not locked")

        For i = 0 To EventsList.Count - 1
            Dim cItem As WaveEventClass = EventsList(i)

            If cItem.ID = EventID Then
                EventsList.RemoveAt(i)
                Return
            End If
        Next
    End Sub
    Public Sub ClearSelection() Implements iEventsCommonFunctions.ClearSelection
        For Each i In EventsList
            i.Selected = False
        Next
    End Sub
End Class
