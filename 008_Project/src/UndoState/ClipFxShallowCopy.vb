Namespace UndoState
''' <summary>
''' Restores a clip's effect settings by cloning the saved copy back. No plug-in objects are
''' created, loaded or freed.
''' </summary>
Public Class ClipFxShallowCopy
    Inherits UndoState_ParentClass
    Implements ICloneable

    ''' <summary>
    ''' Snapshot of the clip's effect settings, taken in pvSaveState and cloned again on restore, so
    ''' the event never holds this stored object itself.
    ''' </summary>
    Private FX_SettingsCopy As AudioEngine.AudioClipFX_Settings

    Sub New()
        wSingleEventUndo = True
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone copies only the field reference, so a cloned undo state shares the same
        ' FX_SettingsCopy object as this one.
        Return Me.MemberwiseClone
    End Function

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

        Dim chn As AudioChannel = DirectCast(Project.Channel(ChannelID), AudioChannel)
        If chn IsNot Nothing Then
            Dim wev As AudioEngine.WaveEventClass = DirectCast(Project.Util.FindEvent(EventID, ChannelID, True), AudioEngine.WaveEventClass)
            Dim vOid As Long = 0

            ' Here the lock depends on IsPlayingOrRecording, while ClipFxRemoved checks
            ' AudioEngineOBJ.IsRunning.
            Dim engine As Boolean = Project.IsPlayingOrRecording
            ' The event list is locked only while playing or recording; when stopped, the settings
            ' are swapped without locking.
            If engine = True Then chn.AudioEngineEvents.LockEventList()

            'restore snapshot
            wev.FXSettings = DirectCast(FX_SettingsCopy.Clone, AudioEngine.AudioClipFX_Settings)
            ' Set on the newly assigned settings object, after the swap, so the flag is not lost
            ' with the replaced settings.
            wev.FXSettings.ChangeFXPathOrderFLAG = True

            If engine = True Then chn.AudioEngineEvents.UnLockEventList()

            Project.RaiseEvent_UpdateEventsView(Me, ChannelID)

        End If
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim wev As AudioEngine.WaveEventClass = DirectCast(Project.Util.FindEvent(EventID, ChannelID, True), AudioEngine.WaveEventClass)
        ' Stores a clone rather than the event's own settings object, so later edits to the clip's
        ' effects leave the snapshot unchanged.
        FX_SettingsCopy = DirectCast(wev.FXSettings.Clone, AudioEngine.AudioClipFX_Settings)

    End Sub


End Class
End Namespace
