' Undo state for the project's video settings: saving keeps a clone of the video info, and
' restoring assigns a fresh clone back to the project and raises a VideoChanged message.
Imports AudioEngine
Imports BriteRel

Namespace UndoState

    Public Class VideoChange
        Inherits UndoState_ParentClass
        Implements ICloneable

        Private VideoInfo As Project_VideoInfo

        Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
            Project.Video = CType(VideoInfo.Clone, Project_VideoInfo)
            Project.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoChanged, Nothing)
        End Sub

        Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
            Me.ChannelID = ChannelID
            VideoInfo = CType(Project.Video.Clone, Project_VideoInfo)
        End Sub

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return Me.MemberwiseClone
        End Function

        Public Sub New()
            ' Makes RestoreState stop the audio engine before the video is replaced and restart it
            ' afterwards when necessary.
            StallsAudioEngine = True
            UndoType = UndoStateTypeENUM.Video
        End Sub
    End Class

End Namespace
