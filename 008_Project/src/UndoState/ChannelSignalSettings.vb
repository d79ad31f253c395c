' Keeps an undo copy of a channel's mixer signal values. pvSaveState tags the state as
' SignalSettings and reads pan, volume and name from an audio or MIDI channel, plus trim and voice
' removal for audio or velocity for MIDI. pvRestoreState writes the same set back to whichever
' type the channel now is and raises that channel's properties update. ChannelRemoved uses an
' instance of it as one part of its snapshot.
Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions
Imports BriteRel.iCustomEventDefinitions

Namespace UndoState
Public Class ChannelSignalSettings
    Inherits UndoState_ParentClass
    Implements ICloneable

    Private wPan As Double
    Private wTrim As Double
    Private wVolume As Double
    Private wChannelName As String
    Private wVoiceRemoval As Double
    ''' <summary>
    ''' The default of 100 stays for audio channels, whose restore never reads velocity.
    ''' </summary>
    Private wVelocity As Integer = 100

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.SignalSettings

        Dim ch = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            wPan = achn.Pan
            wTrim = achn.Trim
            wVolume = achn.Volume
            wChannelName = achn.ChannelName
            wVoiceRemoval = achn.VoiceRemoval
        ElseIf TypeOf ch Is MidiChannel Then
            Dim mchn = DirectCast(ch, MidiChannel)
            wPan = mchn.Pan
            wVolume = mchn.Volume
            wChannelName = mchn.ChannelName
            wVelocity = mchn.Velocity
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim ch = Project.Channel(ChannelID)
        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)
            achn.Pan = wPan
            achn.Trim = wTrim
            achn.Volume = wVolume
            ' The name is part of this snapshot too, so restoring signal settings also reverts a
            ' rename made since the save.
            achn.ChannelName = wChannelName
            achn.VoiceRemoval = wVoiceRemoval
            achn.RaiseEvent_UpdateProperties()
        ElseIf TypeOf ch Is MidiChannel Then
            Dim mchn = DirectCast(ch, MidiChannel)
            ' MIDI pan and volume are held as Double and written back through CInt, which rounds
            ' to the nearest value with ties to even, so 64.5 becomes 64.
            mchn.Pan = CInt(wPan)
            mchn.Volume = CInt(wVolume)
            mchn.ChannelName = wChannelName
            mchn.Velocity = wVelocity
            mchn.RaiseEvent_UpdateProperties()
        End If
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

End Class
End Namespace
