' Keeps an undo copy of the project's channel order. pvSaveState copies Project.ChannelsOrder into
' a new private list. pvRestoreState puts that order back and refreshes the tracks view and every
' channel's events view.
Namespace UndoState
Public Class ChannelOrder
    Inherits UndoState_ParentClass
    Implements ICloneable


    Private OrderListCopy As List(Of Long)


    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

        Project.ChannelsOrder.Clear()
        ' Clear and AddRange refill the project's existing list in place, so anything holding
        ' Project.ChannelsOrder sees the restored order.
        Project.ChannelsOrder.AddRange(OrderListCopy)

        Project.RaiseEvent_UpdateTracksView(Me)

        Project.RaiseEvent_UpdateEventsView(Me, -1)

    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        ' Each save builds a new list, so later changes to the live order cannot reach the copy.
        OrderListCopy = New List(Of Long)
        OrderListCopy.AddRange(Project.ChannelsOrder)
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class
End Namespace
