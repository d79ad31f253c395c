' Holds the records the undo system keeps: SelectedClipsGain pairs a clip and channel with a
' starting gain, SendClass describes one aux send, and UndoClass groups a list of undo states
' under one title, channel and kind. Each class in the UndoState namespace captures one slice of a
' channel in pvSaveState and writes it back in pvRestoreState, and UndoManager drives them through
' SaveState and RestoreState. Every state class implements ICloneable through MemberwiseClone, so
' a clone shares its reference fields with its source. The states that hold lists assign a fresh
' list each time they save.
Imports System.Xml.Serialization
Imports BriteRel

''' <summary>
''' Pairs a clip on a channel with the gain it had when it was selected, so later code can look the
''' starting value up.
''' </summary>
Public Class SelectedClipsGain
    Implements IComparable(Of SelectedClipsGain)
    Public ClipID As Long
    Public ChannelID As Long
    Public InitialGain As Double

    Public Sub New()
    End Sub

    Public Sub New(ClipID As Long, ChannelID As Long, InitialGain As Double)
        Me.ClipID = ClipID
        Me.ChannelID = ChannelID
        Me.InitialGain = InitialGain
    End Sub

    ''' <summary>
    ''' Returns the gain of the first entry that matches both the clip and the channel, which
    ''' matters when one clip is listed for several channels. Throws when no entry matches,
    ''' including when the list is empty.
    ''' </summary>
    Public Shared Function GetInitialGain(wList As List(Of SelectedClipsGain), ClipID As Long, ChannelID As Long) As Double
        For Each Item In wList
            If Item.ChannelID = ChannelID And Item.ClipID = ClipID Then
                Return Item.InitialGain
            End If
        Next
        Throw New Exception("GetInitialGain: Clip not found" & vbCrLf & "ID: " & ClipID)
    End Function

    ''' <summary>
    ''' Matches on clip ID alone and returns the first hit in list order, so if the same clip
    ''' appears for two channels the earlier entry wins. Throws when nothing matches.
    ''' </summary>
    Public Shared Function GetInitialGain(wList As List(Of SelectedClipsGain), ClipID As Long) As Double
        For Each Item In wList
            If Item.ClipID = ClipID Then
                Return Item.InitialGain
            End If
        Next
        Throw New Exception("GetInitialGain: Clip not found" & vbCrLf & "ID: " & ClipID)
    End Function

    ''' <summary>
    ''' Orders entries by channel ID only, so two clips on one channel compare equal. For example,
    ''' channel 5 against channel 3 gives 2, which places 5 after 3.
    ''' </summary>
    Public Function CompareTo(other As SelectedClipsGain) As Integer Implements IComparable(Of SelectedClipsGain).CompareTo
        Return CInt(ChannelID - other.ChannelID)
    End Function
End Class

''' <summary>
''' One aux send of an audio channel: the target aux channel's ID plus its level, pan, pre-fader
''' flag and mute state.
''' </summary>
Public Class SendClass
    Implements IComparable(Of SendClass), ICloneable
    Public AuxID As Long
    Public Level As Double = 0
    Public Pan As Double = 0
    Public IsPreFader As Boolean = False
    Public Muted As Boolean = False
    ''' <summary>
    ''' Left out of XML serialization, so a send read back from XML has no project until one is
    ''' assigned, and AuxChannelNumber needs that project.
    ''' </summary>
    <XmlIgnore>
    Public Project As ProjectClass

    Public Sub New(Project As ProjectClass)
        Me.Project = Project
    End Sub

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Looks up the aux channel by AuxID in the owning project, so Project must be set before this
    ''' is read.
    ''' </summary>
    Public ReadOnly Property AuxChannelNumber As Integer
        Get
            Return Me.Project.AudioChannel(AuxID).ChannelNumber
        End Get
    End Property

    ''' <summary>
    ''' Sorts sends by the position of their target aux channel, not by AuxID. For example, channel
    ''' numbers 4 and 2 give 2, so the send to channel 2 comes first.
    ''' </summary>
    Public Function CompareTo(other As SendClass) As Integer Implements IComparable(Of SendClass).CompareTo
        Return AuxChannelNumber - other.AuxChannelNumber
    End Function

    ''' <summary>
    ''' Shallow copy: the copy points at the same Project, which AuxList relies on when it snapshots
    ''' a channel's sends.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function
