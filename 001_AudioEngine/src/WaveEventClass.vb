Imports System.Xml.Serialization

''' <summary>
''' An audio clip on a track: the part StartSampleMS..EndSampleMS of the file FilePath, placed at
''' BeatPos, with gain (dB), fades (in beats; AudioEventsData works out their length in ms) and its
''' clip effects. Saved in project files.
''' </summary>
Public Class WaveEventClass
    Implements IComparable(Of WaveEventClass)
    Implements ICloneable

    Public ID As Long
    Public BeatPos As Double
    Public StartSampleMS As Double
    Public EndSampleMS As Double
    Public FadeIN_LengthBeats As Double
    Public FadeOUT_LengthBeats As Double
    Public FadeIN_LengthMS As Double
    Public FadeOUT_LengthMS As Double
    Public Gain As Double
    Public Muted As Boolean
    <XmlIgnore()> Public Selected As Boolean
    Public Title As String = ""
    Public FilePath As String = ""
    Public FXSettings As New AudioClipFX_Settings

    <XmlIgnore()> Public ReadOnly Property LengthMS As Double
        Get
            Return EndSampleMS - StartSampleMS
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property IsMIDI As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Beat where the clip ends, at the tempo of the clock.</summary>
    Public Function GetEndBeatN(ByVal Clock As MidiClock, Optional ByRef TempoMap As Integer = 0) As Double
        Dim StartSample As Long = Clock.GetSample_From_BeatN(BeatPos, TempoMap)
        Return Clock.GetBeatN_From_Sample(StartSample + CLng(LengthMS * Clock.SampleRate / 1000), TempoMap)
    End Function

    Public Function CompareTo(ByVal other As WaveEventClass) As Integer Implements IComparable(Of WaveEventClass).CompareTo
        Return BeatPos.CompareTo(other.BeatPos)
    End Function

    ''' <summary>The copy has its own clip effect settings (which still name the same pooled effects).</summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim C As WaveEventClass = DirectCast(MemberwiseClone(), WaveEventClass)
        C.FXSettings = DirectCast(FXSettings.Clone, AudioClipFX_Settings)
        Return C
    End Function
End Class
