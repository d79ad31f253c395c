' Undoes a track deletion. pvSaveState branches on the channel type: it fills its sub-snapshots by
' calling their SaveState with the same channel ID, and copies the channel's fields into private
' fields. pvRestoreState first recreates the track under the saved ID, then reapplies those
' fields, then asks each sub-snapshot to restore against that ID. The recreated track must get the
' original ID back, because every RestoreState call here targets it by that ID.
Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions
Imports BriteRel.iCustomEventDefinitions

Namespace UndoState
''' <summary>
''' Snapshot of a deleted audio track: effects, signal settings, events, aux sends, automation and
''' channel fields, used to rebuild the track on undo. MIDI channels keep their signal, instrument,
''' events, automation and channel fields.
''' </summary>
Public Class ChannelRemoved
    Inherits UndoState_ParentClass

    ''' <summary>
    ''' Set only on the audio branch of pvSaveState. For a MIDI channel, or any other type, it stays
    ''' False and pvRestoreState rebuilds a MIDI track.
    ''' </summary>
    Private IsAudioChannel As Boolean

    ''' <summary>
    ''' Each sub-snapshot is created here and filled by its own SaveState. The audio path uses
    ''' FXData and Auxiliars, and the MIDI path uses InstrumentSettings; both paths use
    ''' SignalSettings, Events and AutomationStates.
    ''' </summary>
    Private FXData As New FxListPlusVSTData
    Private SignalSettings As New ChannelSignalSettings
    Private Events As New EventsCopy
    Private Auxiliars As New AuxList
    ''' <summary>
    ''' Holds one AutomationObjCopy per automation object on the channel, added in the channel's
    ''' list order.
    ''' </summary>
    Private AutomationStates As New List(Of AutomationObjCopy)

    'properties
    Private wInputID As Long = -1
    ''' <summary>
    ''' These fields are filled only by the audio path. Their initial values stay in place when a
    ''' MIDI channel is saved.
    ''' </summary>
    Private wInputVSTChannel As Integer = 0
    Private wOutputID As Long = -1  'output channel
    Private IsMusicChannel As Boolean 'this channel was a audio music track when track was deleted
    Private IsVideoAudio As Boolean   'this channel was a audio from video track when track was deleted
    'channel info ...
    Private wChannelNumber As Integer
    ''' <summary>
    ''' These defaults remain only if the saved channel was neither audio nor MIDI, in which case
    ''' restore applies them to a new MIDI track.
    ''' </summary>
    Private wChannelName As String = "Channel X"
    Private wEventsColorRGB As Integer = 1
    Private wTitleColorIndex As Integer = 1
    Private wHeightPixels As Integer
    Private wType As AudioChannel.AudioChannelType
    Private InstrumentSettings As New ChannelInstrumentSettings
    ''' <summary>
    ''' Stays 0 for audio channels. On MIDI restore, 0 means the new track keeps whatever output
    ''' instrument it was created with.
    ''' </summary>
    Private wOutputInstrumentID As Long

    Sub New()
        StallsAudioEngine = True
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        If IsAudioChannel Then
            RestoreAudioTrack(Project)
        Else
            RestoreMidiTrack(Project)
        End If
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
        'stalls engine
        StallsAudioEngine = True

        Dim ch = Project.Channel(ChannelID)
        ' Only AudioChannel and MidiChannel are captured; any other type leaves every sub-snapshot
        ' empty.
        If TypeOf ch Is AudioChannel Then
            IsAudioChannel = True
            SaveAudioChannelSettings(Project, ch)
        ElseIf TypeOf ch Is MidiChannel Then
            SaveMidiChannelSettings(Project, ch)
        End If
    End Sub

    Public ReadOnly Property EventsCopyUndo As EventsCopy
        Get
            Return Events
        End Get
    End Property

    Private Sub SaveAudioChannelSettings(ByVal Project As Project.ProjectClass, ByVal chn As AudioChannel)
        'FXes
        FXData.UndoFolder = Project.Paths.UndoPath
        ' FxListPlusVSTData writes each plug-in's program to a file named by GetUndoFilePath, so
        ' its undo folder is assigned before SaveState runs.
        FXData.SaveState(Project, ChannelID)

        'signal
        SignalSettings.SaveState(Project, ChannelID)

        'save events
        Events.SaveState(Project, ChannelID)

        'auxList
        Auxiliars.SaveState(Project, ChannelID)

        'automation
        SaveAutomation(Project, chn.Automation)

        With chn
            'Channel variables
            wInputID = .InputDeviceID
            wInputVSTChannel = .InputDeviceVSTChannel
            wOutputID = .OutputDeviceID
            wType = .Type
            wChannelNumber = .ChannelNumber
            wChannelName = .ChannelName
            wEventsColorRGB = .EventsColorRGB
            wTitleColorIndex = .TitleColorIndex
            IsVideoAudio = .IsVideoAudio
            IsMusicChannel = .IsMusicChannel
            wHeightPixels = .HeightPixels
        End With
    End Sub


    Private Sub SaveAutomation(ByVal Project As Project.ProjectClass, ByVal Automation As List(Of AudioEngine.AutomationClass))
        For Each aobj In Automation
            Dim Newobj As New AutomationObjCopy
            ' Each copy is identified by its automation object's ID and then saved against the
            ' same channel.
            Newobj.AutomationID = aobj.ID
            Newobj.SaveState(Project, ChannelID)
            AutomationStates.Add(Newobj)
        Next
    End Sub

    Private Sub SaveMidiChannelSettings(ByVal Project As Project.ProjectClass, ByVal chn As MidiChannel)
        SignalSettings.SaveState(Project, ChannelID)
        InstrumentSettings.SaveState(Project, ChannelID)
        Events.SaveState(Project, ChannelID)
        SaveAutomation(Project, chn.Automation)
        wChannelNumber = chn.ChannelNumber
        wChannelName = chn.ChannelName
        wEventsColorRGB = chn.EventsColorRGB
        wTitleColorIndex = chn.TitleColorIndex
        wHeightPixels = chn.HeightPixels
        wOutputInstrumentID = chn.OutputInstrumentID
    End Sub

    Private Sub RestoreAudioTrack(ByVal Project As Project.ProjectClass)
        'adds
        If Project.Edit.Track.AddCustomAudioTrack(wType, ChannelID, wOutputID) = True Then
            ' AddCustomAudioTrack gets the saved type, the original ID and the output device. Only
            ' when it returns True is the track looked up by that ID and filled in; otherwise the
            ' user gets a message box and nothing else is restored.
            Dim chn As AudioChannel = Project.AudioChannel(ChannelID)


            'restore previous values
            chn.ChannelName = wChannelName
            chn.ChannelNumber = wChannelNumber
            chn.EventsColorRGB = wEventsColorRGB
            chn.TitleColorIndex = wTitleColorIndex
            chn.IsVideoAudio = IsVideoAudio
            chn.IsMusicChannel = IsMusicChannel
            chn.InputDeviceVSTChannel = wInputVSTChannel
            chn.InputDeviceID = wInputID
            chn.SetHeight(wHeightPixels)
            ' The tracks view is refreshed once the basic fields are back, before signal, events,
            ' clip FX, plug-in chain and sends are restored in that order.
            Project.RaiseEvent_UpdateTracksView(Me)

            'signal
            SignalSettings.RestoreState(Project, ChannelID)

            'events
            Events.RestoreState(Project, ChannelID)

            'FXes
            FXData.RestoreState(Project, ChannelID)

            'auxList
            Auxiliars.RestoreState(Project, ChannelID)

            'Automation
            chn.AudioEngineEvents.LockEventList()
            ' The event list and then the channel's automation are locked while the saved
            ' automation is appended, and they are released in reverse order.
            chn.AudioEngineChannel.Automation_LockChannel()
            For Each autoObj In AutomationStates
                ' copyObj supplies the saved automation object, which is appended after whatever
                ' the new track already holds.
                chn.Automation.Add(autoObj.copyObj)
            Next
            chn.AudioEngineChannel.Automation_UnLockChannel()
            chn.AudioEngineEvents.UnLockEventList()

        Else
            MsgBox("Error restoring undo")
        End If
    End Sub

    Private Sub RestoreMidiTrack(ByVal Project As Project.ProjectClass)
        ' The new channel takes back the removed channel's ID.
        Dim chn As MidiChannel = Project.MidiChannel(Project.Edit.Track.AddNewMidiTrack(ChannelID))
        chn.ChannelName = wChannelName
        chn.ChannelNumber = wChannelNumber
        chn.EventsColorRGB = wEventsColorRGB
        chn.TitleColorIndex = wTitleColorIndex
        chn.SetHeight(wHeightPixels)
        ' The saved ID is applied only when it is non-zero; 0 keeps the default instrument of the
        ' new MIDI track.
        If wOutputInstrumentID <> 0 Then chn.OutputInstrumentID = wOutputInstrumentID
        SignalSettings.RestoreState(Project, ChannelID)
        InstrumentSettings.RestoreState(Project, ChannelID)
        Events.RestoreState(Project, ChannelID)
        ' The MIDI path locks only the automation, not the event list, while appending copies, and
        ' it refreshes the tracks view last, after signal, instrument and events are restored.
        chn.AudioEngineChannel.Automation_LockChannel()
        For Each autoObj In AutomationStates
            chn.Automation.Add(autoObj.copyObj)
        Next
        chn.AudioEngineChannel.Automation_UnLockChannel()
        Project.RaiseEvent_UpdateTracksView(Me)
    End Sub

End Class
End Namespace
