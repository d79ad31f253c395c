' Copies automation points from one lane of a channel and pastes them into a lane chosen by ID.
' Copying records the source lane's type, title, destination and controller number, then collects
' points either by selection or by the brush area, where boundary points carrying the lane's value
' at the area edges are added. PrepareToPaste and ClearPasteData copy or reset those descriptors
' in the Paste_ fields. Pasting needs the overload taking an AutomationID; it clears the target's
' points inside the pasted span and appends shifted clones with new IDs.
Imports GlobalDefinitions.Definitions

Public Class Clipboard_AutomationEvents
    Inherits ClipboardStorage_ParentClass
    ''' <summary>
    ''' Must be set before CopySelectedEvents; a value of Nothing, which is 0, makes it throw.
    ''' </summary>
    Public Automation_ID As Long
    Public Automation_Type As AudioEngine.AutomationClass.AutomationType_ENUM
    Public Automation_Title As String
    Public Automation_DestinationID As Long
    Public Automation_MidiControllerNumber As Integer
    ''' <summary>
    ''' The Paste_ fields are filled from the source descriptors by PrepareToPaste.
    ''' </summary>
    Public Paste_Automation_ID As Long
    Public Paste_Automation_Type As AudioEngine.AutomationClass.AutomationType_ENUM
    Public Paste_Automation_Title As String
    Public Paste_Automation_DestinationID As Long
    Public Paste_Automation_MidiControllerNumber As Integer

    Public Points As New List(Of AudioEngine.AutomationClass.AutomationPointClass)
    Sub PrepareToPaste()
        Me.Paste_Automation_ID = Automation_ID
        Me.Paste_Automation_Type = Automation_Type
        Me.Paste_Automation_Title = Automation_Title
        Me.Paste_Automation_DestinationID = Automation_DestinationID
        Me.Paste_Automation_MidiControllerNumber = Automation_MidiControllerNumber
    End Sub

    ''' <summary>
    ''' Leaves Paste_Automation_Type unchanged; setting the controller number to Nothing stores 0.
    ''' </summary>
    Sub ClearPasteData()
        Me.Paste_Automation_ID = -1
        Me.Paste_Automation_Title = ""
        Me.Paste_Automation_DestinationID = 0
        Me.Paste_Automation_MidiControllerNumber = Nothing
    End Sub

    ''' <summary>
    ''' The channel must be an audio or MIDI channel, otherwise it throws.
    ''' </summary>
    Public Overloads Overrides Function CopySelectedEvents(ByVal Project As ProjectClass, ByVal CutMode As Boolean) As Boolean
        If Me.Automation_ID = Nothing Then Throw New Exception("Automation ID is empty")
        Dim chn As Object = Project.Channel(Me.ChannelID) : Dim Automations As List(Of AudioEngine.AutomationClass)
        If TypeOf chn Is Project.AudioChannel Then
            Me.ChannelName = CType(chn, Project.AudioChannel).ChannelName : Automations = CType(chn, Project.AudioChannel).Automation
            Me.ChannelType = ClipboardStorage_ParentClass.ChannelType_Enum.Audio
        ElseIf TypeOf chn Is MidiChannel Then
            Me.ChannelName = CType(chn, MidiChannel).ChannelName : Automations = CType(chn, MidiChannel).Automation
            Me.ChannelType = ClipboardStorage_ParentClass.ChannelType_Enum.Midi
        Else
            Throw New Exception("ChannelType not supported")
        End If

        Dim BrushArea As New Defs.BrushAreaStruct
        If Me.BrushCopyMode = True Then
            BrushArea = Project.ChannelBrushArea(Me.ChannelID)
            ' An empty brush area returns False with nothing copied.
            If BrushArea.Empty = True Then Exit Function 'not inside the area
        End If

        ' Channels in Events edit mode copy nothing.
        Select Case CType(chn, iChannelCommonProperties).EditMode
            Case EditModeENUM.Events : Exit Function
        End Select

        'copy the points
        Dim i As Integer
        Dim Automation As AudioEngine.AutomationClass = Nothing
        For Each Automation In Automations
            If Automation.ID = Me.Automation_ID Then
                Me.Automation_Type = Automation.AutomationType
                Me.Automation_Title = Project.Util.GetAutomationTitle(Automation)
                Me.Automation_DestinationID = Automation.DestinationID
                Me.Automation_MidiControllerNumber = Automation.MidiControllerNumber

                'skip i=0, a copy of this point is already in position 0 of the count
                For i = 1 To Automation.Points.Count - 1
                    Dim ev As AudioEngine.AutomationClass.AutomationPointClass = Automation.Points(i)
                    If Me.BrushCopyMode = True Then
                        ' Both area ends are inclusive, so a point exactly on EndBeatN is copied.
                        If ev.BeatN >= BrushArea.StartBeatN AndAlso ev.BeatN <= BrushArea.EndBeatN Then
                            Me.Points.Add(ev.Clone())
                        End If
                    Else
                        If ev.Selected Then Me.Points.Add(ev.Clone())
                    End If
                Next
                ' Selection mode stops at the matching lane; brush mode goes on to add the
                ' boundary points.
                If Me.BrushCopyMode = False Then Exit For

                ' need to create a point at brush start position and one at brush end position
                Dim startpoint As New AudioEngine.AutomationClass.AutomationPointClass
                startpoint.BeatN = BrushArea.StartBeatN
                startpoint.Value = Automation.GetValueAtPosition(BrushArea.StartBeatN)
                ' Negative IDs mark the synthetic boundary points, apart from the lane's own point
                ' IDs.
                startpoint.ID = -100

                Dim endpoint As New AudioEngine.AutomationClass.AutomationPointClass
                endpoint.BeatN = BrushArea.EndBeatN
                endpoint.Value = Automation.GetValueAtPosition(BrushArea.EndBeatN)
                endpoint.ID = -101

                ' No start point is added for a brush starting at beat 0. The start point is
                ' placed before the inner points and the end point is appended after them.
                If BrushArea.StartBeatN <> 0 Then Me.Points.Insert(0, startpoint)
                Me.Points.Add(endpoint)

                Exit For
            End If
        Next

        ' Points is only non-empty when a lane matched, so Automation here is that lane. The undo
        ' state is saved only if none exists yet.
        If CutMode = True And Me.Points.Count > 0 Then
            If Me.UndoState Is Nothing = True Then
                Dim uS As New Project.UndoState.AutomationEvents
                uS.AutomationID = Me.Automation_ID
                uS.SaveState(Project, Me.ChannelID)
                Me.UndoState = uS
            End If

            Automation.LockEventList()
            For Each ev In Me.Points
                Project.Edit.Automation.RemovePoint(Automation, ev.ID)
            Next
            Automation.UnLockEventList()
        End If
        Return Me.Points.Count > 0
    End Function
    Public Sub New(ByVal ChannelID As Long)
        Me.ChannelID = ChannelID : Type = ClipboardType_Enum.Automation
    End Sub

    ''' <summary>
    ''' In brush mode with a start above beat 0, this is the brush start.
    ''' </summary>
    Public Overrides Function GetFirstEventBeatN() As Double
        Return Points(0).BeatN
    End Function
    ''' <summary>
    ''' Always throws; the target lane must be named through the overload below.
    ''' </summary>
    Public Overrides Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double) As Boolean
        Throw New Exception("Call PasteAt (AutomationID)")
    End Function
    ''' <summary>
    ''' EndPos is where the last copied point lands: points from 4 to 8 pasted at 10 give StartPos 4
    ''' and EndPos 14.
    ''' </summary>
    Public Overloads Function PasteAt(ByVal Project As ProjectClass, ByVal ChannelID As Long, ByVal BeatN As Double, ByVal AutomationID As Long) As Boolean
        Dim Automation As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutomationID)
        Dim StartPos As Double = Points(0).BeatN, EndPos As Double = Points(Points.Count - 1).BeatN - StartPos + BeatN
        Automation.LockEventList()

        'remove existing items inside the range
        With Automation
            Dim FirstIndex As Integer = 0
            Dim LastIndex As Integer = 0
            'skip i=0 skip i=1
            For i = 2 To .Points.Count - 1
                If FirstIndex = 0 Then
                    If (.Points(i).BeatN >= BeatN) And (.Points(i).BeatN < EndPos) Then FirstIndex = i
                End If
                If .Points(i).BeatN > EndPos Then LastIndex = i : Exit For
            Next
            If FirstIndex > 0 Then
                If LastIndex = 0 Then LastIndex = .Points.Count 'we work in all the points
                ' Removes the points from FirstIndex to LastIndex - 1. With 10 points, FirstIndex
                ' 3 and no point after EndPos, points 3 to 9 go.
                .Points.RemoveRange(FirstIndex, LastIndex - FirstIndex) 'remove existing items
            End If

            ' Clones are appended after the existing points with new IDs and shifted by the same
            ' offset; no reordering is done here.
            For Each ev In Points
                Dim ev1 As AudioEngine.AutomationClass.AutomationPointClass = ev.Clone()
                ev1.ID = Project.IDCounter
                ev1.BeatN += BeatN - StartPos
                .Points.Add(ev1)
            Next


        End With
        Automation.UnLockEventList()
        ' Always returns True.
        Return True
    End Function
End Class
