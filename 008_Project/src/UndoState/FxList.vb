' Keeps an undo copy of an audio channel's insert settings, without the plug-in objects' program
' state. pvSaveState collects InsertData from index 0 to TotalInserts - 1 into a list.
' pvRestoreState passes that list to ChangeInsertSettings and raises the all-inserts update. Both
' directions throw an exception for any channel that is not an AudioChannel.
Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions
Imports BriteRel.iCustomEventDefinitions

Namespace UndoState
Public Class FxList
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private wList As List(Of InsertDataClass)

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.FxList
      
        ' A new list is made on each save, so repeated saves never mix entries.
        wList = New List(Of InsertDataClass)
        
        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            For i As Integer = 0 To achn.TotalInserts - 1
                wList.Add(achn.InsertData(i))
            Next
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            achn.ChangeInsertSettings(wList)
            achn.RaiseEvent_UpdateAllInserts()
        Else
            Throw New Exception("pvRestoreState: Invalid channel type")
        End If


    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class
End Namespace
