''' <summary>
''' Relays channel activity to listeners as .NET events. Each public Sub raises its matching event
''' and passes its argument through unchanged. MsgToProject maps generic project messages onto
''' events: solo and mute changes both raise one event with no argument, VST list changes raise an
''' event carrying the channel ID from Par1, and any other message is ignored.
''' </summary>
Public Class Project_ChannelEventsHandler
    Public Project As ProjectClass

    Public Event Show_ChannelTitleBar_ContextMenu(ByVal ChannelID As Long)
    Public Event ChannelSelected(ByVal ChannelID As Long)
    Public Event ChannelAdded(ByVal ChannelID As Long)
    Public Event ChannelRemoved(ByVal ChannelObj As Object)

    Public Event ChannelSoloMuteChanged()
    Public Event ChannelVSTListChanged(ByVal ChannelID As Long)

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub

    Public Sub MsgToProject(Sender As Object, Msg As MsgToProjectENUM, Par1 As Object, Par2 As Object)
        Select Case Msg

            Case MsgToProjectENUM.ChannelSoloChanged, MsgToProjectENUM.ChannelMuteChanged
                RaiseEvent ChannelSoloMuteChanged()

            Case MsgToProjectENUM.ChannelVSTListChanged
                ' Only Par1 is read here, and it must hold the channel ID as something CLng can
                ' convert; Sender and Par2 are ignored.
                RaiseEvent ChannelVSTListChanged(CLng(Par1))

        End Select
    End Sub


    Public Sub ChannelTitleBar_RightClick(ByVal ChannelID As Long)
        RaiseEvent Show_ChannelTitleBar_ContextMenu(ChannelID)
    End Sub

    Public Sub handlerChannelSelected(ByVal ChannelID As Long)
        RaiseEvent ChannelSelected(ChannelID)
    End Sub
    Public Sub RaiseEvent_ChannelAdded(ByVal ChannelID As Long)
        RaiseEvent ChannelAdded(ChannelID)
    End Sub
    Public Sub RaiseEvent_ChannelRemoved(ByVal ChannelObj As Object)
        RaiseEvent ChannelRemoved(ChannelObj)
    End Sub

End Class
