''' <summary>
''' Represents one timed MIDI or meta event, positioned in beats from the project start. The channel
''' and data bytes sit in a small integer array, and non-byte values such as tempo go in FloatData.
''' The constructors split a raw status byte into type and channel, while the shared factory methods
''' build note, controller and patch events directly. At equal beats, the ordering puts note-offs
''' before note-ons, so a sorted list releases a note before striking it again. Clone gives each
''' copy its own Data array.
''' </summary>
Public Class MidiEvent
    Implements IComparable(Of MidiEvent)
    Implements ICloneable

    ''' <summary>
    ''' For channel events this holds the status high nibble, for example 0x90; the channel is kept
    ''' in Data, not here.
    ''' </summary>
    Public EventType As MidiEvent_Type
    Public BeatN As Double 'position of the event from the start of the project
    ''' <summary>
    ''' Every constructor sizes this to four elements, indices 0 to 3. The importer's time and key
    ''' signature events store their own bytes here, so for them index 0 is not a channel.
    ''' </summary>
    Public Data As Int32() 'the first integer is always the Channel number
    ''' <summary>
    ''' The file importer stores tempo here in beats per minute.
    ''' </summary>
    Public FloatData As Double
    ''' <summary>
    ''' EndBeatN adds this span in beats to BeatN; nothing in this class sets it.
    ''' </summary>
    Public Length As Double
    Public ID As Int32
    ''' <summary>
    ''' Excluded from XML serialization, so a deserialized event starts unselected.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public Selected As Boolean
    '_______________________________________________________________________________________Constants___-
    Public Const Event_ChannelN_Index As Integer = 0
    ''' <summary>
    ''' These are indices into Data. Controller events reuse slots 1 and 2 for controller number and
    ''' value, the same slots notes use for note and velocity.
    ''' </summary>
    Public Const NoteEvent_Note_Index As Integer = 1
    Public Const NoteEvent_Velocity_Index As Integer = 2
    Public Const ControllerEvent_Type As Integer = 1
    Public Const ControllerEvent_Value As Integer = 2

    '_______________________________________________________________________________________Constants_END
    Public Enum MidiEvent_Type
        ''' <summary>
        ''' Channel message types equal the high nibble of the MIDI status byte, so a status byte
        ''' masked with 0xF0 converts directly to this enum.
        ''' </summary>
        NoteOff = &H80
        NoteOn = &H90
        AfterTouch = &HA0
        Controller = &HB0
        Patch = &HC0
        ChannelPressure = &HD0  'for all channels
        PitchWheel = &HE0
        SysEx = &HF0

        ''' <summary>
        ''' Meta types are 0xFF00 plus the meta type byte, the same numbering MidiFileImport builds
        ''' in ProcessMetaEvent. LoopJump lies above 16 bits and has no file byte.
        ''' </summary>
        Tempo = &HFF51
        TimeSignature = &HFF58
        KeySignature = &HFF59
        Marker = &HFF06
        LoopJump = &H10000
    End Enum


    Public Enum MidiChannel_SpecialEvent
        None
        AllNotesOff
    End Enum

    ''' <summary>
    ''' Values are MIDI controller numbers 0 to 127. Pitch_Wheel at 128 is an extra slot outside
    ''' that range, which the importer uses to keep pitch bend as a controller automation.
    ''' </summary>
    Public Enum Controllers
        Bank_Select = 0
        Modulation_Wheel_COARSE = 1
        Breath_controller_COARSE = 2
        Foot_Pedal_COARSE = 4
        Portamento_Time_COARSE = 5
        Data_Entry_COARSE = 6
        Volume_COARSE = 7
        Balance_COARSE = 8
        Pan_position_COARSE = 10
        Expression_COARSE = 11
        Effect_Control_1_COARSE = 12
        Effect_Control_2_COARSE = 13
        General_Purpose_Slider_1 = 16
        General_Purpose_Slider_2 = 17
        General_Purpose_Slider_3 = 18
        General_Purpose_Slider_4 = 19
        Bank_Select_FINE = 32
        Modulation_Wheel_FINE = 33
        Breath_controller_FINE = 34
        Foot_Pedal_FINE = 36
        Portamento_Time_FINE = 37
        Data_Entry_FINE = 38
        Volume_FINE = 39
        Balance_FINE = 40
        Pan_position_FINE = 42
        Expression_FINE = 43
        Effect_Control_1_FINE = 44
        Effect_Control_2_FINE = 45
        Hold_Pedal_ONOFF = 64
        Portamento_ONOFF = 65
        Sustenuto_Pedal_ONOFF = 66
        Soft_Pedal_ONOFF = 67
        Legato_Pedal_ONOFF = 68
        Hold_2_Pedal_ONOFF = 69
        Sound_Variation = 70
        Sound_Timbre = 71
        Sound_Release_Time = 72
        Sound_Attack_Time = 73
        Sound_Brightness = 74
        Sound_Control_6 = 75
        Sound_Control_7 = 76
        Sound_Control_8 = 77
        Sound_Control_9 = 78
        Sound_Control_10 = 79

        General_Purpose_Button_1_ONOFF = 80
        General_Purpose_Button_2_ONOFF = 81
        General_Purpose_Button_3_ONOFF = 82
        General_Purpose_Button_4_ONOFF = 83
        Effects_Level = 91
        Tremulo_Level = 92
        Chorus_Level = 93
        Celeste_Level = 94
        Phaser_Level = 95
        Data_Button_increment = 96
        Data_Button_decrement = 97
        Non_registered_Parameter_COARSE = 98
        Non_registered_Parameter_FINE = 99
        Registered_Parameter_COARSE = 100
        Registered_Parameter_FINE = 101
        All_Sound_Off = 120
        All_Controllers_Off = 121
        Local_Keyboard_ONOFF = 122
        All_Notes_Off = 123
        Omni_Mode_Off = 124
        Omni_Mode_On = 125
        Mono_Operation = 126
        Poly_Operation = 127
        Pitch_Wheel = 128

    End Enum

    Public ReadOnly Property MidiChannel As Integer
        Get
            Return Data(Event_ChannelN_Index)
        End Get
    End Property

    Public ReadOnly Property IsNoteEvent As Boolean
        Get
            If EventType = MidiEvent_Type.NoteOff Or EventType = MidiEvent_Type.NoteOn Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property EndBeatN As Double
        Get
            Return BeatN + Length
        End Get
    End Property


    ''' <summary>
    ''' Casts Data(1) to the enum; this is only meaningful when EventType is Controller.
    ''' </summary>
    Public ReadOnly Property ControllerNumber As Controllers
        Get
            Return Data(ControllerEvent_Type)
        End Get
    End Property

    Public ReadOnly Property IsNoteOnEvent As Boolean
        Get
            ' A NoteOn with velocity 0 is excluded here and counted by IsNoteOffEvent instead.
            Return (EventType = MidiEvent_Type.NoteOn) And (Data(NoteEvent_Velocity_Index) > 0)
        End Get
    End Property

    ''' <summary>
    ''' True for a real NoteOff and for a NoteOn whose velocity is 0, which is the form
    ''' CreateEvent_NoteOff produces.
    ''' </summary>
    Public ReadOnly Property IsNoteOffEvent As Boolean
        Get
            'cases for NoteOffEvent
            If EventType = MidiEvent_Type.NoteOff OrElse ((EventType = MidiEvent_Type.NoteOn) And (Data(NoteEvent_Velocity_Index) = 0)) Then Return True
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Compares only Data, element by element over this event's length, ignoring type, position and
    ''' ID. other.Data must have at least as many elements.
    ''' </summary>
    Public Function IsRawDataEqualTO(ByVal other As MidiEvent) As Boolean
        For n = 0 To Data.GetUpperBound(0)
            If (Data(n) <> other.Data(n)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sorts by BeatN first. At equal beats, two note events are ordered so a note-off comes first:
    ''' a velocity-0 NoteOn and a velocity-100 NoteOn at beat 4 give -1 for the first. Every other
    ''' tie returns 0.
    ''' </summary>
    Public Function CompareTo(ByVal other As MidiEvent) As Integer Implements System.IComparable(Of MidiEvent).CompareTo
        If BeatN > other.BeatN Then
            Return 1
        ElseIf BeatN < other.BeatN Then
            Return -1
        ElseIf IsNoteEvent AndAlso other.IsNoteEvent Then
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
    End Function

    Public Sub New()
        ' Four slots, so the indices 0 to 3 written by the constructors and the importer are
        ' valid.
        ReDim Data(3)
    End Sub

    Public Sub New(ByVal ID As Long, ByVal BeatN As Double, ByVal StatusByte As Int32, Optional ByVal DataByte1 As Int32 = 0, Optional ByVal DataByte2 As Int32 = 0, Optional ByVal DataByte3 As Int32 = 0)
        ReDim Data(3)
        Me.ID = ID

        ' For status 0x93, the type becomes NoteOn (0x90) and Data(0) becomes channel 3; DataByte3
        ' fills the fourth slot.
        EventType = StatusByte And &HF0 'the first byte of the status byte 
        Data(Event_ChannelN_Index) = StatusByte And &HF 'the second byte of the status byte: the midi channel number
        Data(NoteEvent_Note_Index) = DataByte1
        Data(NoteEvent_Velocity_Index) = DataByte2
        Data(3) = DataByte3

        Me.BeatN = BeatN
    End Sub

    ''' <summary>
    ''' Same split as the constructor above, but ID stays 0.
    ''' </summary>
    Public Sub New(ByVal BeatN As Double, ByVal StatusByte As Int32, Optional ByVal DataByte1 As Int32 = 0, Optional ByVal DataByte2 As Int32 = 0, Optional ByVal DataByte3 As Int32 = 0)
        ReDim Data(3)
        EventType = StatusByte And &HF0 'the first byte of the status byte 
        Data(Event_ChannelN_Index) = StatusByte And &HF 'the second byte of the status byte: the midi channel number
        Data(NoteEvent_Note_Index) = DataByte1
        Data(NoteEvent_Velocity_Index) = DataByte2
        Data(3) = DataByte3

        Me.BeatN = BeatN
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' MemberwiseClone would share the Data array, so a new array is allocated and filled. This
        ' lets the clone's bytes change without touching the original.
        Dim c As MidiEvent = CType(MemberwiseClone(), MidiEvent)
        With c
            ReDim .Data(Data.GetUpperBound(0))
            For n = 0 To Data.GetUpperBound(0)
                .Data(n) = Data(n)
            Next
        End With
        Return c
    End Function

    Public Shared Function CreateEvent_NoteOn(ByVal ChannelN As Integer, ByVal NoteN As Integer, ByVal Velocity As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        CreateEvent_NoteOn = New MidiEvent
        With CreateEvent_NoteOn
            .EventType = MidiEvent_Type.NoteOn
            .Data(Event_ChannelN_Index) = ChannelN
            .Data(NoteEvent_Note_Index) = NoteN
            .Data(NoteEvent_Velocity_Index) = Velocity
            .BeatN = BeatN
        End With
    End Function

    Public Shared Function CreateEvent_NoteOff(ByVal ChannelN As Integer, ByVal NoteN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        CreateEvent_NoteOff = New MidiEvent
        With CreateEvent_NoteOff
            ' Encoded as NoteOn with velocity 0, which IsNoteOffEvent reports as a note-off and
            ' CompareTo sorts ahead of note-ons.
            .EventType = MidiEvent_Type.NoteOn
            .Data(Event_ChannelN_Index) = ChannelN
            .Data(NoteEvent_Note_Index) = NoteN
            .Data(NoteEvent_Velocity_Index) = 0
            .BeatN = BeatN
        End With
    End Function

    Public Shared Function CreateEvent_Controller(ByVal ChannelN As Integer, ByVal ControllerType As Controllers, ByVal Value As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        CreateEvent_Controller = New MidiEvent
        With CreateEvent_Controller
            .EventType = MidiEvent_Type.Controller
            .Data(Event_ChannelN_Index) = ChannelN
            .Data(ControllerEvent_Type) = ControllerType
            .Data(ControllerEvent_Value) = Value
            .BeatN = BeatN
        End With
    End Function

    Public Shared Function CreateEvent_PatchChange(ByVal ChannelN As Integer, ByVal PatchN As Integer, Optional ByVal BeatN As Double = 0) As MidiEvent
        CreateEvent_PatchChange = New MidiEvent
        With CreateEvent_PatchChange
            .EventType = MidiEvent_Type.Patch
            .Data(Event_ChannelN_Index) = ChannelN
            ' The patch number goes in slot 1, the same slot notes use for the note number.
            .Data(1) = PatchN
            .BeatN = BeatN
        End With
    End Function

End Class
