' Keeps a copy of every event on one channel; it is used alone and inside ChannelRemoved.
' pvSaveState clones each wave event of an audio channel, or each MIDI event of a MIDI channel,
' into a list. pvRestoreState installs that list as the channel's event list under the event-list
' lock and refreshes that channel's events view. For audio clips whose FX settings carry a VST
' snapshot, restore also reloads their plug-ins into the clip FX pool and swaps in a clone with
' the snapshot cleared.
Imports BriteRel
Imports BriteRel.iCustomEventDefinitions
Imports AudioEngine.AudioEventsData

Namespace UndoState
Public Class EventsCopy
    Inherits UndoState_ParentClass
    Implements ICloneable

    ''' <summary>
    ''' Filled only when the saved channel is MIDI; otherwise it stays Nothing, as wWaveEventsList
    ''' does for MIDI.
    ''' </summary>
    Private MidiEventsList As List(Of AudioEngine.MidiEvent)

    Private wWaveEventsList As List(Of AudioEngine.WaveEventClass)
    ''' <summary>
    ''' Returns the saved list itself rather than a copy, so changes made through it alter what
    ''' restore installs.
    ''' </summary>
    ReadOnly Property WaveEventsList As List(Of AudioEngine.WaveEventClass)
        Get
            Return wWaveEventsList
        End Get
    End Property


    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.Events

        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            'audio events are all the same class for this reason no restore events or save events are needed
            wWaveEventsList = New List(Of AudioEngine.WaveEventClass)
            Dim achn = DirectCast(ch, AudioChannel)

            ' Events are cloned one by one instead of sharing the channel's list.
            For Each wEvent In achn.AudioEngineEvents.EventsList
                wWaveEventsList.Add(DirectCast(wEvent.Clone, AudioEngine.WaveEventClass))
            Next

        ElseIf TypeOf ch Is MidiChannel Then

            MidiEventsList = New List(Of AudioEngine.MidiEvent)
            Dim mchn = DirectCast(ch, MidiChannel)
            For Each mevent In mchn.AudioEngineEvents.MidiEvents
                MidiEventsList.Add(DirectCast(mevent.Clone, AudioEngine.MidiEvent))
            Next

        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim ch = Project.Channel(ChannelID)


        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)

            With achn.AudioEngineEvents
                .LockEventList()
                ' The saved list object itself becomes the channel's event list, so the loop below
                ' edits that object in place.
                .EventsList = wWaveEventsList

                'restore FX for each event if they have one
                Dim maxi As Integer = .EventsList.Count - 1
                ' The loop only replaces entries by index and never adds or removes any, so a
                ' count taken once stays valid.
                For n As Integer = 0 To maxi
                    Dim wevent = .EventsList(n)
                    ' Only events carrying a snapshot need their plug-ins rebuilt. For example, if
                    ' only the second of three clips has one, only index 1 is cloned and replaced.
                    If wevent.FXSettings.VSTDataSnapshot IsNot Nothing Then
                        ' The clone receives the rebuilt plug-ins and a cleared snapshot, then
                        ' takes the original's slot in the list.
                        wevent = DirectCast(wevent.Clone, AudioEngine.WaveEventClass)
                        RestoreFXFromSnapshot(Project, achn, wevent)
                        wevent.FXSettings.VSTDataSnapshot = Nothing
                        .EventsList(n) = wevent
                        wevent.FXSettings.ChangeFXPathOrderFLAG = True
                    End If
                Next

                achn.AudioEngineEvents.UnLockEventList()
            End With
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)


        ElseIf TypeOf ch Is MidiChannel Then
            Dim mchn = DirectCast(ch, MidiChannel)
            'audio events are all the same class for this reason no restore events or save events are needed
            mchn.AudioEngineEvents.LockEventList()
            ' MIDI events need no plug-in rebuild, so the saved list is swapped in as it is.
            mchn.AudioEngineEvents.MidiEvents = MidiEventsList
            mchn.AudioEngineEvents.UnLockEventList()
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
        End If


    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function


    Sub RestoreFXFromSnapshot(ByVal Project As Project.ProjectClass, ByVal Chn As AudioChannel, ByVal wEvent As AudioEngine.WaveEventClass)
        ' Callers check the snapshot before calling; calling this without one raises an exception
        ' rather than doing nothing.
        If wEvent.FXSettings.VSTDataSnapshot Is Nothing Then Throw New Exception("No VST snapshot")

        With wEvent.FXSettings.VSTDataSnapshot
            ' Each item is loaded from its path and given back its bypass state, original ID and
            ' display name. It is then initialised at the engine's buffer size and sample rate,
            ' loaded with its program chunk, and added to the pool. Items whose plug-in fails to
            ' load are skipped.
            If .Items.Count > 0 Then
                For Each data As AudioEngine.VSTDataSnapshot_Class.VSTData_Item_Class In .Items
                    Dim VSTpath As String = data.VSTPath
                    Dim VSTOBj As AudioEngine.VSTFx = VSTManager.Manager.GetVSTObj(VSTpath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                    If VSTUtil.LoadVstEX(VSTOBj, VSTpath, Project.GetHashCode) Then
                        VSTOBj.workMode = AudioEngine.VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                        VSTOBj.Bypass = data.Bypass
                        VSTOBj.ObjectID = data.OriginalID 'ReAsign original ID to the fx obj
                        VSTOBj.DisplayName = data.DisplayName
                        VSTOBj.Init(0, AudioEngine.AE.ASIO_BufferSize, AudioEngine.AE.SampleRate, False)
                        VSTOBj.Program_LoadFromArray(data.ChunkData)
                        AudioEngine.AudioClipFX_Settings.ClipFXPool.AddVST(VSTOBj)
                    End If
                Next
            End If
        End With
    End Sub

End Class
End Namespace
