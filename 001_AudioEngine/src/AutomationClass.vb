Imports System.Xml.Serialization

''' <summary>
''' An automation lane: values 0..1 over beats. Points(0) and Points(1) are the fixed start and end
''' points and Points(1) holds the value at the start; the points from index 2 on are the user's, in
''' beat order. Lines joins the points, Peaks holds each value up to the next point. For the engine
''' it turns its values into per-sample gain ramps (Runtime_AddValues) or MIDI controller events
''' (RawMidiEvents). Saved in project files.
''' </summary>
Public Class AutomationClass
    Implements ICloneable

    ''' <summary>
    ''' What the lane drives. The names are saved in project files. Volume must stay first and
    ''' Category last: the lane menu walks the members between them.
    ''' </summary>
    Public Enum AutomationType_ENUM
        Volume
        Pan
        Trim
        MuteOnOff
        SendLevel
        SendPan
        Midi_Controller
        Controller14Bit
        Midi_VelocityFactor
        MidiProgramChange
        ''' <summary>A parameter (ParameterIndex) of the effect whose ID is DestinationID.</summary>
        AudioPluginParameter
        VU_dB
        DelayFeedbackImport
        DelayTimeImport
        DelayWetDryImport
        Custom
        Category
    End Enum

    Public Enum DisplayMode_ENUM
        Lines
        Peaks
    End Enum

    ''' <summary>Zeros, long enough for two channels of the largest block.</summary>
    Public Shared EmptyValueArray() As Double = New Double(2 * 22050 + 1) {}
    ''' <summary>The clock of the engine that runs, for turning sample positions into beats.</summary>
    Friend Shared Clock As MidiClock

    Public ID As Long
    Public AutomationType As AutomationType_ENUM
    Public DestinationID As Long
    Public MidiControllerNumber As Integer
    Public ParameterIndex As Integer
    Public OwnerISAudioChannel As Boolean
    Public CustomName_String As String = ""
    <XmlIgnore()> Public Color As Color = Color.Blue
    Public HTMLColor As String = ""
    Public Visible As Boolean = True
    Public DisplayMode As DisplayMode_ENUM = DisplayMode_ENUM.Lines
    Public Points As New List(Of AutomationPointClass)

    <XmlIgnore()> Public Runtime_AddValues() As Double = New Double(0) {}
    <XmlIgnore()> Public RawMidiEvents As New List(Of RawMidiEvent)
    Private LastMidiValue As Integer = -1
    Private TempoMapIndex As Integer

    Public Sub New()
    End Sub

    ''' <summary>Creates the start and end points with the given IDs.</summary>
    Public Sub New(ByVal PointID0 As Long, ByVal PointID1 As Long)
        Points.Add(New AutomationPointClass(0, 0, PointID0))
        Points.Add(New AutomationPointClass(0, 0, PointID1))
    End Sub

    Public Function Point(ByVal ID As Long) As AutomationPointClass
        For Each P In Points
            If P.ID = ID Then Return P
        Next
        Return Nothing
    End Function

    ''' <summary>Index of the point whose segment holds BeatN: 1 before the first user point.</summary>
    Public Function GetPointIndexAtPosition(ByVal BeatN As Double) As Integer
        Dim Index As Integer = 1
        For i As Integer = 2 To Points.Count - 1
            If Points(i).BeatN > BeatN Then Exit For
            Index = i
        Next
        Return Index
    End Function

    Public Function GetValueAtPosition(ByVal BeatN As Double) As Double
        If Points.Count < 2 Then Return 0
        Dim i As Integer = GetPointIndexAtPosition(BeatN)
        Dim P1 As AutomationPointClass = Points(i)
        If i + 1 >= Points.Count OrElse DisplayMode = DisplayMode_ENUM.Peaks OrElse BeatN <= P1.BeatN Then Return P1.Value
        Dim P2 As AutomationPointClass = Points(i + 1)
        If P2.BeatN <= P1.BeatN Then Return P2.Value
        Return P1.Value + (P2.Value - P1.Value) * (BeatN - P1.BeatN) / (P2.BeatN - P1.BeatN)
    End Function

    Public Sub LockEventList()
    End Sub

    ''' <summary>Puts the user points back in beat order after an edit.</summary>
    Public Sub UnLockEventList()
        If Points.Count > 3 Then Points.Sort(2, Points.Count - 2, Nothing)
    End Sub

    Public Sub ClearSelection()
        For Each P In Points
            P.Selected = False
        Next
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim C As AutomationClass = DirectCast(MemberwiseClone(), AutomationClass)
        C.Points = New List(Of AutomationPointClass)
        For Each P In Points
            C.Points.Add(DirectCast(P.Clone, AutomationPointClass))
        Next
        C.Runtime_AddValues = New Double(0) {}
        C.RawMidiEvents = New List(Of RawMidiEvent)
        Return C
    End Function

#Region "Engine"
    Public Sub Init(ByVal StartSampleN As Long)
        TempoMapIndex = 0
        LastMidiValue = -1
    End Sub

    Friend Function BeatAt(ByVal SampleN As Long) As Double
        If Clock Is Nothing Then Return 0
        Return Clock.GetBeatN_From_Sample(SampleN, TempoMapIndex)
    End Function

    ''' <summary>
    ''' Fills Runtime_AddValues for n samples from SampleN with the factor at the first sample in
    ''' element 0 and then the per-sample increments; for pan kinds the left side takes the first n
    ''' elements and the right side the next n.
    ''' </summary>
    Public Sub GenerateAudioRuntimeValues(ByVal SampleN As Long, ByVal n As Integer)
        If Runtime_AddValues.Length < n * 2 + 1 Then ReDim Runtime_AddValues(n * 2)
        Dim V0 As Double = GetValueAtPosition(BeatAt(SampleN))
        Dim V1 As Double = GetValueAtPosition(BeatAt(SampleN + n))
        If AutomationType = AutomationType_ENUM.Pan OrElse AutomationType = AutomationType_ENUM.SendPan Then
            Dim L0, R0, L1, R1 As Double
            PanFactors(V0, L0, R0)
            PanFactors(V1, L1, R1)
            FillRamp(0, L0, L1, n)
            FillRamp(n, R0, R1, n)
        Else
            FillRamp(0, GainFactor(V0), GainFactor(V1), n)
        End If
    End Sub

    Private Sub FillRamp(ByVal Start As Integer, ByVal F0 As Double, ByVal F1 As Double, ByVal n As Integer)
        Dim Inc As Double = (F1 - F0) / n
        Runtime_AddValues(Start) = F0
        For i As Integer = Start + 1 To Start + n - 1
            Runtime_AddValues(i) = Inc
        Next
    End Sub

    ''' <summary>Value to linear gain, with the scales the channel strips show.</summary>
    Private Function GainFactor(ByVal Value As Double) As Double
        Select Case AutomationType
            Case AutomationType_ENUM.Volume
                If Value <= 0 Then Return 0
                Return dB_Functions.Get_Factor_from_dB(40 * Math.Log10(Value) + 6)
            Case AutomationType_ENUM.Trim
                Return dB_Functions.Get_Factor_from_dB(40 * Value - 20)
            Case AutomationType_ENUM.SendLevel
                Return dB_Functions.Get_Factor_from_dB(48 * Value - 42)
            Case Else
                Return Value
        End Select
    End Function

    ''' <summary>0 is full right and 1 full left, as the lane captions read.</summary>
    Private Shared Sub PanFactors(ByVal Value As Double, ByRef Left As Double, ByRef Right As Double)
        Dim AttL As Double = 0, AttR As Double = 0
        dB_Functions.Get_dBAttenuation_From_Pan(1 - 2 * Value, AttL, AttR)
        Left = dB_Functions.Get_Factor_from_dB(-AttL)
        Right = dB_Functions.Get_Factor_from_dB(-AttR)
    End Sub

    ''' <summary>
    ''' Puts in RawMidiEvents the controller event for the value at SampleN when it differs from the
    ''' last one sent (pitch wheel for controller 128).
    ''' </summary>
    Public Sub GenerateMidiRawEvents(ByVal SampleN As Long, ByVal n As Integer)
        RawMidiEvents.Clear()
        Dim V As Double = GetValueAtPosition(BeatAt(SampleN))
        Dim MidiValue As Integer
        If MidiControllerNumber = MidiEvent.Controllers.Pitch_Wheel Then
            MidiValue = CInt(Math.Max(0, Math.Min(16383, V * 16384)))
            If MidiValue <> LastMidiValue Then RawMidiEvents.Add(New RawMidiEvent(0, &HE0, MidiValue And &H7F, MidiValue >> 7))
        Else
            MidiValue = CInt(Math.Max(0, Math.Min(127, V * 127)))
            If MidiValue <> LastMidiValue Then RawMidiEvents.Add(New RawMidiEvent(0, &HB0, MidiControllerNumber, MidiValue))
        End If
        LastMidiValue = MidiValue
    End Sub
#End Region

    Public Class AutomationPointClass
        Implements IComparable(Of AutomationPointClass)
        Implements ICloneable

        Public Enum AutoPointFlagENUM
            None = 0
            Start = 1
            EndLine = 2
        End Enum

        Public BeatN As Double
        Public Value As Double
        Public ID As Long
        <XmlIgnore()> Public Selected As Boolean
        Public Flag As AutoPointFlagENUM

        Public Sub New()
        End Sub
        Public Sub New(ByVal BeatN As Double, ByVal Value As Double, ByVal ID As Long)
            Me.BeatN = BeatN
            Me.Value = Value
            Me.ID = ID
        End Sub

        Public Function CompareTo(ByVal other As AutomationPointClass) As Integer Implements IComparable(Of AutomationPointClass).CompareTo
            Return BeatN.CompareTo(other.BeatN)
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class
End Class
