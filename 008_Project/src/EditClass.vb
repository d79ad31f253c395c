''' <summary>
''' Groups the event, automation, track and extra editors, each built with the same project, and
''' relays view refresh requests.
''' </summary>
Public Class EditClass
    Inherits EditParentClass

    Public Events As EditEventsClass
    Public Automation As EditAutomationClass
    Public Track As EditTrackClass
    Public Extra As EditExtraClass

    Public Event evUpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long)
    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject

        Events = New EditEventsClass(wProject)
        Automation = New EditAutomationClass(wProject)
        Track = New EditTrackClass(wProject)
        Extra = New EditExtraClass(wProject)
    End Sub

    ''' <summary>
    ''' Raises evUpdateEventsView so subscribers can refresh the given channel's events view.
    ''' </summary>
    Public Sub UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent evUpdateEventsView(Sender, ChannelID)
    End Sub
End Class
