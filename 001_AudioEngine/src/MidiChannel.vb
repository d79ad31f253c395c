' Pulls one channel's MIDI events from its inputs for each buffer and shapes them into RawEvents.
' Pending pan, volume and bank/program messages go first. Input events follow, then transpose and
' velocity scaling of notes, then controller automation, then every channel message is rewritten
' onto OutputChannel and the list is sorted. Property setters only raise flags, and the next
' RequestData turns those flags into messages. Start must come before rendering, because it resets
' the request marker and schedules a full settings dump. Init, Start, Stop and Free are passed on
' to every input.
Imports System.Threading

Public Class MidiChannel
    Inherits MidiDataFlow_ParentClass


    ''' <summary>
    ''' Change this list through Automation_Add and Automation_Remove, which take the render lock,
    ''' so a request never sees it change mid-loop.
    ''' </summary>
    Public AutomationObjs As New List(Of AutomationClass)
    Public Inputs As New List(Of MidiDataFlow_ParentClass)

    Public wPatch As Integer?, wBank As Integer = 0, wPan As Integer = 64, wVolume As Integer = 100
    Public Property Patch As Integer?
        Get
            Return wPatch
        End Get
        Set(ByVal value As Integer?)
            ' Only the low seven bits are kept, so 130 becomes 2. Nothing clears the patch, and
            ' then no bank or program messages are sent.
            If value.HasValue Then
                wPatch = value And &H7F
            Else
                wPatch = value
            End If
            updatePatch = True
        End Set
    End Property
    Public Property Bank As Integer
        Get
            Return wBank
        End Get
        Set(ByVal value As Integer)
            wBank = value
            updatePatch = True
        End Set
    End Property
    Public Transpose As Integer = 0
    Public OutputChannel As Integer = 0


    Public Property Pan As Integer

        Get
            Return wPan
        End Get
        Set(ByVal value As Integer)
            wPan = value
            ' The flag stays false while an automation object drives the coarse pan controller, so
            ' the stored value is not sent over the automated one. Volume follows the same rule.
            updatePan = Not HasAuto(MidiEvent.Controllers.Pan_position_COARSE)
        End Set
    End Property
    Public Property Volume As Integer
        Get
            Return wVolume
        End Get
        Set(ByVal value As Integer)
            wVolume = value
            updateVolume = Not HasAuto(MidiEvent.Controllers.Volume_COARSE)
        End Set
    End Property

    Public VelocityFactor As Double = 1
    Public Muted As Boolean

    Dim wFLAG_RequestData_ReturnPreviousBuffer As Boolean
    ''' <summary>
    ''' While set, RequestData returns at once and RawEvents keeps the previous buffer. The value is
    ''' copied only to inputs whose exact type is MidiEventsData, so subclasses of that type are not
    ''' reached.
    ''' </summary>
    Public Property FLAG_RequestData_ReturnPreviousBuffer As Boolean
        Get
            Return wFLAG_RequestData_ReturnPreviousBuffer
        End Get
        Set(ByVal value As Boolean)
            wFLAG_RequestData_ReturnPreviousBuffer = value
            For Each I In Inputs
                If I.GetType Is GetType(MidiEventsData) Then
                    Dim dEventsData As MidiEventsData = I
                    dEventsData.FLAG_RequestData_ReturnPreviousBuffer = value
                End If
            Next
        End Set
    End Property
    Dim wLoopCallMode As Boolean
    Public Property LoopCallMode As Boolean
        Get
            Return wLoopCallMode
        End Get
        Set(ByVal value As Boolean)
            wLoopCallMode = value
            For Each I In Inputs
                If I.GetType Is GetType(MidiEventsData) Then
                    Dim Events As MidiEventsData = I
                    Events.LoopCallMode = value
                End If
            Next
        End Set
    End Property


    Private Shadows ReadOnly Property HasAuto(ByVal ControllerN As MidiEvent.Controllers) As Boolean
        Get
            For Each X In AutomationObjs
                If X.AutomationType = AutomationClass.AutomationType_ENUM.Midi_Controller AndAlso X.MidiControllerNumber = ControllerN Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property
    Public IdleMode As Boolean '- Means that the channel is idle (Ignore Stack)
    ''' <summary>
    ''' Start sets this so the first request afterwards sends pan, volume and any patch, whatever
    ''' the update flags say.
    ''' </summary>
    Dim InitChannelSettings As Boolean
    Private updatePan As Boolean, updateVolume As Boolean, updatePatch As Boolean
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' A repeat request for the same sample, or the return-previous flag, leaves RawEvents as
        ' it is, so the same buffer goes out again.
        If LastRequestedSample = SampleNumber OrElse wFLAG_RequestData_ReturnPreviousBuffer Then Return RequestDataResult.Valid
        RawEvents.Clear()


        Dim LastResult As Integer = RequestDataResult.Valid

        ' Per the MIDI standard, AllNotesOff becomes a note-off (status 128 plus channel) for each
        ' of the 128 keys, then controller 120, All Sound Off. The request is cleared below, so it
        ' fires once.
        Select Case DispatchSpecialEvent
            Case MidiEvent.MidiChannel_SpecialEvent.AllNotesOff
                For J As Integer = 0 To 127
                    RawEvents.Add(New RawMidiEvent(0, 128 + OutputChannel, J, 0, 0))
                Next
                RawEvents.Add(New RawMidiEvent(0, 176 + OutputChannel, 120, 0, 0))
        End Select
        DispatchSpecialEvent = MidiEvent.MidiChannel_SpecialEvent.None
        If InitChannelSettings Or updatePan Then
            ' In the MIDI standard, status 176 plus channel is a control change, controller 10 is
            ' pan and controller 7 is volume.
            RawEvents.Add(New RawMidiEvent(0, 176 + OutputChannel, 10, wPan, 0))
            updatePan = False
        End If
        If InitChannelSettings Or updateVolume Then
            RawEvents.Add(New RawMidiEvent(0, 176 + OutputChannel, 7, wVolume, 0))
            updateVolume = False
        End If
        If InitChannelSettings Or updatePatch Then
            If wPatch.HasValue Then
                ' Bank select is split over controllers 0 and 32 as two seven-bit halves: bank 300
                ' gives MSB 300 >> 7 = 2 and LSB 300 And 127 = 44. The program change (status 192
                ' plus channel) follows.
                Dim Bank_MSB As Integer = (wBank >> 7) And &H7F
                Dim Bank_LSB As Integer = wBank And &H7F
                RawEvents.Add(New RawMidiEvent(0, 176 + OutputChannel, 0, Bank_MSB, 0))
                RawEvents.Add(New RawMidiEvent(0, 176 + OutputChannel, 32, Bank_LSB, 0))
                RawEvents.Add(New RawMidiEvent(0, 192 + OutputChannel, wPatch.Value, 0, 0))
            End If
            updatePatch = False
        End If
        InitChannelSettings = False

        ' A muted channel still sends its pending setting messages, but it skips the inputs, the
        ' sort and the update of LastRequestedSample.
        If Muted Then Return LastResult
        If Not IdleMode Then
            For Each Input As MidiDataFlow_ParentClass In Inputs
                Dim InputResult As RequestDataResult = Input.RequestData(SampleNumber, RequestedSamples)
                ' A result of zero or below replaces LastResult and drops that input's events;
                ' with several failures, the last one in list order is returned.
                If InputResult <= 0 Then
                    LastResult = InputResult
                Else
                    RawEvents.AddRange(Input.RawEvents)
                End If
            Next
        End If
        If Me.Transpose Then TransposeData()

        Dim AutoVelocityFactor As Double = Me.VelocityFactor
        For Each X In AutomationObjs
            ' The first velocity-factor automation object found overrides VelocityFactor for the
            ' whole buffer.
            If X.AutomationType = AutomationClass.AutomationType_ENUM.Midi_VelocityFactor Then AutoVelocityFactor = X.GetValueAtPosition(X.BeatAt(SampleNumber)) : Exit For
        Next
        If AutoVelocityFactor <> 1 Then ChangeVelocityByFactor(AutoVelocityFactor)
        For Each X In AutomationObjs
            If X.AutomationType = AutomationClass.AutomationType_ENUM.Midi_Controller Then
                X.GenerateMidiRawEvents(SampleNumber, RequestedSamples)
                RawEvents.AddRange(X.RawMidiEvents)
            End If
        Next
        UpdateEventsChannel()
        RawEvents.Sort()

        LastRequestedSample = SampleNumber
        Return LastResult
    End Function
    Private Sub UpdateEventsChannel()
        For Each RawEvent In RawEvents
            ' Status bytes 0x80 to 0xEF carry the channel in their low four bits, and those bits
            ' are replaced: 0x93 with OutputChannel 5 becomes 0x95. Bytes from 0xF0 up are left
            ' alone.
            If RawEvent.RawData(0) >= &H80 And RawEvent.RawData(0) < &HF0 Then RawEvent.RawData(0) = (RawEvent.RawData(0) And &HF0) + OutputChannel
        Next
    End Sub
    Private Sub TransposeData()
        For Each RawEvent In RawEvents
            ' The note number wraps within 0–127 instead of clamping: 120 + 12 = 132 becomes 4.
            If RawEvent.IsNoteEvent Then RawEvent.RawData(1) = (RawEvent.RawData(1) + Me.Transpose) And &H7F
        Next
    End Sub
    Private Sub ChangeVelocityByFactor(ByVal wFactor As Double)
        For Each RawEvent In RawEvents
            ' CInt rounds to the nearest integer, and the result is capped: 100 * 1.5 = 150, which
            ' becomes 127.
            If RawEvent.IsNoteEvent Then RawEvent.RawData(2) = Math.Min(CInt(RawEvent.RawData(2) * wFactor), 127)
        Next
    End Sub


    ''' <summary>
    ''' Stops at the first input that fails and copies its ErrorString, so later inputs are not
    ''' initialised.
    ''' </summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        For Each I In Inputs
            If Not I.Init(StartSampleN, BufferSize_Samples, EngineSampleRate) Then
                ErrorString = I.ErrorString
                Return False
            End If
        Next
        Return True
    End Function
    Public Overrides Function Start() As Boolean
        LastRequestedSample = -1
        InitChannelSettings = True
        updatePan = False
        updateVolume = False
        updatePatch = False
        For Each I In Inputs
            I.Start()
        Next
        f = True
        Return True
    End Function
    Public Overrides Function [Stop]() As Boolean
        For Each I In Inputs
            I.Stop()
        Next
        f = False
        Return True
    End Function
    Public Overrides Function Free() As Boolean
        For Each I In Inputs
            I.Free()
        Next
        Return True
    End Function

    Public Sub New()
        ObjectID = AE.IDCounter
        RawEvents = New List(Of RawMidiEvent)
    End Sub

    Public Sub Automation_Add(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Add(AutomationOBJ)
        End SyncLock
    End Sub
    Public Sub Automation_Remove(ByVal AutomationOBJ As AutomationClass)
        SyncLock SyncLockOBJ
            AutomationObjs.Remove(AutomationOBJ)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Holds the same lock as RequestData, so several automation edits can be made with no render
    ''' in between. Monitor requires the unlock on the same thread, once per lock.
    ''' </summary>
    Public Sub Automation_LockChannel()
        Monitor.Enter(SyncLockOBJ)
    End Sub
    Public Sub Automation_UnLockChannel()
        Monitor.Exit(SyncLockOBJ)
    End Sub

End Class
