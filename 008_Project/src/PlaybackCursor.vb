' Holds a project's playback cursor position and announces changes through PositionChanged.
' SetPosition is the user-side setter. It is ignored while recording, turns negative values into
' 0, and while playing seeks the project instead of raising the event. PlaybackCursorPROJECT adds
' Project_SetPosition, which stores any value and always raises the event with the given
' PlayerChange flag.
Imports System.ComponentModel


Public Class PlaybackCursor
    Protected wPosition As Double
    Public Project As ProjectClass
    Public Event PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
   
    Protected Sub RaiseEvent_PositionChanged(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
        RaiseEvent PositionChanged(NewPos, PlayerChange)
    End Sub

    ''' <summary>
    ''' Set a new Playback Position
    ''' </summary>
    ''' <param name="NewPos">New Position</param>
    Public Sub SetPosition(ByVal NewPos As Double)
        If Project.IsRecording = True Then Exit Sub
        If NewPos < 0 Then NewPos = 0
        wPosition = NewPos
        If Project.IsPlaying = True Then
            Project.Seek(NewPos)
        Else
            RaiseEvent PositionChanged(NewPos, False)
        End If
    End Sub

    Public ReadOnly Property Position() As Double
        Get
            Return wPosition
        End Get
    End Property

    Public ReadOnly Property PositionSECS() As Double
        Get
            ' Converts the stored position to samples with the project's clock, then divides by
            ' the engine sample rate to get seconds.
            Return Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(wPosition, 0) / AudioEngine.AE.SampleRate
        End Get
    End Property

    Public Sub New(ByVal wProject As ProjectClass)
        MyBase.New()
        Project = wProject
    End Sub

End Class

Public Class PlaybackCursorPROJECT
    Inherits PlaybackCursor


    Public Sub Project_SetPosition(ByVal NewPos As Double, ByVal PlayerChange As Boolean)
        wPosition = NewPos
        RaiseEvent_PositionChanged(NewPos, PlayerChange)
    End Sub

    Public Sub New(ByVal wProject As ProjectClass)
        MyBase.New(wProject)
    End Sub

End Class
