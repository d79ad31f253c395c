' Holds cloned audio events copied or cut from one channel and pastes them into a channel at a new
' beat position. CopySelectedEvents either cuts events down to the channel's brush area by
' splitting them, or clones the selected events; both paths sort the result and snapshot each
' event's FX state so PasteAt can rebuild its plugin chain. In cut mode an undo state is saved
' before events are removed from the live list. PasteAt shifts the clones so the first stored
' event lands on the target beat and gives each one a fresh ID.
Imports AudioEngine.AutomationClass
Imports GlobalDefinitions.Definitions
Imports AudioEngine.VSTDataSnapshot_Class

Public Class Clipboard_AudioEvents
    Inherits ClipboardStorage_ParentClass

    ''' <summary>
    ''' Filled in beat order by the copy methods; GetFirstEventBeatN and PasteAt read index 0, so
    ''' the list must hold at least one event when they run.
    ''' </summary>
    Public AudioEvents As List(Of AudioEngine.WaveEventClass) = New List(Of AudioEngine.WaveEventClass)

    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID : Type = ClipboardType_Enum.AudioEvents
    End Sub

    ''' <summary>
    ''' Indexing an empty list throws, so this is only meaningful after a copy that returned True.
    ''' </summary>
    Public Overrides Function GetFirstEventBeatN() As Double
        Return AudioEvents(0).BeatPos
    End Function
    ''' <summary>
    ''' Brush-area copy. The result is not assigned; CopySelectedEvents reads AudioEvents.Count
    ''' instead of the return value.
    ''' </summary>
    Private Function BrushCopySelectedEvents(ByVal Project As ProjectClass, ByVal chn As AudioChannel, ByVal CutMode As Boolean) As Boolean
        Const PrecisionFactor As Double = 0.0001
        Dim Clock As AudioEngine.MidiClock = Project.AudioEngineOBJ.MidiClock
        Dim BrushArea As Defs.BrushAreaStruct = Project.ChannelBrushArea(chn.ID)
        ' An empty or invalid brush area copies nothing.
        If BrushArea.Empty = True OrElse BrushArea.ValidArea = False Then Exit Function

        Dim SplitEvents As New List(Of AudioEngine.WaveEventClass)
        Dim SelectedEvents As New List(Of AudioEngine.WaveEventClass)
        Dim OrClonedEvents As New List(Of AudioEngine.WaveEventClass)

        Dim CopiedFlag As Boolean = False
        With chn.AudioEngineEvents
            .LockEventList()
            For Each ev In .EventsList
                ' Overlap test: the event starts before the area end and ends after the area
                ' start. With an area of 4 to 8, an event from 2 to 5 is taken, one from 8 to 10
                ' is not.
                If ev.BeatPos < BrushArea.EndBeatN AndAlso ev.GetEndBeatN(Clock) > BrushArea.StartBeatN Then
                    OrClonedEvents.Add(ev.Clone())
                    CopiedFlag = True
                End If
            Next
            Dim cnt As Integer
            Dim UpdateOccurred As Boolean
            ' Repeats passes until one changes nothing. Each change ends the pass with Exit For
            ' because the list being enumerated was modified. After a start split, NewEv takes
            ' ev's place and is listed in SplitEvents so it is not split at the start again; after
            ' an end split, ev stays and is listed in SelectedEvents so it is not split at the end
            ' again.
            Do
                UpdateOccurred = False
                For Each ev In OrClonedEvents
                    ' Rounding to four decimals keeps float noise from a split, such as an end of
                    ' 8.00000003 against an area end of 8, from failing the inside test.
                    Dim EndPos As Double = Math.Round(ev.GetEndBeatN(Clock), 4)
                    If ev.BeatPos >= BrushArea.StartBeatN AndAlso EndPos <= BrushArea.EndBeatN Then
                        AudioEvents.Add(ev)
                        OrClonedEvents.Remove(ev)
                        UpdateOccurred = True
                        Exit For
                    ElseIf EndPos - ev.BeatPos > PrecisionFactor AndAlso ev.BeatPos < BrushArea.EndBeatN AndAlso EndPos > BrushArea.StartBeatN Then
                        If Not SplitEvents.Contains(ev) Then
                            'split ev at start position
                            Dim NewEv As AudioEngine.WaveEventClass = Nothing
                            If Project.Edit.Events.SplitEventManual(BrushArea.StartBeatN, ev, NewEv, PrecisionFactor) = True Then
                                OrClonedEvents.Remove(ev) : OrClonedEvents.Add(NewEv) : SplitEvents.Add(NewEv)
                                UpdateOccurred = True
                                Exit For
                            End If
                        End If
                        If Not SelectedEvents.Contains(ev) Then
                            'split ev at end position
                            Dim NewEv As AudioEngine.WaveEventClass = Nothing
                            If Project.Edit.Events.SplitEventManual(BrushArea.EndBeatN, ev, NewEv, PrecisionFactor) = True Then
                                SelectedEvents.Add(ev)
                                UpdateOccurred = True
                                Exit For
                            End If
                        End If
                    End If
                Next
                cnt += 1
                ' Guard against endless passes: after 10000 passes it warns, releases the lock,
                ' clears the system clipboard and leaves with whatever was already moved.
                If cnt > 10000 Then
                    MsgBox("Error copying events", MsgBoxStyle.Exclamation, "Easy audio mixer") : .UnLockEventList()
                    System.Windows.Forms.Clipboard.Clear() : Exit Function
                End If
            Loop While UpdateOccurred = True
            .UnLockEventList()
        End With

        ' CopiedFlag is set only when some event overlapped the area, so a cut removes nothing
        ' from an area without events; the undo state is saved before removal.
        If CopiedFlag = True Then
            'remove selected items
            If CutMode = True Then
                Dim sS As New Project.UndoState.EventsCopy
                sS.SaveState(Project, Me.ChannelID) : Me.UndoState = sS

                chn.AudioEngineEvents.LockEventList()
                Project.Edit.Events.Brush_RemoveEvents(chn.ID, BrushArea.StartBeatN, BrushArea.EndBeatN, False)
                chn.AudioEngineEvents.UnLockEventList()
            End If
        End If


        ' Snapshots the effects of each copied event with FX so PasteAt can rebuild them from
        ' VSTDataSnapshot.
        If AudioEvents.Count > 0 Then
            For Each ev In AudioEvents
                If ev.FXSettings.FXCount > 0 Then ev.FXSettings.DoFxSnapshot(0, False)
            Next
        End If

    End Function
    ''' <summary>
    ''' Channels in Auto edit mode copy nothing and return False.
    ''' </summary>
    Public Overrides Function CopySelectedEvents(ByVal Project As Project.ProjectClass, ByVal CutMode As Boolean) As Boolean
        Dim OBJ As Project.AudioChannel = Project.AudioChannel(Me.ChannelID)
        Me.ChannelName = OBJ.ChannelName : Me.ChannelType = ChannelType_Enum.Audio
        Select Case OBJ.EditMode
            Case EditModeENUM.Auto : Exit Function
        End Select

        If Me.BrushCopyMode = True Then
            BrushCopySelectedEvents(Project, OBJ, CutMode)
            Me.AudioEvents.Sort()
            Return Me.AudioEvents.Count > 0
        End If


        For Each ev In OBJ.AudioEngineEvents.EventsList
            If ev.Selected = True Then
                ' The undo state is captured once, on the first selected event, before anything is
                ' removed.
                If CutMode = True AndAlso Me.UndoState Is Nothing = True Then
                    Dim sS As New Project.UndoState.EventsCopy : sS.SaveState(Project, Me.ChannelID) : Me.UndoState = sS
                End If
                Me.AudioEvents.Add(ev.Clone)
            End If
        Next
        Me.AudioEvents.Sort()

        If Me.AudioEvents.Count > 0 Then
            For Each ev In Me.AudioEvents
                If ev.FXSettings.FXCount > 0 Then ev.FXSettings.DoFxSnapshot(0, False)
            Next
        End If

        ' Cut removes the events from the channel by the IDs held in the clipboard copies.
        If CutMode = True And Me.AudioEvents.Count > 0 Then
            OBJ.AudioEngineEvents.LockEventList()
            For Each ev In Me.AudioEvents
                OBJ.AudioEngineEvents.RemoveEvent(ev.ID)
            Next
            OBJ.AudioEngineEvents.UnLockEventList()
        End If

        Return Me.AudioEvents.Count > 0
    End Function
    ''' <summary>
    ''' Shifts every clone by BeatN minus the first stored beat: events at 12 and 16 pasted at 4
    ''' land at 4 and 8. Always returns True.
    ''' </summary>
    Public Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Dim OBJ As Project.AudioChannel = Project.AudioChannel(ChannelID)
        OBJ.AudioEngineEvents.LockEventList()
        Dim StartPos As Double = Me.AudioEvents(0).BeatPos
        For Each ev In Me.AudioEvents
            Dim ev1 As AudioEngine.WaveEventClass = ev.Clone
            ev1.ID = Project.IDCounter
            ev1.BeatPos += BeatN - StartPos
            OBJ.AudioEngineEvents.AddEvent(ev1)
            ' Rebuilds the clone's effects from the snapshot: the list from GetFXList is emptied,
            ' then each snapshot item's plugin is loaded, configured and has its program chunk
            ' restored before being added. Items whose load fails are skipped.
            If ev.FXSettings.FXCount > 0 Then
                'copy vst properties
                Dim FxIDs As List(Of Long) = ev1.FXSettings.GetFXList
                FxIDs.Clear()
                With ev1.FXSettings
                    ev1.FXSettings.ChangeFXPathOrderFLAG = True
                    For n = 0 To ev.FXSettings.VSTDataSnapshot.Items.Count - 1
                        Dim vi As VSTData_Item_Class = ev.FXSettings.VSTDataSnapshot.Items(n)
                        Dim VSTPath As String = vi.VSTPath
                        Dim vstFX As AudioEngine.VSTFx = VSTManager.Manager.GetVSTObj(VSTPath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                        If VSTUtil.LoadVstEX(vstFX, VSTPath, Project.GetHashCode()) = True Then
                            vstFX.workMode = AudioEngine.VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                            vstFX.Bypass = vi.Bypass : vstFX.DisplayName = vi.DisplayName
                            ' Initialised with the engine's current ASIO buffer size and sample
                            ' rate.
                            vstFX.Init(0, AudioEngine.AE.ASIO_BufferSize, AudioEngine.AE.SampleRate, False)
                            vstFX.Program_LoadFromArray(vi.ChunkData)
                            .AddVST(vstFX)
                        End If
                    Next
                End With
            End If
        Next
        OBJ.AudioEngineEvents.UnLockEventList()
        Return True
    End Function

End Class
