' Undoes adding effects to one audio clip. pvSaveState finds the clip by EventID on the channel
' and keeps a clone of its FX settings. pvRestoreState compares the clip's current FX IDs with
' that clone and treats each ID missing from the clone as added: it removes that ID from the clip
' and frees the plug-in from the shared clip FX pool. Effects that existed at save time are left
' untouched.
Namespace UndoState
Public Class ClipFxAdded
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private FX_SettingsCopy As AudioEngine.AudioClipFX_Settings
    Private wResultID As Long

    Public ReadOnly Property ResultID As Long
        Get
            Return wResultID
        End Get
    End Property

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

            'restore copy
            Dim ListOfFxNew As New List(Of Long)(20)
            ' For each current FX ID, the nested loop scans the saved IDs. For example, saved {5,
            ' 9} and current {5, 9, 12} gives {12}. The list's capacity of 20 is only its starting
            ' size.
            With wev.FXSettings
                'find New FX 
                For n As Integer = 0 To .FXCount - 1
                    Dim vstid As Long = .FXIDList(n)
                    Dim found As Boolean = False
                    For j As Integer = 0 To FX_SettingsCopy.FXCount - 1
                        If FX_SettingsCopy.FXIDList(j) = vstid Then
                            found = True
                            Exit For
                        End If
                    Next
                    If found = False Then ListOfFxNew.Add(vstid)
                Next
                'delete new fxes
                If ListOfFxNew.Count Then
                    ' A non-zero Count converts to True, so this block runs only when at least one
                    ' added effect was found. The event list and the channel stay locked while the
                    ' effects are taken away.
                    chn.AudioEngineEvents.LockEventList()
                    chn.AudioEngineChannel.LockChannel()
                    For Each VstObjID In ListOfFxNew
                        ' The plug-in object is fetched from the pool by ID before that ID is
                        ' removed from the clip. The clip's FX path order is then flagged as
                        ' changed and the object is freed.
                        Dim VstObj = AudioEngine.AudioClipFX_Settings.ClipFXPool.VST(VstObjID)
                        .RemoveVSTbyID(VstObjID)
                        .ChangeFXPathOrderFLAG = True
                        VstObj.Free(False)
                    Next
                    chn.AudioEngineEvents.UnLockEventList()
                    chn.AudioEngineChannel.UnlockChannel()
                End If
            End With
            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)


        End If

    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim wev As AudioEngine.WaveEventClass = DirectCast(Project.Util.FindEvent(EventID, ChannelID, True), AudioEngine.WaveEventClass)
        FX_SettingsCopy = DirectCast(wev.FXSettings.Clone, AudioEngine.AudioClipFX_Settings)

    End Sub

End Class
End Namespace
