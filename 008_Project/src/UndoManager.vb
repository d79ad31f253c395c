' Keeps two stacks of UndoClass entries. AddUndo pushes new actions and empties the redo stack,
' while DoUndo and DoRedo move an entry from one stack to the other. Before an entry is restored,
' CreateOppositeFromUndo snapshots the current state into a mirror entry, so undoing builds the
' redo record and redoing builds the undo record. Listeners hear evUpdateUndoRedoList after
' clears, adds, undos and redos, and evDoBackup after every eleventh added undo.
' ScanAndFillVstData inspects the newest undo entry and frees plugins of clips that are no longer
' loaded.
Imports AudioEngine
Imports Project.UndoState

Public Class UndoManager
    ''' <summary>
    ''' Upper bound on the undo stack; CheckUndoCount trims the stack back to this many entries.
    ''' </summary>
    Const MaxUndoCount = 100
    Private Project As ProjectClass
    Private UndoList As Stack(Of UndoClass)
    Private RedoList As Stack(Of UndoClass)
    Public Event evUpdateUndoRedoList()
    Public Event evDoBackup()
    ''' <summary>
    ''' Set on every AddUndo, DoUndo and DoRedo; this class never clears it.
    ''' </summary>
    Public UndoAdded As Boolean
    ''' <summary>
    ''' Counts added undos toward the next backup event and is reset to 0 when the backup fires.
    ''' </summary>
    Public TotalUndoCount As Integer
    Public Sub ClearAllUndo()
        UndoList.Clear()
        RedoList.Clear()
        RaiseEvent evUpdateUndoRedoList()
    End Sub
    ''' <summary>
    ''' A new action makes any redo history invalid, so the redo stack is cleared. The trim runs
    ''' last, so the new entry is never the one dropped.
    ''' </summary>
    Public Sub AddUndo(ByVal Undo As UndoClass)
        UndoList.Push(Undo)
        UndoAdded = True
        RedoList.Clear()
        RaiseEvent evUpdateUndoRedoList()
        pvRaiseBackupEvent()
        CheckUndoCount()
    End Sub
    Public ReadOnly Property UndoCaption As String
        Get
            If UndoList.Count > 0 Then
                Return UndoList.Peek.Title
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property RedoCaption As String
        Get
            If RedoList.Count > 0 Then
                Return RedoList.Peek.Title
            Else
                Return ""
            End If
        End Get
    End Property
    ''' <summary>
    ''' Peek on an empty stack throws, so check UndoCount first.
    ''' </summary>
    Public ReadOnly Property LastUndoObj As UndoClass
        Get
            Return UndoList.Peek
        End Get
    End Property
    Public Sub New(Project As ProjectClass)
        UndoList = New Stack(Of UndoClass)
        RedoList = New Stack(Of UndoClass)
        Me.Project = Project
    End Sub
    ''' <summary>
    ''' Returns False only when the newest entry has the same undo type, channel and internal type,
    ''' and that type is not None, meaning the edit continues the same action. Any difference, or an
    ''' empty stack, gives True. Example: a second volume drag on channel 3 gives False, while a pan
    ''' drag after it gives True.
    ''' </summary>
    Public Function ShouldAddUndo(ChannelID As Long, UndoType As BriteRel.UndoStateTypeENUM,
                                   TypeID As Integer) As Boolean
        If UndoList.Count = 0 Then Return True
        Dim LastUndo = UndoList.Peek
        If UndoType <> LastUndo.UndoType Then Return True
        If ChannelID <> LastUndo.ChannelID Then Return True
        If TypeID <> LastUndo.InternalTypeID Then Return True
        If TypeID = UndoClass.InternalType.None Then Return True
        Return False
    End Function
    Public Sub DoUndo()
        If UndoList.Count > 0 Then
            ' An entry that stalls the engine is refused during playback or recording and stays on
            ' the stack.
            If UndoList.Peek.StallsEngine = True AndAlso Project.IsPlayingOrRecording = True Then
                MsgBox("Can't undo last action while playing", , "Easy audio mixer")
                Exit Sub
            End If

            Dim Stat = UndoList.Pop
            ' The opposite entry must be built before restoring, because it snapshots the project
            ' as it is now. If the restore ran first, the redo record would hold the restored
            ' state instead.
            Dim OppStat = CreateOppositeFromUndo(Stat)
            RedoList.Push(OppStat)
            UndoAdded = True
            For Each UndoPart In Stat.States
                UndoPart.RestoreState(Project, -1)
            Next
        End If
        RaiseEvent evUpdateUndoRedoList()
    End Sub
    ''' <summary>
    ''' Channel add/remove and clip-FX add/remove states get the inverse state type, saved for the
    ''' same channel. Every other state is shallow-cloned, which keeps settings such as AutomationID
    ''' or AuxID, and is then re-saved from the live project. Those other states must implement
    ''' ICloneable, or the cast throws.
    ''' </summary>
    Private Function CreateOppositeFromUndo(ByVal Undo As UndoClass) As UndoClass
        'Create the new object
        Dim wUndo As New UndoClass
        wUndo.ChannelID = Undo.ChannelID
        wUndo.InternalTypeID = Undo.InternalTypeID
        wUndo.Title = Undo.Title
        wUndo.UndoType = Undo.UndoType
        For Each statInRedo In Undo.States
            If TypeOf statInRedo Is ChannelRemoved Then
                Dim wChnAdded As New ChannelAdded
                wChnAdded.SaveState(Project, statInRedo.ChannelID)
                wUndo.States.Add(wChnAdded)
            ElseIf TypeOf statInRedo Is ChannelAdded Then
                Dim wChnRem As New ChannelRemoved
                wChnRem.SaveState(Project, statInRedo.ChannelID)
                wUndo.States.Add(wChnRem)
            ElseIf TypeOf statInRedo Is ClipFxAdded Then
                Dim wFxRemoved As New ClipFxRemoved
                ' The event ID is carried over before saving so the mirror state refers to the
                ' same clip.
                wFxRemoved.EventID = CType(statInRedo, ClipFxAdded).EventID
                wFxRemoved.SaveState(Project, statInRedo.ChannelID)
                wUndo.States.Add(wFxRemoved)
            ElseIf TypeOf statInRedo Is ClipFxRemoved Then
                Dim wFxAdded As New ClipFxAdded
                wFxAdded.EventID = CType(statInRedo, ClipFxRemoved).EventID
                wFxAdded.SaveState(Project, statInRedo.ChannelID)
                wUndo.States.Add(wFxAdded)
            Else
                Dim CloneObj = CType(statInRedo, ICloneable)
                Dim wStat = CType(CloneObj.Clone, UndoState.UndoState_ParentClass)
                wStat.SaveState(Project, wStat.ChannelID)
                wUndo.States.Add(wStat)
            End If
        Next
        Return wUndo
    End Function
    Public ReadOnly Property UndoCount As Integer
        Get
            Return UndoList.Count
        End Get
    End Property
    Public ReadOnly Property RedoCount As Integer
        Get
            Return RedoList.Count
        End Get
    End Property
    Public Sub DoRedo()
        If RedoList.Count > 0 Then
            ' Same playback guard as DoUndo.
            If RedoList.Peek.StallsEngine = True AndAlso Project.IsPlayingOrRecording = True Then
                MsgBox("Can't redo last action while playing", vbOKOnly, "Easy audio mixer")
                Exit Sub
            End If
            Dim redoStat = RedoList.Pop
            Dim undoStat = CreateOppositeFromUndo(redoStat)
            UndoList.Push(undoStat)
            UndoAdded = True
            For Each state In redoStat.States
                state.RestoreState(Project, -1)
            Next
        End If
        RaiseEvent evUpdateUndoRedoList()
        CheckRedoCount()
    End Sub
    ''' <summary>
    ''' Fires evDoBackup on every eleventh call: the counter runs from 1 to 11, and at 11 it exceeds
    ''' 10, resets to 0 and raises the event.
    ''' </summary>
    Private Sub pvRaiseBackupEvent()
        TotalUndoCount += 1
        If TotalUndoCount > 10 Then
            TotalUndoCount = 0
            RaiseEvent evDoBackup()
        End If
    End Sub
    ''' <summary>
    ''' Keeps the newest 100 entries. ToArray lists the stack from the top down, so pushing indexes
    ''' 99 down to 0 puts index 0, the newest, back on top and drops anything older.
    ''' </summary>
    Private Sub CheckUndoCount()
        If UndoList.Count < MaxUndoCount Then Exit Sub
        Dim List = UndoList.ToArray
        UndoList.Clear()
        For A = 99 To 0 Step -1
            UndoList.Push(List(A))
        Next
    End Sub
    Private Sub CheckRedoCount()
    End Sub
    Public Sub ScanAndFillVstData()
        ' Only the newest undo entry is scanned, and Peek throws if the undo stack is empty.
        Dim UndoPart = UndoList.Peek
        For Each UndoObj In UndoPart.States
            If TypeOf UndoObj Is ChannelRemoved Then
                Dim ChnRem As ChannelRemoved = UndoObj
                ' A ChannelRemoved state is replaced by its embedded events copy, so a removed
                ' channel's clips are checked the same way as an ordinary events copy.
                UndoObj = ChnRem.EventsCopyUndo
            End If
            If TypeOf UndoObj Is EventsCopy Then
                Dim CopyObj As EventsCopy = UndoObj
                Dim WaveEventsList = CopyObj.WaveEventsList
                If WaveEventsList IsNot Nothing AndAlso WaveEventsList.Count > 0 Then
                    Dim AudChn = Nothing
                    ' The channel ID comes from the events-copy state, which for a removed channel
                    ' is the embedded copy.
                    AudChn = Project.Channel(UndoObj.ChannelID)
                    For Each wEvent In WaveEventsList
                        If wEvent.FXSettings.FXCount > 0 Then
                            pvScanForExistingClip(AudChn, wEvent)
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' If the clip is still loaded on the channel, returns and leaves its effects alone. Otherwise
    ''' it snapshots the FX settings, frees each plugin and removes it from the shared clip FX pool
    ''' by object ID. The channel lock is taken around each free only when a channel was found; with
    ''' no channel, the plugins are freed without locking.
    ''' </summary>
    Private Sub pvScanForExistingClip(AudChn As AudioChannel, wEvent As WaveEventClass)
        Dim EventID = wEvent.ID
        Dim RemoveVst As Boolean = False
        If AudChn IsNot Nothing Then
            For Each LoadedEvent In (AudChn.AudioEngineEvents.EventsList)
                If LoadedEvent.ID = EventID Then
                    Exit Sub
                End If
            Next
            RemoveVst = True
        End If
        wEvent.FXSettings.DoFxSnapshot(0, False)
        With wEvent.FXSettings
            For VstN = 0 To .FxCount - 1
                Dim VstFx = .FxList(VstN)
                If RemoveVst = True Then AudChn.AudioEngineChannel.LockChannel()
                VstFx.Free(False)
                If RemoveVst = True Then AudChn.AudioEngineChannel.UnlockChannel()
                AudioClipFX_Settings.ClipFXPool.RemoveVST(VstFx.ObjectID)
            Next
        End With
    End Sub
End Class
