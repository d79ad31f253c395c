''' <summary>
''' Stores a MIDI message as four raw integers, together with its sample position in the audio
''' stream. RawData(0) holds the whole status byte, and the type and channel are decoded from it on
''' demand; MidiEvent instead splits them at construction. Sorting follows sample position, with the
''' same note-off-first tie rule as MidiEvent.
''' </summary>
Public Class RawMidiEvent
    Implements IComparable(Of RawMidiEvent)
    Implements ICloneable

    Public RelativeSamplePos As Long 'changes every startbuffer
    Public AbsoluteSamplePos As Long
    Public RawData(3) As Int32

    Public ReadOnly Property IsNoteEvent As Boolean
        Get
            If (RawData(0) And &HF0) = &H90 OrElse (RawData(0) And &HF0) = &H80 Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property IsNoteOffEvent As Boolean
        Get
            'cases for NoteOffEvent
            If (RawData(0) And &HF0) = &H80 Then Return True
            If (RawData(0) And &HF0) = &H90 And RawData(2) = 0 Then Return True
            Return False
        End Get
    End Property

    Public Function CompareTo(ByVal other As RawMidiEvent) As Integer Implements System.IComparable(Of RawMidiEvent).CompareTo
        ' Sorts by the sample offset difference cast to Integer. At equal offsets, note-offs come
        ' before note-ons, including a NoteOn with velocity 0 in RawData(2).
        Dim r As Integer = CInt(RelativeSamplePos - other.RelativeSamplePos)
        If r = 0 Then
            If IsNoteEvent AndAlso other.IsNoteEvent Then
                Dim iso_this = IsNoteOffEvent
                Dim iso_opther = other.IsNoteOffEvent
                If iso_this And iso_opther Then
                    Return 0 'NoteOff before NoteOn
                ElseIf iso_this Then
                    Return -1
                ElseIf iso_opther Then
                    Return 1
                End If
                Return 0
            Else
                Return 0
            End If
        Else
            Return r
        End If

    End Function

    Public Overrides Function ToString() As String
        Return Hex(RawData(0)) & " " & RawData(1)
    End Function

    Public ReadOnly Property EventType As MidiEvent.MidiEvent_Type
        Get
            Return RawData(0) And &HF0
        End Get
    End Property

    Public ReadOnly Property ChannelNumber As Integer
        Get
            Return RawData(0) And &HF
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' DataByte1 is the full status byte, for example 0x91 for NoteOn on channel 1, followed by the
    ''' note and velocity.
    ''' </summary>
    Public Sub New(ByVal RelativeSamplePos As Long, ByVal DataByte1 As Int32, ByVal DataByte2 As Int32, ByVal DataByte3 As Int32, Optional ByVal DataByte4 As Int32 = 0)
        RawData(0) = DataByte1
        RawData(1) = DataByte2
        RawData(2) = DataByte3
        RawData(3) = DataByte4
        Me.RelativeSamplePos = RelativeSamplePos
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' A shallow copy: the clone shares the RawData array with the original, so changing one's
        ' bytes changes the other's.
        Return MemberwiseClone()
    End Function
End Class
