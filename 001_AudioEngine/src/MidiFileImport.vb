''' <summary>
''' Parses a Standard MIDI File of format 0 or 1 into per-channel event lists, per-channel
''' controller automations, markers, and tempo, time and key signature lists. ImportFile checks the
''' MThd header and walks each MTrk chunk. Each delta-time message goes to ProcessMessage, which
''' sends channel messages to ProcessEvent and meta messages to ProcessMetaEvent. The byte readers
''' take the position ByRef and advance it, so the parse position flows through every call. Channel
''' events collect in one list until LoadChannels splits them after all tracks are read; SetDefaults
''' then supplies a tempo. Failures leave a message in ErrorString.
''' </summary>
Public Class MidiFileImport

    ''' <summary>
    ''' Supplies IDs for events, points and automations. When none is set, ImportFile uses GetID,
    ''' which returns 0 for everything.
    ''' </summary>
    Public GetEventID As GetEventIDdelegate
    ''' <summary>
    ''' Set by LoadChannels when a note event lands on that channel.
    ''' </summary>
    Public ChannelsHasNoteEvents(15) As Boolean
    ''' <summary>
    ''' Indexed by channel 0 to 15 and controller number 0 to 128, where 128 holds pitch bend. A
    ''' slot stays Nothing until the first value for that pair arrives.
    ''' </summary>
    Public Automations(15, 128) As AutomationClass
    ''' <summary>
    ''' Controllers listed here stay as ordinary channel events in Channels instead of becoming
    ''' automations.
    ''' </summary>
    Private NoAutomatizedControllers() As Integer = {MidiEvent.Controllers.Bank_Select, _
                                                     MidiEvent.Controllers.Bank_Select_FINE, _
                                                     MidiEvent.Controllers.Data_Button_increment, _
                                                     MidiEvent.Controllers.Data_Button_decrement, _
                                                     MidiEvent.Controllers.Non_registered_Parameter_COARSE, _
                                                     MidiEvent.Controllers.Non_registered_Parameter_FINE, _
                                                     MidiEvent.Controllers.Registered_Parameter_COARSE, _
                                                     MidiEvent.Controllers.Registered_Parameter_FINE, _
                                                     MidiEvent.Controllers.All_Sound_Off, _
                                                     MidiEvent.Controllers.All_Controllers_Off, _
                                                     MidiEvent.Controllers.Local_Keyboard_ONOFF, _
                                                     MidiEvent.Controllers.All_Notes_Off, _
                                                     MidiEvent.Controllers.Omni_Mode_Off, _
                                                     MidiEvent.Controllers.Omni_Mode_On, _
                                                     MidiEvent.Controllers.Mono_Operation, _
                                                     MidiEvent.Controllers.Poly_Operation}

    ''' <summary>
    ''' Set on each failed import, and also when a track held bad data even though ImportFile still
    ''' returns True.
    ''' </summary>
    Public ErrorString As String

    Private Enum MidiFile_Events
        SequenceNumber = &HFF00
        Text = &HFF01
        Copyright = &HFF02
        TrackName = &HFF03
        Instrument = &HFF04
        Lyric = &HFF05
        Marker = &HFF06
        CuePoint = &HFF07
        MIDIPort = &HFF21
        EndOfTrack = &HFF2F
        Tempo = &HFF51
        SMPTEOffset = &HFF54
        TimeSignature = &HFF58
        KeySignature = &HFF59
        ProprietaryEvent = &HFF7F
    End Enum

    Private Enum StatusByte
        NoteOff = &H80
        NoteOn = &H90
        AfterTouch = &HA0
        Controller = &HB0
        Patch = &HC0
        ChannelPressure = &HD0  'for all channels
        PitchWheel = &HE0
        SYSEX = &HF0
        EndOfSYSEX = &HF7
    End Enum

    Public Delegate Function GetEventIDdelegate() As Long

    Public Class Marker
        Public Text As String
        Public BeatN As Double
    End Class

    Private Function GetID() As Long
        Return 0
    End Function

    Private Tracks As UInt16
    ''' <summary>
    ''' Ticks per quarter note from the header; each delta time is divided by it to get beats.
    ''' </summary>
    Private PPQN As UInt16
    ''' <summary>
    ''' Holds channel events from all tracks in file order until LoadChannels distributes them.
    ''' </summary>
    Private Events As New List(Of MidiEvent)

    ''' <summary>
    ''' The last channel status byte, reused when a message omits its status (running status). 0
    ''' means none has been seen in this track.
    ''' </summary>
    Private PrevStatusByte As Int32
    ''' <summary>
    ''' Absolute beat of the previous message, accumulated from delta times and reset for each
    ''' track.
    ''' </summary>
    Private PrevBeatN As Double

    ''' <summary>
    ''' LoadChannels creates these fresh, one list per MIDI channel, each sorted with
    ''' MidiEvent.CompareTo.
    ''' </summary>
    Public Channels(15) As List(Of MidiEvent)

    Public Markers As New List(Of Marker)
    Public Tempo As New List(Of MidiEvent)
    Public TimeSignature As New List(Of MidiEvent)
    Public KeySignature As New List(Of MidiEvent)

    'non channel events
    Public Text As String
    Public Copyright As String
    '---------------------------------------------------------------------------------------------------

    Public Function ImportFile(ByVal FilePath As String) As Boolean

        If GetEventID Is Nothing Then GetEventID = AddressOf GetID

        Dim CurTrack As Integer
        Dim CurBytepos As Integer
        Dim FileData() As Byte
        Try
            FileData = My.Computer.FileSystem.ReadAllBytes(FilePath)
        Catch ex As Exception
            ErrorString = "File open: " & ex.Message
            Return False
        End Try

        'First 4 bytes should be MThd
        If FileData.Length < 14 OrElse ByteArrayToString(FileData, 0, 4) <> "MThd" Then
            ' Fewer than 14 bytes cannot hold the tag, the 4-byte length and the three 2-byte
            ' fields read below.
            ErrorString = "Invalid format"
            Return False
        End If

        'Next 4 bytes: always 6
        Dim mbuf As UInt32 = ByteArrayToInt32(FileData, 4)
        ' Literal offsets are passed to the ByRef readers here, so no position variable moves. The
        ' header length field must be 6.
        If mbuf <> 6 Then
            ErrorString = "Invalid MThd chunk size"
            Return False
        End If

        'Next 2 bytes: file format
        Dim FileFormat As UInt16 = ByteArrayToInt16(FileData, 8)
        ' Format 0 (one track) and format 1 (parallel tracks) are accepted; format 2 and above are
        ' rejected.
        If FileFormat > 1 Then
            ErrorString = "Midi data format not supported." & vbCrLf & "Format: " & CStr(FileFormat)
            Return False
        End If

        'Next 2 bytes: number of tracks
        Tracks = ByteArrayToInt16(FileData, 10)

        'Next 2 bytes: PPQN (Ticks per quarter Note)
        PPQN = ByteArrayToInt16(FileData, 12)

        ' PPQN must be 1 to 1999. Zero is refused because every delta time is divided by it.
        If PPQN <= 0 Or PPQN >= 2000 Then
            ErrorString = "PPQN not supported: " & CStr(PPQN)
            Return False
        End If

        'Loop through tracks
        CurBytepos = 14

        ' Walks chunks from byte 14 until the data runs out; the Tracks count read from the header
        ' does not bound this loop.
        While CurBytepos < FileData.GetUpperBound(0)
            ' Each chunk needs 8 bytes for its 4-character tag and its 4-byte length.
            If CLng(CurBytepos) + 8 > FileData.LongLength Then Exit While
            ' Reading the tag advances CurBytepos by 4, and the length read in either branch
            ' advances it 4 more. Offsets below are therefore relative to the chunk body.
            Select Case ByteArrayToString(FileData, CurBytepos, 4)
                Case "MTrk"  'track header
                    'Next bytes: trackheader size
                    PrevStatusByte = 0
                    ' Delta times and running status do not carry across tracks, so each track
                    ' starts at beat 0 with no status.
                    PrevBeatN = 0

                    Dim TrackHeaderSize As UInt32 = ByteArrayToInt32(FileData, CurBytepos)

                    ' The body end is clipped to the file length: a body starting at 22 with
                    ' length 100 ends at 122, or at the file's end if the file is shorter.
                    Dim EndPos As Int64 = Math.Min(TrackHeaderSize + CLng(CurBytepos), FileData.LongLength)
                    'process track events
                    Try
                        ' Stops early when ProcessMessage reports end of track or a missing status
                        ' byte.
                        While CurBytepos < EndPos
                            If ProcessMessage(FileData, CurBytepos) Then
                                Exit While
                            End If
                        End While
                    Catch ex As System.IndexOutOfRangeException
                        ' Events read before the bad byte are kept, and parsing resumes at the
                        ' next chunk.
                        ErrorString = "Invalid data found inside Midi file. Some events will be lost."
                    End Try
                    ' Jumps to the declared body end regardless of where message parsing stopped,
                    ' which keeps later chunks aligned.
                    CurBytepos = CInt(EndPos)
                    CurTrack += 1
                Case Else
                    ' Unknown chunk types are skipped by their length; a chunk that runs past the
                    ' file ends the walk.
                    Dim HeaderSize As UInt32 = ByteArrayToInt32(FileData, CurBytepos)
                    Dim NextPos As Int64 = CLng(CurBytepos) + CLng(HeaderSize)
                    If NextPos > FileData.LongLength Then Exit While
                    CurBytepos = CInt(NextPos)
            End Select
        End While

        ' LoadChannels needs the events from every track, so it runs after the walk and before the
        ' tempo default.
        LoadChannels()
        SetDefaults()
        Return True

    End Function

    Private Sub SetDefaults()
        'insert initial tempo 120 if was not found
        If Tempo.Count = 0 Then
            ' A file with no tempo event gets 120 BPM at beat 0.
            Dim m As New MidiEvent
            m.BeatN = 0
            m.EventType = MidiEvent.MidiEvent_Type.Tempo
            m.FloatData = 120
            Tempo.Add(m)
        End If
    End Sub

    ''' <summary>
    ''' Normalizes values to 0..1. Seven-bit controller values are divided by 127 (64 gives about
    ''' 0.504), and 14-bit pitch bend by 16384 (8192 gives 0.5).
    ''' </summary>
    Private Function GetMidiAutomationFloatValue(ByVal MidiValue As Integer, ByVal ControllerNumber As MidiEvent.Controllers) As Double
        Select Case ControllerNumber
            Case MidiEvent.Controllers.Pitch_Wheel
                Return MidiValue / 16384
            Case Else
                Return MidiValue / 127
        End Select
    End Function

    ''' <summary>
    ''' Splits Events: pitch bend, and controllers not listed in NoAutomatizedControllers, become
    ''' automation points. Every other event goes to its channel list with a running ID starting at
    ''' 0.
    ''' </summary>
    Private Sub LoadChannels()
        Dim EnumeratorID As Long
        For n = 0 To 15 'Loop trhough channels
            Channels(n) = New List(Of MidiEvent)
        Next
        ' Counts the points already added per channel and controller; zero means that automation
        ' has not been created yet.
        Dim Channel0AllControllerAutomations(15, 128) As Integer

        For Each CurEvent As MidiEvent In Events

            ' Controller number and value are read from slots 1 and 2 for every event, but only
            ' used on the automation branches.
            Dim ControllerNum As Integer = CurEvent.Data(MidiEvent.ControllerEvent_Type)
            Dim ChannelN As Integer = CurEvent.MidiChannel
            Dim CurMidasValue As Integer = CurEvent.Data(MidiEvent.ControllerEvent_Value)
            Dim DefaultAutomationValue As Integer = 64
            Dim PitchWheel As Boolean = False

            If CurEvent.EventType = MidiEvent.MidiEvent_Type.PitchWheel Then 'patch pitchweel to controller class
                PitchWheel = True
                ControllerNum = &H80
                ChannelN = CurEvent.MidiChannel
                ' The first data byte holds the low seven bits, the second the high seven.
                CurMidasValue = CurEvent.Data(MidiEvent.ControllerEvent_Value) * 128 + CurEvent.Data(MidiEvent.ControllerEvent_Type)
                ' For example, data bytes 0 and 64 give 64*128+0 = 8192, the centre; a new pitch
                ' automation defaults to that same centre.
                DefaultAutomationValue = &H2000
            ElseIf CurEvent.EventType = MidiEvent.MidiEvent_Type.Controller AndAlso Not NoAutomatizedControllers.Contains(CurEvent.Data(MidiEvent.ControllerEvent_Type)) Then
                ControllerNum = CurEvent.Data(MidiEvent.ControllerEvent_Type)
                ChannelN = CurEvent.MidiChannel
                CurMidasValue = CurEvent.Data(MidiEvent.ControllerEvent_Value)
            Else
                ' Non-automated events keep their Data and get a sequential ID that replaces the
                ' one given at parse time.
                Channels(CurEvent.MidiChannel).Add(CurEvent)
                CurEvent.ID = EnumeratorID
                EnumeratorID += 1
                If CurEvent.IsNoteEvent Then ChannelsHasNoteEvents(CurEvent.MidiChannel) = True
                GoTo AddNext
            End If

            ' The point's value is normalized by GetMidiAutomationFloatValue. The point is built
            ' before its automation exists, so its ID is drawn first.
            Dim nP As New AutomationClass.AutomationPointClass(CurEvent.BeatN, GetMidiAutomationFloatValue(CurMidasValue, CType(ControllerNum, MidiEvent.Controllers)), GetEventID())
            If Channel0AllControllerAutomations(ChannelN, ControllerNum) = 0 Then 'create automation
                Dim NewAutomation As New AutomationClass(GetEventID(), GetEventID())
                With NewAutomation
                    .MidiControllerNumber = ControllerNum
                    .AutomationType = AutomationClass.AutomationType_ENUM.Midi_Controller
                    .ID = GetEventID()
                    Automations(ChannelN, ControllerNum) = NewAutomation
                    ' The point at index 1 of a new automation is set to the default value: 64 for
                    ' controllers, 8192 for pitch bend.
                    Automations(ChannelN, ControllerNum).Points.Item(1).Value = GetMidiAutomationFloatValue(DefaultAutomationValue, CType(ControllerNum, MidiEvent.Controllers))
                End With

            End If

            ' A value at beat 0 replaces that default point instead of adding a second point at
            ' the same beat.
            If nP.BeatN = 0 Then
                With Automations(ChannelN, ControllerNum).Points.Item(1)
                    .Value = nP.Value
                    .BeatN = nP.BeatN
                End With
            Else
                Automations(ChannelN, ControllerNum).Points.Add(nP)
            End If

            ' Incrementing marks the automation as created, so later values for the same pair are
            ' appended.
            Channel0AllControllerAutomations(ChannelN, ControllerNum) += 1
AddNext:
        Next

        For n = 0 To 15
            ' Sorts with MidiEvent.CompareTo. List.Sort is not stable, so events with equal keys
            ' may change their relative order.
            Channels(n).Sort()
        Next

    End Sub

    ''' <summary>
    ''' Reads the delta time, adds it in beats to PrevBeatN, then dispatches on the next byte.
    ''' Returns True to stop the track.
    ''' </summary>
    Private Function ProcessMessage(ByRef data() As Byte, ByRef CurBytepos As Integer) As Boolean
        Dim ret As Boolean
        Dim TicksFromLastEvent As Integer = Get_VariableLength_Value(data, CurBytepos)
        ' For example, PPQN 480 and a delta of 240 ticks add 0.5 beats.
        Dim ABSBeatN As Double = (PrevBeatN + CDbl(TicksFromLastEvent / PPQN))

        PrevBeatN = ABSBeatN

        If data(CurBytepos) = &HFF Then  'meta event
            CurBytepos += 1 'skip FF event
            ret = ProcessMetaEvent(data, CurBytepos, ABSBeatN)
        ElseIf data(CurBytepos) >= &H80 Then  'prev status byte
            ' A status byte is remembered for running status and consumed. A data byte below 0x80
            ' is left in place for ProcessEvent to read under the previous status.
            PrevStatusByte = (data(CurBytepos))
            CurBytepos += 1
            ret = ProcessEvent(data, CurBytepos, ABSBeatN, PrevStatusByte)
        Else  'this byte means last event
            ret = ProcessEvent(data, CurBytepos, ABSBeatN, PrevStatusByte)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Adds channel messages to Events; StatusByte still carries the channel in its low nibble for
    ''' the MidiEvent constructor to split. Returns True only when no status is known; otherwise the
    ''' unassigned Boolean result is False.
    ''' </summary>
    Private Function ProcessEvent(ByRef data() As Byte, ByRef CurBytepos As Integer, ByVal BeatN As Double, ByVal StatusByte As Int32) As Boolean
        If StatusByte = 0 Then
            ErrorString = "Invalid data found inside Midi file. Some events will be lost."
            Return True
        End If

        Dim StatusBy As MidiFileImport.StatusByte = StatusByte And &HF0

        Select Case StatusBy
            Case MidiFileImport.StatusByte.NoteOff, MidiFileImport.StatusByte.NoteOn, MidiFileImport.StatusByte.AfterTouch, MidiFileImport.StatusByte.Controller, MidiFileImport.StatusByte.PitchWheel
                ' Two data bytes, each masked to 7 bits. For pitch bend these are the low and high
                ' halves, which LoadChannels joins later.
                Events.Add(New MidiEvent(GetEventID(), BeatN, StatusByte, data(CurBytepos) And &H7F, data(CurBytepos + 1) And &H7F))
                CurBytepos += 2 'skip 3 bytes

            Case MidiFileImport.StatusByte.Patch, MidiFileImport.StatusByte.ChannelPressure

                Events.Add(New MidiEvent(GetEventID(), BeatN, StatusByte, data(CurBytepos) And &H7F, 0))
                CurBytepos += 1 'skip 2 bytes
            Case MidiFileImport.StatusByte.SYSEX
                ' SysEx data is not kept: its variable-length size is read and that many bytes are
                ' skipped.
                Dim Len As Integer = Get_VariableLength_Value(data, CurBytepos)
                CurBytepos += Len
        End Select

    End Function

    ''' <summary>
    ''' Entered with CurBytepos on the meta type byte; returns True only for end of track.
    ''' </summary>
    Private Function ProcessMetaEvent(ByRef data() As Byte, ByRef CurBytepos As Integer, ByVal BeatN As Double) As Boolean
        ' For example, type byte 0x51 becomes 0xFF51, which matches MidiFile_Events.Tempo.
        Dim vEvent As MidiFile_Events = CInt(data(CurBytepos) + &HFF00)
        CurBytepos += 1 'skip first

        Select Case vEvent
            Case MidiFile_Events.Text
                Dim Len As Integer = Get_VariableLength_Value(data, CurBytepos)
                ' ByteArrayToString advances CurBytepos past the text it reads; each text event is
                ' appended as its own line.
                Text &= ByteArrayToString(data, CurBytepos, Len) & vbNewLine
            Case MidiFile_Events.Copyright
                Dim Len As Integer = Get_VariableLength_Value(data, CurBytepos)
                Copyright = ByteArrayToString(data, CurBytepos, Len)
            Case MidiFile_Events.Marker
                Dim Len As Integer = Get_VariableLength_Value(data, CurBytepos)
                Dim m As New Marker
                m.BeatN = BeatN
                m.Text = ByteArrayToString(data, CurBytepos, Len)
                Markers.Add(m)

            Case MidiFile_Events.EndOfTrack
                CurBytepos += 1
                Return True
            Case MidiFile_Events.Tempo
                CurBytepos += 1 'skip size byte
                ' Three big-endian bytes of microseconds per quarter note; the length byte is
                ' taken to be 3.
                Dim ms As UInt32 = data(CurBytepos + 2) + data(CurBytepos + 1) * 256UI + data(CurBytepos) * &H10000UI 'microsec per quarter note
                Dim m As New MidiEvent
                m.ID = GetEventID()
                m.BeatN = BeatN
                m.EventType = MidiEvent.MidiEvent_Type.Tempo
                ' For example, 500000 microseconds per quarter note gives 60000000/500000 = 120
                ' BPM.
                m.FloatData = 60000000 / ms
                CurBytepos += 3
                Tempo.Add(m)
            Case MidiFile_Events.TimeSignature
                Dim m As New MidiEvent
                m.ID = GetEventID()
                m.BeatN = BeatN
                m.EventType = MidiEvent.MidiEvent_Type.TimeSignature
                ' The Data slots hold the four time signature bytes that follow the length byte,
                ' not a channel. The position then moves past the length byte and those four
                ' bytes.
                m.Data(0) = data(CurBytepos + 1)
                m.Data(1) = data(CurBytepos + 2)
                m.Data(2) = data(CurBytepos + 3)
                m.Data(3) = data(CurBytepos + 4)
                CurBytepos += 5
                TimeSignature.Add(m)
            Case MidiFile_Events.KeySignature
                Dim m As New MidiEvent
                m.ID = GetEventID()
                m.BeatN = BeatN
                m.EventType = MidiEvent.MidiEvent_Type.KeySignature
                ' Two key signature bytes follow the length byte; moving by 3 skips the length
                ' byte and both.
                m.Data(0) = data(CurBytepos + 1)
                m.Data(1) = data(CurBytepos + 2)

                CurBytepos += 3
                KeySignature.Add(m)
            Case Else
                ' Other meta events, such as track names, are skipped by their variable-length
                ' size.
                Dim mlen As Integer = Get_VariableLength_Value(data, CurBytepos)
                CurBytepos += mlen

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Reads up to four bytes of 7 bits each, big-endian, where a set high bit marks that another
    ''' byte follows. For 0x81 0x48, ByteCount is 1, the result is 1*128 + 72 = 200, and the
    ''' position moves 2.
    ''' </summary>
    Private Shared Function Get_VariableLength_Value(ByRef data() As Byte, ByRef CurBytepos As Integer) As Integer

        Dim ByteIndex As Integer
        Dim ByteCount As Integer
        Dim nbytes(4) As Integer
        For n = 0 To 3
            nbytes(n) = data(CurBytepos + n) And &H7F
            If (data(CurBytepos + n) And &H80) = 0 Then
                ByteCount = n
                Exit For
            End If
        Next
        For x = ByteCount To 1 Step -1
            Get_VariableLength_Value += nbytes(ByteIndex) * 2 ^ (x * 7)
            ByteIndex += 1
        Next
        Get_VariableLength_Value += nbytes(ByteIndex)
        CurBytepos += ByteCount + 1

    End Function

    Private Shared Function ByteArrayToInt32(ByVal wArray() As Byte, ByRef StartByteN As Integer) As UInt32
        ByteArrayToInt32 = wArray(StartByteN + 3) + wArray(StartByteN + 2) * 256UI + wArray(StartByteN + 1) * &H10000UI + wArray(StartByteN) * &H1000000UI
        StartByteN += 4
    End Function

    Private Shared Function ByteArrayToInt16(ByVal wArray() As Byte, ByRef StartByteN As Integer) As UInt16
        ' Big-endian 16-bit read; for example, bytes 0x01 0xE0 give 480.
        ByteArrayToInt16 = wArray(StartByteN + 1) + wArray(StartByteN) * 256
        StartByteN += 2
    End Function

    ''' <summary>
    ''' Maps each byte to a character with Chr and advances StartByteN once per byte. Running past
    ''' the array returns what was read so far, with the position advanced by that amount.
    ''' </summary>
    Private Shared Function ByteArrayToString(ByVal wArray() As Byte, ByRef StartByteN As Integer, ByVal BytesToRead As Integer) As String
        ByteArrayToString = ""
        If BytesToRead = 0 Then Exit Function
        Dim EndByteN As Integer
        Try
            EndByteN = StartByteN + BytesToRead - 1
            For n = StartByteN To EndByteN
                ByteArrayToString &= Chr(wArray(n))
                StartByteN += 1
            Next
        Catch ex As System.IndexOutOfRangeException
            Exit Function
        End Try
    End Function

End Class