End Class

''' <summary>
''' One undoable user action made of one or more state snapshots that are restored together.
''' </summary>
Public Class UndoClass
    ''' <summary>
    ''' Filled by the caller after construction; DoUndo and DoRedo restore the entries in list
    ''' order.
    ''' </summary>
    Public States As New List(Of UndoState.UndoState_ParentClass)
    Public Title As String
    ''' <summary>
    ''' UndoManager.ShouldAddUndo compares UndoType, ChannelID and InternalTypeID against the newest
    ''' entry to decide whether a new entry is needed.
    ''' </summary>
    Public UndoType As BriteRel.UndoStateTypeENUM
    Public InternalTypeID As InternalType
    Public ChannelID As Long

    Public Sub New(Title As String, ChannelID As Long, UndoType As BriteRel.UndoStateTypeENUM, TypeID As InternalType)
        Me.Title = Title
        Me.UndoType = UndoType
        Me.ChannelID = ChannelID
        InternalTypeID = TypeID
    End Sub

    ''' <summary>
    ''' True when any contained state is flagged as stalling the audio engine, in which case
    ''' UndoManager refuses to undo or redo the entry during playback or recording. An empty States
    ''' list gives False.
    ''' </summary>
    Public ReadOnly Property StallsEngine As Boolean
        Get
            For Each State In States
                If State.StallsAudioEngine Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Used by UndoManager.CreateOppositeFromUndo, which fills in the title, channel and both types
    ''' itself.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Sub-kinds of an edit. None makes ShouldAddUndo always ask for a new entry, while the other
    ''' values let repeated edits of the same kind on the same channel be recognised.
    ''' </summary>
    Public Enum InternalType As Integer
        None = 0
        Volume = 1
        Pan = 2
        Trim = 3
        VoiceRemoval = 4
        ClipGain = 5
        ClipGain_BottomClipPanel = 6
        VolumeTo0db = 7
        StereoPanto0 = 8
    End Enum
End Class

Namespace UndoState

    ''' <summary>
    ''' Snapshot of an audio channel's FX template string.
    ''' </summary>
    Public Class ChannelFxTemplate
        Inherits UndoState_ParentClass
        Implements ICloneable
        Public FXTemplate As String
        ''' <summary>
        ''' Records the template only for audio channels; for other channel types FXTemplate keeps
        ''' whatever it held before.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            MyBase.UndoType = UndoStateTypeENUM.FxList
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf Chn Is AudioChannel Then
                Dim AudChn As AudioChannel = Chn
                FXTemplate = AudChn.FxTemplate
            Else

            End If
        End Sub
        ''' <summary>
        ''' Looks the channel up by the ID stored in the base class rather than the caller's ID,
        ''' writes the template back and asks the properties tab to refresh. Only audio channels are
        ''' changed.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, CallerChannelID As Long)
            Dim Chn = Project.Channel(MyBase.ChannelID)
            If TypeOf Chn Is AudioChannel Then
                Dim AudChn As AudioChannel = Chn
                AudChn.FxTemplate = FXTemplate
                Project.RaiseEvent_UpdateChannelPropertiesTab(Me, MyBase.ChannelID)
            ElseIf TypeOf Chn Is MidiChannel Then
                Dim TChn As MidiChannel = Chn
            End If
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of a MIDI channel's transpose, output MIDI channel, bank and patch.
    ''' </summary>
    Public Class ChannelInstrumentSettings
        Inherits UndoState_ParentClass
        Implements ICloneable
        Private wTranspose As Integer
        Private wOutputChannelN As Integer
        Private wBankN As Integer
        Private wPatchN As Integer?
        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
        ''' <summary>
        ''' Finds the channel through the caller-supplied ID, unlike ChannelFxTemplate, so the
        ''' caller's ID decides which channel is changed. Audio channels are left untouched.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, CallerChannelID As Long)
            Dim Chn = Project.Channel(CallerChannelID)
            If TypeOf Chn Is AudioChannel Then

            ElseIf TypeOf Chn Is MidiChannel Then
                Dim MChn As MidiChannel = Chn

                ' Writes the four values back, then raises the instrument-settings event so the
                ' views show them.
                MChn.Transpose = wTranspose
                MChn.OutputMidiChannel = wOutputChannelN
                MChn.AudioEngineChannel.Bank = wBankN
                MChn.AudioEngineChannel.patch = wPatchN
                MChn.RaiseEvent_UpdateInstrumentSettings()
            End If
        End Sub

        ''' <summary>
        ''' Only MIDI channels are read; for audio channels the fields keep their defaults.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            MyBase.UndoType = UndoStateTypeENUM.MidiInstrumentSettings
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf Chn Is AudioChannel Then

            ElseIf TypeOf Chn Is MidiChannel Then
                Dim MChn As MidiChannel = Chn
                wTranspose = MChn.Transpose
                wOutputChannelN = MChn.OutputMidiChannel
                wBankN = MChn.AudioEngineChannel.Bank
                wPatchN = MChn.AudioEngineChannel.Patch
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of the points of a single automation lane, chosen by AutomationID.
    ''' </summary>
    Public Class AutomationEvents
        Inherits UndoState_ParentClass
        Implements ICloneable
        ''' <summary>
        ''' Must be set before saving. An ID with no matching automation object makes both save and
        ''' restore throw.
        ''' </summary>
        Public AutomationID As Long
        Public Points As List(Of AudioEngine.AutomationClass.AutomationPointClass)
        ''' <summary>
        ''' Installs the saved list as the lane's live point list and then refreshes the events
        ''' view. The swap happens while the event list is locked, so the engine never sees a
        ''' half-changed list. Afterwards the state still refers to the same list object.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, ChannelID As Long)
            Dim wAuto = Project.Util.GetAutomationObj(ChannelID, AutomationID)
            If wAuto Is Nothing Then Throw New Exception("Automation obj is empty, probably incorrect ID")
            wAuto.LockEventList()
            wAuto.Points = Points
            wAuto.UnLockEventList()
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
        End Sub
        ''' <summary>
        ''' Starts a fresh list and clones each point into it, so later edits to the live lane do
        ''' not alter the snapshot and a cloned state never shares its source's points.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            Points = New List(Of AudioEngine.AutomationClass.AutomationPointClass)
            Dim wAuto = Project.Util.GetAutomationObj(ChannelID, AutomationID)
            If wAuto Is Nothing Then Throw New Exception("Automation obj is empty, probably incorrect ID")
            For Each Pt In wAuto.Points
                Points.Add(Pt.Clone)
            Next
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of every automation lane on a channel; restoring replaces the channel's whole set.
    ''' </summary>
    Public Class AutomationListCopy
        Inherits UndoState_ParentClass
        Implements ICloneable
        Private ObjList As List(Of AudioEngine.AutomationClass)
        ''' <summary>
        ''' Removes lanes one at a time from index 0 until the channel has none, which relies on
        ''' Automation_Remove shrinking the channel's list. It then adds the saved lanes back in
        ''' their saved order. Channels that are neither audio nor MIDI are left unchanged, but the
        ''' events control is still redrawn.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, ChannelID As Long)
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudChn As AudioChannel = Chn
                Do While AudChn.Automation.Count > 0
                    AudChn.AudioEngineChannel.Automation_Remove(AudChn.Automation(0))
                Loop
                For Each Obj In ObjList
                    AudChn.AudioEngineChannel.Automation_Add(Obj)
                Next

            ElseIf TypeOf (Chn) Is MidiChannel Then
                Dim MidChn As MidiChannel = Chn
                Do While MidChn.Automation.Count > 0
                    MidChn.AudioEngineChannel.Automation_Remove(MidChn.Automation(0))
                Loop
                For Each Obj In ObjList
                    MidChn.AudioEngineChannel.Automation_Add(Obj)
                Next

            End If
            Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
        End Sub
        ''' <summary>
        ''' Clones each lane so the snapshot is independent of later edits. For other channel types
        ''' the list stays empty.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            Dim Chn = Project.Channel(ChannelID)
            ObjList = New List(Of AudioEngine.AutomationClass)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudChn As AudioChannel = Chn
                For Each AutoObj In AudChn.Automation
                    ObjList.Add(AutoObj.Clone)
                Next

            ElseIf TypeOf (Chn) Is MidiChannel Then
                Dim MidChn As MidiChannel = Chn
                For Each AutoObj In MidChn.Automation
                    ObjList.Add(AutoObj.Clone)
                Next

            End If
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of one automation lane as a whole object; restoring swaps it into the channel's
    ''' list.
    ''' </summary>
    Public Class AutomationObjCopy
        Inherits UndoState_ParentClass
        Implements ICloneable
        Public AutomationID As Long
        Public copyObj As AudioEngine.AutomationClass
        ''' <summary>
        ''' Holding the channel's automation lock, replaces the first lane whose ID equals
        ''' AutomationID with the saved copy. If no lane has that ID, nothing is replaced, yet the
        ''' redraw still happens.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, ChannelID As Long)
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudChn As AudioChannel = Chn
                AudChn.AudioEngineChannel.Automation_LockChannel()
                For A = 0 To AudChn.Automation.Count - 1
                    Dim ObjInList = AudChn.Automation(A)
                    If ObjInList.ID = Me.AutomationID Then
                        AudChn.Automation(A) = Me.copyObj
                        Exit For
                    End If
                Next
                AudChn.AudioEngineChannel.Automation_UnLockChannel()

            ElseIf TypeOf (Chn) Is MidiChannel Then
                Dim MidChn As MidiChannel = Chn
                MidChn.AudioEngineChannel.Automation_LockChannel()
                For A = 0 To MidChn.Automation.Count - 1
                    Dim ObjInList = MidChn.Automation(A)
                    If ObjInList.ID = Me.AutomationID Then
                        MidChn.Automation(A) = Me.copyObj
                        Exit For
                    End If
                Next
                MidChn.AudioEngineChannel.Automation_UnLockChannel()
            End If
            Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
        End Sub

        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            ' Clones the lane found by channel and AutomationID, so AutomationID must be set
            ' first.
            Me.copyObj = Project.Util.GetAutomationObj(ChannelID, AutomationID).Clone
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Marks that a channel was created, so restoring this state deletes that channel.
    ''' </summary>
    Public Class ChannelAdded
        Inherits UndoState_ParentClass
        Implements ICloneable

        Protected Overrides Sub pvRestoreState(Project As ProjectClass, CallerChannelID As Long)
            Project.Edit.Track.RemoveChannel(MyBase.ChannelID)
            Project.RaiseEvent_UpdateTracksView(Me)
        End Sub

        ''' <summary>
        ''' Stores only the channel ID, since nothing else about the channel is needed to remove it.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            MyBase.ChannelID = ChannelID
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function

        Sub New()
            ' Flagged as stalling the engine, so an entry holding this state cannot be undone or
            ' redone during playback or recording.
            StallsAudioEngine = True
        End Sub
    End Class

    ''' <summary>
    ''' Snapshot of the level and pan of one send, from an audio channel to the aux given by AuxID.
    ''' </summary>
    Public Class AuxSettings
        Inherits UndoState_ParentClass
        Implements ICloneable
        ''' <summary>
        ''' -1 means not set; pvSaveState throws until the caller picks an aux.
        ''' </summary>
        Public AuxID As Long = -1
        Public Level As Double
        Public Pan As Double

        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            MyBase.UndoType = UndoStateTypeENUM.AuxList
            If AuxID = -1 Then Throw New Exception("Set Auxiliar ID")

            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudioChn As AudioChannel = Chn
                Dim AuxData = AudioChn.AuxData(AuxID)
                Level = AuxData.Level
                Pan = AuxData.Pan
            Else
                Throw New Exception("Can't save FX list of non audio channel")
            End If
        End Sub

        ''' <summary>
        ''' Uses the stored channel ID rather than the caller's and writes only level and pan back
        ''' into the send's data. That data is then passed to ChangeAuxSettings so the change
        ''' reaches the channel. Pre-fader and mute are not restored by this state.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, CallerChannelID As Long)
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudioChn As AudioChannel = Chn
                Dim AuxData = AudioChn.AuxData(AuxID)
                AuxData.Level = Level
                AuxData.Pan = Pan
                AudioChn.ChangeAuxSettings(AuxID, AuxData)
            Else
                Throw New Exception("Can't save FX list of non audio channel")
            End If
        End Sub

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of a channel's full set of sends, able to undo added or removed sends as well as
    ''' changed settings.
    ''' </summary>
    Public Class AuxList
        Inherits UndoState_ParentClass
        Implements ICloneable
        Private Sends As List(Of SendClass)
        ''' <summary>
        ''' Stores a shallow clone of each send. Non-audio channels throw.
        ''' </summary>
        Protected Overrides Sub pvSaveState(Project As ProjectClass, ChannelID As Long)
            MyBase.UndoType = UndoStateTypeENUM.AuxList
            Sends = New List(Of SendClass)

            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudioChn As AudioChannel = Chn
                For Each item In AudioChn.Sends
                    Sends.Add(item.Clone)
                Next
            Else
                Throw New Exception("Can't save FX list of non audio channel")
            End If
        End Sub

        ''' <summary>
        ''' Three passes bring the channel in line with the snapshot. First, any saved send the
        ''' channel lacks is added along with its connector. Second, each send found in the snapshot
        ''' gets its level, pan, pre-fader and mute values back. Third, sends absent from the
        ''' snapshot lose their connector and are removed. Example: with a snapshot of {A, B} and a
        ''' channel holding {B, C}, A is added, A and B get their settings, and C is removed.
        ''' </summary>
        Protected Overrides Sub pvRestoreState(Project As ProjectClass, ChannelID As Long)
            Dim Chn = Project.Channel(ChannelID)
            If TypeOf (Chn) Is AudioChannel Then
                Dim AudioChn As AudioChannel = Chn
                For Each item In Sends
                    If pvChannelContainsSend(AudioChn, item.AuxID) Is Nothing Then
                        ' A new send gets only its aux ID here; the second pass fills in its
                        ' settings.
                        Dim wSend As New SendClass(Project)
                        wSend.AuxID = item.AuxID
                        AudioChn.Sends.Add(wSend)
                        Project.Audio.GetAuxiliarConnector(AudioChn, wSend.AuxID, True)
                    End If
                Next
                For Each item In AudioChn.Sends
                    Dim ListObj = pvContainsSend(item.AuxID)
                    If ListObj IsNot Nothing Then
                        Dim AuxData = AudioChn.AuxData(item.AuxID)
                        AuxData.Level = ListObj.Level
                        AuxData.Pan = ListObj.Pan
                        AuxData.isPreFader = ListObj.IsPreFader
                        AuxData.Muted = ListObj.Muted
                        AudioChn.ChangeAuxSettings(item.AuxID, AuxData)
                    End If
                Next
' The removal loop restarts from the top after each removal, because changing a list inside a For
' Each over it makes the enumerator throw.
Jump2:
                For Each item In AudioChn.Sends
                    If pvContainsSend(item.AuxID) Is Nothing Then
                        Dim AuxChn = Project.AudioChannel(item.AuxID)
                        ' If the aux channel no longer exists there is no connector to remove, but
                        ' the send is still dropped.
                        If AuxChn IsNot Nothing Then
                            Project.Audio.RemoveAuxiliarConnector(AuxChn, AudioChn)
                        End If
                        AudioChn.Sends.Remove(item)
                        GoTo Jump2
                    End If
                Next
                AudioChn.RaiseEvent_UpdateAllAux()
            Else
                Throw New Exception("Can't save FX list of non audio channel")
            End If
        End Sub

        ''' <summary>
        ''' Returns the first saved send for the aux, or Nothing.
        ''' </summary>
        Private Function pvContainsSend(ByVal AuxID As Long) As SendClass
            For Each item In Sends
                If item.AuxID = AuxID Then Return item
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search, run over the channel's live sends instead of the snapshot.
        ''' </summary>
        Private Function pvChannelContainsSend(ByVal Channel As AudioChannel, ByVal AuxID As Long) As SendClass
            For Each item In Channel.Sends
                If item.AuxID = AuxID Then Return item
            Next
            Return Nothing
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

End Namespace
