' Keeps an undo copy of a channel's name and event colour. pvSaveState records the channel ID and
' reads both values from an audio or a MIDI channel. pvRestoreState writes the name back through
' the track editor, sets the colour on whichever of the two types the channel now is, and
' refreshes the tracks view and that channel's events. A channel of any other type misses both
' colour branches, and saving it leaves the fields unset.
Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions
Imports BriteRel.iCustomEventDefinitions

Namespace UndoState
Public Class ChannelPropertiesChange
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private wName As String
    Private wColor As Integer

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)

        Project.Edit.Track.SetTrackName(ChannelID, wName)

        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            ' Audio and MIDI channels each expose EventsColorRGB on their own type, so each one
            ' needs its own cast before the colour is assigned.
            achn.EventsColorRGB = wColor
        ElseIf TypeOf ch Is MidiChannel Then
            Dim mchn = DirectCast(ch, MidiChannel)
            mchn.EventsColorRGB = wColor
        End If

        Project.RaiseEvent_UpdateTracksView(Me)

        Project.RaiseEvent_UpdateEventsView(Me, ChannelID)

    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Me.ChannelID = ChannelID
        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            wColor = achn.EventsColorRGB
            wName = achn.ChannelName
        ElseIf TypeOf ch Is MidiChannel Then
            Dim mchn = DirectCast(ch, MidiChannel)
            wColor = mchn.EventsColorRGB
            wName = mchn.ChannelName
        End If


    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class
End Namespace
