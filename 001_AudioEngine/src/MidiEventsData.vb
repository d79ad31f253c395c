''' <summary>
''' The MIDI events of a track. Notes are note-on events with a Length in beats; for each block the
''' events inside it become RawEvents at their sample offset, and the note-offs follow at the end of
''' each note. Edits go to MidiEvents between LockEventList and UnLockEventList; playback reads a
''' sorted copy taken on unlock.
''' </summary>
Public Class MidiEventsData
    Inherits MidiDataFlow_ParentClass
    Implements iEventsCommonFunctions

    ''' <summary>
    ''' The list that edits change. It is sorted only by UnLockEventList, and AddEvent appends at
    ''' the end, so between edits it can be out of order. That is why the lookups and the length
    ''' properties scan all of it rather than relying on order.
    ''' </summary>
    Public MidiEvents As New List(Of MidiEvent)
    ''' <summary>
    ''' Converts between beats and samples for playback. Init falls back to AutomationClass.Clock
    ''' when this is unset, and RequestData_Internal returns StartNotCalled while it is Nothing.
    ''' </summary>
    Public MidiClock As MidiClock
    ''' <summary>While set, requests keep the events of the previous block.</summary>
    Public FLAG_RequestData_ReturnPreviousBuffer As Boolean
    Public LoopCallMode As Boolean

    ''' <summary>
    ''' A sorted snapshot that the audio thread reads by NextIndex. It is swapped whole under
    ''' SyncLockOBJ, never edited in place, so a reader sees either the old list or the new one.
    ''' </summary>
    Private PlaybackEvents As New List(Of MidiEvent)
    ''' <summary>
    ''' Note-ons already sent whose end beat falls after the blocks delivered so far. Each waits
    ''' here until the block that contains its note-off.
    ''' </summary>
    Private PendingNoteOffs As New List(Of MidiEvent)
    ''' <summary>
    ''' Index of the first event in PlaybackEvents not yet sent. It is valid only while the next
    ''' request starts at NextSample.
    ''' </summary>
    Private NextIndex As Integer
    ''' <summary>
    ''' Sample where the previous block ended. A value of -1 makes the next request count as a jump,
    ''' so the scan restarts instead of following an index into a replaced list.
    ''' </summary>
    Private NextSample As Long = -1
    Private TempoMapIndex As Integer

    ''' <summary>
    ''' RawEvents is created here because RequestData_Internal clears and refills it on every block.
    ''' </summary>
    Public Sub New()
        ObjectID = AE.IDCounter
        RawEvents = New List(Of RawMidiEvent)
    End Sub

    ''' <summary>
    ''' Takes events as a file import gives them: each note-off is joined to the note-on it ends,
    ''' which gets the Length between them.
    ''' </summary>
    Public Sub New(ByVal Events As List(Of MidiEvent))
        Me.New()
        ' The key holds channel and note together: channel 2, note 60 gives 2*128+60 = 316. A
        ' queue per key ends overlapping notes of the same pitch first in, first out.
        Dim Open As New Dictionary(Of Integer, Queue(Of MidiEvent))
        For Each E In Events
            If Not E.IsNoteEvent Then
                MidiEvents.Add(E)
                Continue For
            End If
            Dim Key As Integer = E.MidiChannel * 128 + E.Data(MidiEvent.NoteEvent_Note_Index)
            If E.IsNoteOnEvent Then
                If Not Open.ContainsKey(Key) Then Open(Key) = New Queue(Of MidiEvent)
                Open(Key).Enqueue(E)
                MidiEvents.Add(E)
            ElseIf Open.ContainsKey(Key) AndAlso Open(Key).Count > 0 Then
                Dim NoteOn As MidiEvent = Open(Key).Dequeue()
                ' Example: a note-on at beat 4 ended at beat 5.5 gets Length 1.5. A note-on never
                ' ended keeps the Length it came with.
                NoteOn.Length = E.BeatN - NoteOn.BeatN
            End If
        Next
        ' Makes the imported events playable without an UnLockEventList call.
        CopyToPlaybackList()
    End Sub

    Private Sub CopyToPlaybackList()
        ' The copy is sorted outside the lock, so the lock covers only the reference swap.
        Dim L As New List(Of MidiEvent)(MidiEvents)
        L.Sort()
        SyncLock SyncLockOBJ
            PlaybackEvents = L
            NextSample = -1
        End SyncLock
    End Sub

    ''' <summary>
    ''' Does nothing. Playback cannot see edits anyway until UnLockEventList replaces
    ''' PlaybackEvents.
    ''' </summary>
    Public Sub LockEventList() Implements iEventsCommonFunctions.LockEventList
    End Sub

    Public Sub UnLockEventList() Implements iEventsCommonFunctions.UnLockEventList
        ' Sorted with MidiEvent's own comparison. The playback scan stops at the first event past
        ' the block, so it relies on this order rising with BeatN.
        MidiEvents.Sort()
        CopyToPlaybackList()
    End Sub

    ''' <summary>
    ''' Reaches playback only after UnLockEventList.
    ''' </summary>
    Public Sub AddEvent(ByVal wEvent As MidiEvent)
        MidiEvents.Add(wEvent)
    End Sub

    ''' <summary>
    ''' Removes only the first event with this ID. An unknown ID changes nothing.
    ''' </summary>
    Public Sub RemoveEvent(ByVal ID As Long)
        For i As Integer = 0 To MidiEvents.Count - 1
            If MidiEvents(i).ID = ID Then
                MidiEvents.RemoveAt(i)
                Return
            End If
        Next
    End Sub

    Public Function GetEvent(ByVal ID As Long) As Object Implements iEventsCommonFunctions.GetEvent
        For Each E In MidiEvents
            If E.ID = ID Then Return E
        Next
        Return Nothing
    End Function

    Public Function GetSelectedEventsIDs() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs
        Dim L As New List(Of Long)
        For Each E In MidiEvents
            If E.Selected Then L.Add(E.ID)
        Next
        Return L
    End Function

    ''' <summary>
    ''' Selected events are ordered by MidiEvent's comparison first; only then are their IDs taken.
    ''' </summary>
    Public Function GetSelectedEventsIDs_Sorted() As List(Of Long) Implements iEventsCommonFunctions.GetSelectedEventsIDs_Sorted
        Dim Sel As New List(Of MidiEvent)
        For Each E In MidiEvents
            If E.Selected Then Sel.Add(E)
        Next
        Sel.Sort()
        Return Sel.ConvertAll(Function(E) CLng(E.ID))
    End Function

    Public Sub ClearSelection() Implements iEventsCommonFunctions.ClearSelection
        For Each E In MidiEvents
            E.Selected = False
        Next
    End Sub

    ''' <summary>Beat where the last event ends.</summary>
    Public ReadOnly Property ChannelLength As Double Implements iEventsCommonFunctions.ChannelLength
        Get
            ' An empty list gives 0.
            Dim L As Double = 0
            For Each E In MidiEvents
                L = Math.Max(L, E.EndBeatN)
            Next
            Return L
        End Get
    End Property

    ''' <summary>Length in beats of the longest event.</summary>
    Public ReadOnly Property MaxEventLength As Double Implements iEventsCommonFunctions.MaxEventLength
        Get
            Dim L As Double = 0
            For Each E In MidiEvents
                L = Math.Max(L, E.Length)
            Next
            Return L
        End Get
    End Property

    ''' <summary>
    ''' Refreshes the playback copy. It returns False when neither a set clock nor
    ''' AutomationClass.Clock exists.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        If MidiClock Is Nothing Then MidiClock = AutomationClass.Clock
        CopyToPlaybackList()
        Return MidiClock IsNot Nothing
    End Function

    Public Overrides Function Start() As Boolean
        SyncLock SyncLockOBJ
            NextSample = -1
            ' Notes sounding before a stop get no note-off after the restart.
            PendingNoteOffs.Clear()
        End SyncLock
        Return True
    End Function

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' Returns Valid without touching RawEvents, so a repeated request for the same start
        ' sample gets the same block again.
        If FLAG_RequestData_ReturnPreviousBuffer OrElse SampleNumber = LastRequestedSample Then Return RequestDataResult.Valid
        If MidiClock Is Nothing Then Return RequestDataResult.StartNotCalled
        RawEvents.Clear()
        Dim EndSample As Long = SampleNumber + RequestedSamples
        If SampleNumber <> NextSample Then
            ' A jump: notes sounding from before are dropped, and the scan restarts at the position.
            PendingNoteOffs.Clear()
            ' An event exactly at StartBeat is kept. A note that began earlier is not restarted.
            Dim StartBeat As Double = MidiClock.GetBeatN_From_Sample(SampleNumber, TempoMapIndex)
            NextIndex = 0
            Do While NextIndex < PlaybackEvents.Count AndAlso PlaybackEvents(NextIndex).BeatN < StartBeat
                NextIndex += 1
            Loop
        End If
        Do While NextIndex < PlaybackEvents.Count
            Dim E As MidiEvent = PlaybackEvents(NextIndex)
            ' Converted per event at each block so tempo changes take effect. The first event at
            ' or past EndSample ends the scan and stays at NextIndex for the next block.
            Dim Pos As Long = MidiClock.GetSample_From_BeatN(E.BeatN, TempoMapIndex)
            If Pos >= EndSample Then Exit Do
            ' Types at or above SysEx are skipped but still advance NextIndex.
            If E.EventType < MidiEvent.MidiEvent_Type.SysEx Then
                ' The offset is clamped at 0, so an event whose sample lies before SampleNumber
                ' goes at the block start. Example: with a block starting at 48000, an event at
                ' 48100 gets offset 100. The status is the event type plus the channel.
                RawEvents.Add(New RawMidiEvent(Math.Max(0, Pos - SampleNumber), E.EventType + E.MidiChannel, E.Data(1), E.Data(2)) With {.AbsoluteSamplePos = Pos})
                ' Only note-ons with a positive Length get a note-off later.
                If E.IsNoteOnEvent AndAlso E.Length > 0 Then PendingNoteOffs.Add(E)
            End If
            NextIndex += 1
        Loop
        ' Runs backwards so RemoveAt does not skip the entry that follows. A short note can start
        ' and end in the same block.
        For i As Integer = PendingNoteOffs.Count - 1 To 0 Step -1
            Dim E As MidiEvent = PendingNoteOffs(i)
            Dim OffPos As Long = MidiClock.GetSample_From_BeatN(E.EndBeatN, TempoMapIndex)
            If OffPos < EndSample Then
                RawEvents.Add(New RawMidiEvent(Math.Max(0, OffPos - SampleNumber), MidiEvent.MidiEvent_Type.NoteOff + E.MidiChannel, E.Data(1), 0) With {.AbsoluteSamplePos = OffPos})
                PendingNoteOffs.RemoveAt(i)
            End If
        Next
        ' Note-ons and note-offs were appended in two passes, so this sort merges them into
        ' RawMidiEvent's order.
        RawEvents.Sort()
        ' A request starting here continues the scan; any other start is treated as a jump.
        NextSample = EndSample
        LastRequestedSample = SampleNumber
        Return RequestDataResult.Valid
    End Function
End Class
