' Base for every undo state. SaveState records the channel, calls the subclass's pvSaveState and
' marks the state as saved. RestoreState calls pvRestoreState only once that mark is set, stopping
' the audio engine around it when the subclass asks for that. Subclasses can take unique file
' paths for data on disk from a counter shared by all instances.
Imports System.IO
Imports AudioEngine
Imports BriteRel

Namespace UndoState

    Public MustInherit Class UndoState_ParentClass

        Public UndoType As UndoStateTypeENUM
        Public StallsAudioEngine As Boolean
        Public ChannelID As Long
        Private StateSaved As Boolean
        Protected Shared UndoStateFileCounter As Long
        Public EventID As Long
        Protected wSingleEventUndo As Boolean = False
        Public UndoFolder As String
        Protected UndoPath As String

        Public Sub New()
        End Sub

        Protected Function GetUndoFilePath() As String
            If UndoFolder = "" Then Throw New Exception("GetUndoFilePath - Folder path is empty")
            UndoStateFileCounter += 1
            ' The shared counter rises on every call across all instances, so successive calls
            ' return undo.1, undo.2 and so on inside UndoFolder.
            Return UndoFolder & "\undo." & UndoStateFileCounter
        End Function
        ReadOnly Property SingleEventUndo() As Boolean
            Get
                Return wSingleEventUndo
            End Get
        End Property

        Public Sub SaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
            Me.ChannelID = ChannelID
            If wSingleEventUndo AndAlso EventID = 0 Then Throw New Exception("Single event undo: Fill Event ID")
            pvSaveState(Project, ChannelID)
            StateSaved = True
        End Sub
        Protected MustOverride Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Public Sub RestoreState(ByVal Project As Project.ProjectClass, Optional ByVal ChannelID As Long = -1)
            If StateSaved = False Then Exit Sub

            If StallsAudioEngine Then Project.StopEngine()

            ' -1 means restore into the channel recorded by SaveState; any other ID sends the
            ' restore to that channel instead.
            If ChannelID <> -1 Then
                pvRestoreState(Project, ChannelID)
            Else
                pvRestoreState(Project, Me.ChannelID)
            End If

            If StallsAudioEngine Then Project.StartStopIdleIfNecessary()
        End Sub
        Protected MustOverride Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

    End Class

End Namespace
