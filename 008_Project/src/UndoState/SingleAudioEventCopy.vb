' Undo state that keeps a copy of one wave event and puts it back into its audio channel on
' restore. Saving looks up the event by EventID. The base class requires EventID to be set before
' SaveState, because the constructor marks this as a single-event undo. Restoring clones the
' stored copy again, rebuilds any effect plugins from the copy's VST snapshot into the clip effect
' pool, and replaces the live event while the event list is locked. It then asks the project to
' refresh that channel's events view.
Imports AudioEngine
Imports BriteRel

Namespace UndoState

    Public Class SingleAudioEventCopy
        Inherits UndoState_ParentClass
        Implements ICloneable

        ''' <summary>
        ''' Holds the result of Clone rather than the live event; restore hands the channel a
        ''' further clone, so this copy can be restored more than once.
        ''' </summary>
        Private wWaveEvents As WaveEventClass

        Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
            UndoType = UndoStateTypeENUM.Events

            Dim Chn As Object = Project.Channel(ChannelID)
            ' Only audio channels hold wave events; for any other channel type nothing is stored.
            If TypeOf Chn Is AudioChannel Then
                Dim AudChn As AudioChannel = CType(Chn, AudioChannel)
                wWaveEvents = CType(AudChn.AudioEngineEvents.GetEvent(EventID), WaveEventClass)
                wWaveEvents = CType(wWaveEvents.Clone, WaveEventClass)
            End If
        End Sub

        Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
            Dim Chn As Object = Project.Channel(ChannelID)
            If TypeOf Chn Is AudioChannel Then
                Dim AudChn As AudioChannel = CType(Chn, AudioChannel)
                ' The event list stays locked from before the clone until after ReplaceEvent.
                AudChn.AudioEngineEvents.LockEventList()
                Dim NewEvent As WaveEventClass = CType(wWaveEvents.Clone, WaveEventClass)
                'Splitted events can be saved in a temporary datastructure because we don't create new object but adjust the existing one
                If NewEvent.FXSettings.VSTDataSnapshot IsNot Nothing Then
                    'restore a fx setting
                    RestoreFXFromSnapshot(Project, AudChn, NewEvent)
                    NewEvent.FXSettings.VSTDataSnapshot = Nothing
                    NewEvent.FXSettings.ChangeFXPathOrderFLAG = True
                End If
                AudChn.AudioEngineEvents.ReplaceEvent(EventID, NewEvent)
                AudChn.AudioEngineEvents.UnLockEventList()
                Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
            End If
        End Sub

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' MemberwiseClone is shallow, so a clone shares the same stored event object.
            Return Me.MemberwiseClone
        End Function

        Public Sub RestoreFXFromSnapshot(ByVal Project As Project.ProjectClass, ByVal Chn As AudioChannel, ByVal wEvent As WaveEventClass)
            ' Callers must check for a snapshot first; without one this throws.
            If wEvent.FXSettings.VSTDataSnapshot Is Nothing Then Throw New Exception("No VST snapshot")
            With wEvent.FXSettings.VSTDataSnapshot
                If .Items.Count > 0 Then
                    For Each Item As VSTDataSnapshot_Class.VSTData_Item_Class In .Items
                        Dim vstPath As String = Item.VSTPath
                        Dim VstObj As VSTFx = VSTManager.Manager.GetVSTObj(vstPath, AE.SampleRate, Project.AudioEngineOBJ.MidiClock)

                        ' Items whose plugin fails to load are skipped, and the remaining ones are
                        ' still restored.
                        If VSTUtil.LoadVstEX(VstObj, vstPath, Project.GetHashCode) = True Then
                            VstObj.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                            VstObj.Bypass = Item.Bypass 'Set bypass state
                            VstObj.ObjectID = Item.OriginalID 'Original ObjectID is copied here, so is possible to use suspend even in the undo state
                            VstObj.DisplayName = Item.DisplayName
                            ' Initialised with the engine's current buffer size and sample rate
                            ' before the saved chunk is loaded into it.
                            VstObj.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
                            VstObj.Program_LoadFromArray(Item.ChunkData)
                            AudioClipFX_Settings.ClipFXPool.AddVST(VstObj)
                        End If
                    Next
                End If
            End With
        End Sub

        Public Sub New()
            ' Turns on the EventID check in SaveState.
            wSingleEventUndo = True
        End Sub

    End Class

End Namespace
