' Undoes removing effects from one audio clip. pvSaveState clones the clip's FX settings and calls
' DoFxSnapshot on the clone, which builds the VSTDataSnapshot that restore reads. pvRestoreState
' finds the saved IDs the clip no longer has, puts a fresh clone of the saved settings back on the
' clip, and reloads each missing plug-in from its snapshot item into the shared clip FX pool under
' its original ID. The clip is located by EventID and ChannelID.
Namespace UndoState
Public Class ClipFxRemoved
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private FX_SettingsCopy As AudioEngine.AudioClipFX_Settings


    Sub New()
        wSingleEventUndo = True
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

        Dim chn As AudioChannel = DirectCast(Project.Channel(ChannelID), AudioChannel)
        If chn IsNot Nothing Then
            Dim wev As AudioEngine.WaveEventClass = DirectCast(Project.Util.FindEvent(EventID, ChannelID, True), AudioEngine.WaveEventClass)

            Dim ListOfFxRemoved As New List(Of Long)(20)
            ' This scan mirrors ClipFxAdded, walking the saved IDs and keeping those the clip
            ' lacks. For example, saved {5, 9, 12} and current {5} gives {9, 12}.
            With wev.FXSettings
                'find removed FX 
                For n As Integer = 0 To FX_SettingsCopy.FXCount - 1
                    Dim vstid As Long = FX_SettingsCopy.FXIDList(n)
                    Dim found As Boolean = False
                    For j As Integer = 0 To .FXCount - 1
                        If .FXIDList(j) = vstid Then
                            found = True
                            Exit For
                        End If
                    Next
                    If found = False Then ListOfFxRemoved.Add(vstid)
                Next
            End With
            'restore removed fxes
            If ListOfFxRemoved.Count Then
                ' IsRunning is read once, so the Finally unlocks exactly when the lock was taken,
                ' even if loading a plug-in throws. Nothing here runs unless at least one saved
                ' effect is missing.
                Dim engine As Boolean = Project.AudioEngineOBJ.IsRunning
                If engine Then chn.AudioEngineEvents.LockEventList()
                Try
                    ' The whole settings object is replaced by the saved clone. Effects still on
                    ' the clip keep their entries, and only the missing IDs need new pool objects
                    ' below.
                    wev.FXSettings = DirectCast(FX_SettingsCopy.Clone, AudioEngine.AudioClipFX_Settings)
                    ' The clone shares the saved snapshot, which is cleared on the clip, so a later
                    ' restore of the clip does not load its plug-ins into the pool a second time.
                    wev.FXSettings.VSTDataSnapshot = Nothing
                    wev.FXSettings.ChangeFXPathOrderFLAG = True
                    For Each VstObjID In ListOfFxRemoved
                        ' The snapshot item is looked up by the removed FX ID and supplies the
                        ' path, bypass state, original ID, display name and program chunk.
                        Dim vstsnap = FX_SettingsCopy.VSTDataSnapshot.Item(VstObjID)
                        Dim fxpath As String = vstsnap.VSTPath
                        Dim VstObj = VSTManager.Manager.GetVSTObj(fxpath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                        ' If the plug-in fails to load, this ID is skipped and nothing is added to
                        ' the pool for it.
                        If VSTUtil.LoadVstEX(VstObj, fxpath, Project.GetHashCode) Then
                            VstObj.workMode = AudioEngine.VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                            VstObj.Bypass = vstsnap.Bypass
                            VstObj.ObjectID = vstsnap.OriginalID 'ReAsign original ID to the fx obj
                            VstObj.DisplayName = vstsnap.DisplayName

                            ' The plug-in is initialised with the engine's current buffer size and
                            ' sample rate before its saved program chunk is loaded. It is then
                            ' added to the pool, where clip code looks objects up by ID.
                            VstObj.Init(0, AudioEngine.AE.ASIO_BufferSize, AudioEngine.AE.SampleRate, False)
                            VstObj.Program_LoadFromArray(vstsnap.ChunkData)
                            AudioEngine.AudioClipFX_Settings.ClipFXPool.AddVST(VstObj)
                        End If
                    Next
                Finally
                    If engine Then chn.AudioEngineEvents.UnLockEventList()
                End Try
            End If
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)
        End If

        End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim wev As AudioEngine.WaveEventClass = DirectCast(Project.Util.FindEvent(EventID, ChannelID, True), AudioEngine.WaveEventClass)
        FX_SettingsCopy = DirectCast(wev.FXSettings.Clone, AudioEngine.AudioClipFX_Settings)
        FX_SettingsCopy.DoFxSnapshot(0, False)
    End Sub


End Class
End Namespace
