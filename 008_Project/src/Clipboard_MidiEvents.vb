' Copies or cuts selected MIDI events from a MIDI channel into a sorted list of clones and pastes
' them at a target beat in a MIDI channel. Brush-mode copying throws. In cut mode one undo state
' is saved before the first selected event is cloned, and the events are then removed by ID under
' the event-list lock. Pasting shifts every clone by the same offset so the earliest lands on the
' target beat, and gives each a new ID from the project counter.
Imports AudioEngine.AutomationClass
Imports GlobalDefinitions.Definitions

Public Class Clipboard_MidiEvents
    Inherits ClipboardStorage_ParentClass

    Public MidiEvents As List(Of AudioEngine.MidiEvent) = New List(Of AudioEngine.MidiEvent)
    Public Overrides Function CopySelectedEvents(ByVal Project As Project.ProjectClass, ByVal CutMode As Boolean) As Boolean
        Dim OBJ As MidiChannel = Project.MidiChannel(Me.ChannelID)
        Me.ChannelName = OBJ.ChannelName : Me.ChannelType = ChannelType_Enum.Midi

        If Me.BrushCopyMode = True Then
            Throw New Exception("Implement Midi Brush mode copy")
        End If

        For Each ev In OBJ.AudioEngineEvents.MidiEvents
            If ev.Selected = True Then
                If CutMode = True AndAlso Me.UndoState Is Nothing = True Then
                    Dim sS As New Project.UndoState.EventsCopy : sS.SaveState(Project, Me.ChannelID) : Me.UndoState = sS
                End If
                Me.MidiEvents.Add(ev.Clone)
            End If
        Next
        Me.MidiEvents.Sort()

        If CutMode = True And Me.MidiEvents.Count > 0 Then
            OBJ.AudioEngineEvents.LockEventList()
            For Each ev In Me.MidiEvents
                OBJ.AudioEngineEvents.RemoveEvent(ev.ID)
            Next
            OBJ.AudioEngineEvents.UnLockEventList()
        End If

        Return Me.MidiEvents.Count > 0
    End Function
    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID : Type = ClipboardType_Enum.MidiEvents
    End Sub
    Public Overrides Function GetFirstEventBeatN() As Double
        Return MidiEvents(0).BeatN
    End Function
    ''' <summary>
    ''' MidiEvents must not be empty; a first event at 3 pasted at 7 moves every event by 4.
    ''' </summary>
    Public Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Dim OBJ As Project.MidiChannel = Project.MidiChannel(ChannelID)
        Dim StartPos As Double = Me.MidiEvents(0).BeatN

        OBJ.AudioEngineEvents.LockEventList()

        For Each ev In Me.MidiEvents
            Dim ev1 As AudioEngine.MidiEvent = ev.Clone
            ev1.BeatN += BeatN - StartPos
            ev1.ID = Project.IDCounter
            ' Added straight to the channel's list, with no sorting here.
            OBJ.AudioEngineEvents.MidiEvents.Add(ev1)
        Next
        OBJ.AudioEngineEvents.UnLockEventList()
        Return True

    End Function
End Class
