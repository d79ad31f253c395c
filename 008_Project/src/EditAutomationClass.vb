''' <summary>
''' Edits the automation lanes of audio and MIDI channels. Lane values are kept normalized to 0..1
''' and converted to dB, pan percentages or MIDI numbers for display, and back. Index 0 and index 1
''' of each lane's point list hold the fixed start and end points, and the selection, removal and
''' move loops treat index 2 onward as user points. AddAutomationToChannel seeds both fixed points
''' with the channel's current setting. Later calls add, select, remove or shift points in place,
''' while MoveSelectedPointsAudioClip rebuilds the whole list. The Project given to the constructor
''' supplies channels, the project length and new IDs.
''' </summary>
Public Class EditAutomationClass
    Inherits EditParentClass
    ''' <summary>
    ''' Full scale of a 7-bit MIDI value; normalized values are multiplied or divided by it.
    ''' </summary>
    Private Const MidiValueFactor As Double = 127

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject
    End Sub
#Region "Selection"
    ''' <summary>
    ''' Turns a normalized value into the text shown for the lane's type. It uses the audio
    ''' conversions when the owner is an audio channel and the MIDI ones otherwise. For example, an
    ''' audio Volume value of 0.5 gives log10(0.5)*40+6, about -6.0 dB.
    ''' </summary>
    Public Function GetAutomationValueCaption(ByVal Auto As AudioEngine.AutomationClass, ByVal Value As Double) As String
        Select Case Auto.AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                If Auto.OwnerISAudioChannel = True Then
                    Return Microsoft.VisualBasic.Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
                Else
                    Return Microsoft.VisualBasic.Format(MIDI_AutomationToValue(Auto.AutomationType, Value, 0), "#0")
                End If
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                Return Microsoft.VisualBasic.Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
            Case AudioEngine.AutomationClass.AutomationType_ENUM.SendLevel
                Return Microsoft.VisualBasic.Format(Audio_AutomationToValue(Auto.AutomationType, Value), "#0.0") & " dB"
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan, AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                Dim Ris As Integer
                If Auto.OwnerISAudioChannel = True Then
                    ' Audio pan maps to -1..1, so Ris is Value*200: 0.25 gives 50, shown as 50% R,
                    ' and 0.5 gives 100, shown as Center.
                    Ris = (Audio_AutomationToValue(Auto.AutomationType, Value) + 1) * 100
                Else
                    ' MIDI pan is first truncated to 0..127 and rescaled to 0..200. A value of 0.5
                    ' gives Int(63.5)=63, then 63/127*200 ≈ 99.2, stored as 99 in the Integer and
                    ' shown as 1% R.
                    Ris = MIDI_AutomationToValue(Auto.AutomationType, Value, 0) / MidiValueFactor * 200
                End If
                ' Values below 100 are labelled right and values above 100 left.
                If Ris < 100 Then
                    Return (100 - Ris) & "% R"
                ElseIf Ris > 100 Then
                    Return (Ris - 100) & "% L"
                Else
                    Return "Center"
                End If
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Midi_VelocityFactor
                ' Velocity factor scales 0..1 to 0..300, so 1.0 reads 300.0%.
                Return Microsoft.VisualBasic.Format(MIDI_AutomationToValue(Auto.AutomationType, Value, 0), "#0.0") & "%"
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Controller14Bit
                ' Controller number 0 uses the 16384 scale and other controllers use the 127
                ' scale; Int drops the fraction.
                Return CStr(Int(MIDI_AutomationToValue(Auto.AutomationType, Value, Auto.MidiControllerNumber)))

            Case Else
                ' Other types show the raw normalized value rounded to two decimals, converted to
                ' text on return.
                Return Math.Round(Value, 2)
        End Select
    End Function

    ''' <summary>
    ''' Marks points in the StartTime..EndTime beat range as selected. With ClearOutOfScopeEvents,
    ''' points outside the range are unselected; without it, they keep their state.
    ''' </summary>
    Public Sub SelectPoints(ByVal auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ByVal ClearOutOfScopeEvents As Boolean)
        pvSetPointsStatus(auto, StartTime, EndTime, ClearOutOfScopeEvents, True)
    End Sub

    ''' <summary>
    ''' Same range rules as SelectPoints, but clears the selection inside the range.
    ''' </summary>
    Public Sub UnSelectPoints(ByVal auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ByVal ClearOutOfScopeEvents As Boolean)
        pvSetPointsStatus(auto, StartTime, EndTime, ClearOutOfScopeEvents, False)
    End Sub

    ''' <summary>
    ''' Shared body of SelectPoints and UnSelectPoints. The two fixed points are judged by position
    ''' rather than BeatN. Index 0 counts as inside when the range starts at or before 0, and index
    ''' 1 when the range covers the project length. Expects at least two points.
    ''' </summary>
    Private Sub pvSetPointsStatus(ByVal auto As AudioEngine.AutomationClass, ByVal StartTime As Double, ByVal EndTime As Double, ByVal ClearOutOfScopeEvents As Boolean, ByVal Selected As Boolean)
        Dim ts As Double

        If StartTime <= 0 Then
            auto.Points(0).Selected = Selected
        Else
            ' X And Not ClearOutOfScopeEvents keeps X when clearing is off and forces False when
            ' it is on.
            auto.Points(0).Selected = auto.Points(0).Selected And Not ClearOutOfScopeEvents
        End If

        ts = Project.Util.GetProjectLength

        If StartTime <= ts AndAlso EndTime >= ts Then
            auto.Points(1).Selected = Selected
        Else
            auto.Points(1).Selected = auto.Points(1).Selected And Not ClearOutOfScopeEvents
        End If

        Dim tStart As Double
        Dim I As Integer
        With auto.Points
            For I = 2 To .Count - 1
                tStart = .Item(I).BeatN
                ' Both bounds are inclusive, so a point exactly on StartTime or EndTime is
                ' affected.
                If tStart >= StartTime And tStart <= EndTime Then
                    auto.Points(I).Selected = Selected
                Else
                    auto.Points(I).Selected = auto.Points(I).Selected And Not ClearOutOfScopeEvents
                End If
            Next
        End With
    End Sub
#End Region

#Region "Audio-Midi Conversions / Utility"
    ''' <summary>
    ''' Converts a normalized lane value to the parameter value for audio channels; types without a
    ''' case return 0.
    ''' </summary>
    Public Function Audio_AutomationToValue(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal AutomationValue As Double) As Double
        Select Case AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                ' 1 gives +6.0 dB, and 0.1 gives -34.0 dB.
                Return Math.Round(Math.Log10(AutomationValue) * 40 + 6, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan, AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                ' 0..1 maps to -1..1, with 0.5 at 0.
                Return AutomationValue * 2 - 1
            Case AudioEngine.AutomationClass.AutomationType_ENUM.SendLevel
                ' Maps 0..1 to -42..+6 dB.
                Return Math.Round(AutomationValue * 48 - 42, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                ' 0..1 maps to -20..+20 dB, the inverse of the Trim case in
                ' Audio_ValueToAutomation.
                Return Math.Round(AutomationValue * 40 - 20, 1)
        End Select
    End Function

    ''' <summary>
    ''' Converts an audio parameter value to the normalized lane value, passed through FixBound with
    ''' bounds 0 and 1. Types without a case, SendLevel and SendPan included, leave the return at
    ''' its default 0 before bounding; AddAutomationToChannel computes send values itself.
    ''' </summary>
    Public Function Audio_ValueToAutomation(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal ParameterValue As Double) As Double
        Select Case AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                ' Inverse of the Volume case above: 0 dB gives 10^(-0.15) ≈ 0.7079, and +6 dB
                ' gives 1.
                Audio_ValueToAutomation = 10 ^ ((ParameterValue - 6) / 40)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                ' Pan is inverted here: -1 gives 1, +1 gives 0, and 0 gives 0.5.
                Audio_ValueToAutomation = 1 - (ParameterValue + 1) / 2
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                Audio_ValueToAutomation = (ParameterValue + 20) / 40
        End Select
        Return GlobalDefinitions.Util.FixBound(Audio_ValueToAutomation, 0, 1)
    End Function

    ''' <summary>
    ''' Converts a normalized value to a MIDI-side number for display; Controller is read only for
    ''' Controller14Bit.
    ''' </summary>
    Public Function MIDI_AutomationToValue(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal AutomationValue As Double, ByVal Controller As AudioEngine.MidiEvent.Controllers) As Double
        Select Case AutomationType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                Return Math.Round(AutomationValue * MidiValueFactor, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Midi_VelocityFactor
                Return Math.Round(AutomationValue * 300, 1)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                ' Pan is truncated, not rounded, so 0.999 gives 126.
                Return Int(AutomationValue * MidiValueFactor)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Controller14Bit
                If Controller = 0 Then
                    ' Controller number 0 is scaled to 0..16384, so 0.5 gives 8192.0.
                    Return Math.Round(AutomationValue * 16384, 1)
                Else
                    Return Math.Round(AutomationValue * MidiValueFactor, 1)
                End If
            Case Else
                Return Math.Round(AutomationValue * MidiValueFactor, 1)
        End Select
    End Function

#End Region

#Region "Add"
    ''' <summary>
    ''' Creates a lane of the given type on the channel, registers it with the channel's engine
    ''' object and returns it. It returns Nothing if the ID resolves to neither an audio nor a MIDI
    ''' channel. Extradata is stored as ParameterIndex, and MidiControllerNumber is set only on MIDI
    ''' lanes.
    ''' </summary>
    Public Function AddAutomationToChannel(ByVal ChannelID As Long, ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, _
                                    ByVal DestinationID As Long, ByVal Extradata As Integer, ByVal MidiControllerNumber As Integer) As AudioEngine.AutomationClass
        Dim C As Object = Project.Channel(ChannelID)

        If TypeOf C Is AudioChannel Then
            With CType(C, AudioChannel)

                Dim Auto As New AudioEngine.AutomationClass(Project.IDCounter, Project.IDCounter)
                Dim NewValue As Double
                Auto.ID = Project.IDCounter
                Auto.AutomationType = AutomationType
                Auto.DestinationID = DestinationID
                Auto.ParameterIndex = Extradata
                Auto.OwnerISAudioChannel = True

                ' The starting value is the channel's current setting converted to 0..1, so the
                ' lane begins flat at the value the channel already uses.
                Select Case AutomationType
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                        NewValue = Audio_ValueToAutomation(AutomationType, .Volume)
                        NewValue = Math.Round(NewValue, 4)
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                        NewValue = Audio_ValueToAutomation(AutomationType, .Pan)
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                        NewValue = Audio_ValueToAutomation(AutomationType, .Trim)
                        NewValue = Math.Round(NewValue, 4)
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.SendLevel
                        ' Inverse of the SendLevel mapping in Audio_AutomationToValue: a send
                        ' level of -18 dB gives (-18+42)/48 = 0.5.
                        NewValue = Math.Round((.GetSend(DestinationID).Level + 42) / 48, 4)
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.SendPan
                        ' Same inverted form as the Pan case of Audio_ValueToAutomation: a send
                        ' pan of 0 gives 0.5.
                        NewValue = 1 - (.GetSend(DestinationID).Pan + 1) / 2
                End Select
                ' Both fixed endpoints get the same value; types without a case keep 0.
                Auto.Points(0).Value = NewValue
                Auto.Points(1).Value = NewValue
                ' Audio lanes pick their color with controller number 0.
                Auto.Color = GlobalDefinitions.ColorSettings.Get_Automation_Color(AutomationType, 0)

                .AudioEngineChannel.Automation_Add(Auto)

                Return Auto
            End With

        ElseIf TypeOf C Is MidiChannel Then
            With CType(C, MidiChannel)
                Dim Auto As New AudioEngine.AutomationClass(Project.IDCounter, Project.IDCounter)
                Dim NewValue As Double
                Auto.AutomationType = AutomationType
                Auto.DestinationID = DestinationID
                Auto.ParameterIndex = Extradata
                Auto.OwnerISAudioChannel = False
                Auto.MidiControllerNumber = MidiControllerNumber

                Select Case AutomationType
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                        ' MIDI volume 0..127 is divided by 127, so 100 gives about 0.787.
                        NewValue = .Volume / MidiValueFactor
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                        ' MIDI pan 0..127 becomes 0..1.
                        NewValue = .Pan / MidiValueFactor
                    Case AudioEngine.AutomationClass.AutomationType_ENUM.Midi_VelocityFactor
                        ' Velocity is stored without scaling.
                        NewValue = .Velocity
                End Select
                Auto.Points(0).Value = NewValue
                Auto.Points(1).Value = NewValue
                Auto.Color = GlobalDefinitions.ColorSettings.Get_Automation_Color(AutomationType, MidiControllerNumber)

                .AudioEngineChannel.Automation_Add(Auto)

                Return Auto
            End With
        End If

        ' Any other channel object yields Nothing, so callers must check the result.
        Return Nothing
    End Function
#End Region

#Region "Remove"
    ''' <summary>
    ''' Looks up the lane object by channel and lane ID, then delegates to the overload below.
    ''' </summary>
    Public Sub RemoveAutomationFromChannel(ByVal ChannelID As Long, ByVal AutoID As Long)
        Dim Auto As AudioEngine.AutomationClass = Project.Util.GetAutomationObj(ChannelID, AutoID)

        RemoveAutomationFromChannel(ChannelID, Auto)
    End Sub

    ''' <summary>
    ''' Removal goes through the engine object of whichever channel type the ID resolves to; other
    ''' objects are ignored.
    ''' </summary>
    Public Sub RemoveAutomationFromChannel(ByVal ChannelID As Long, ByVal Auto As AudioEngine.AutomationClass)
        Dim C As Object = Project.Channel(ChannelID)

        If TypeOf C Is AudioChannel Then
            CType(C, AudioChannel).AudioEngineChannel.Automation_Remove(Auto)

        ElseIf TypeOf C Is MidiChannel Then
            CType(C, MidiChannel).AudioEngineChannel.Automation_Remove(Auto)
        End If
    End Sub
#End Region

#Region "Point Edit"
    ''' <summary>
    ''' Appends a point with a fresh ID and its value bounded to 0..1 by FixBound. The point goes at
    ''' the end of the list, with no reordering here.
    ''' </summary>
    Public Sub AddPoint(ByVal auto As AudioEngine.AutomationClass, ByVal BeatN As Double, ByVal Value As Double)
        auto.Points.Add(New AudioEngine.AutomationClass.AutomationPointClass(BeatN, GlobalDefinitions.Util.FixBound(Value, 0, 1), Project.IDCounter))
    End Sub

    Public Sub RemovePoint(ByVal auto As AudioEngine.AutomationClass, ByVal PointID As Long)
        Dim Ap As AudioEngine.AutomationClass.AutomationPointClass

        ' Starting at index 2 keeps the fixed endpoints from being removed; only the first point
        ' with a matching ID is removed.
        For I As Integer = 2 To auto.Points.Count - 1
            Ap = auto.Points.Item(I)

            If Ap.ID = PointID Then
                auto.Points.Remove(Ap)
                Return
            End If
        Next
    End Sub


    ''' <summary>
    ''' Removes user points whose BeatN falls in StartBeatN..EndBeatN, inclusive, and returns True
    ''' if any were removed. It stops at the first point past EndBeatN, so it expects the points
    ''' from index 2 on to be in ascending BeatN order.
    ''' </summary>
    Public Function Brush_RemoveEvents(ByVal auto As AudioEngine.AutomationClass, ByVal StartBeatN As Double, ByVal EndBeatN As Double) As Boolean
        Dim R As Boolean = False
        Dim StartIndex As Integer = 2
        Dim Restart As Boolean

        With auto
            Dim ap As AudioEngine.AutomationClass.AutomationPointClass
            Do
                Restart = False
                For I As Integer = StartIndex To .Points.Count - 1
                    ap = .Points.Item(I)

                    If ap.BeatN >= StartBeatN Then
                        If ap.BeatN > EndBeatN Then
                            Return R
                        Else
                            R = True
                            ' After RemoveAt, the For bound fixed when the loop began is stale.
                            ' The scan therefore restarts at the same index, where the next point
                            ' has moved up.
                            .Points.RemoveAt(I)
                            StartIndex = I
                            Restart = True
                            Exit For
                        End If
                    End If
                Next
            Loop While Restart
        End With

        Return R
    End Function

    ''' <summary>
    ''' Removes every selected user point, skipping the fixed endpoints at index 0 and 1. It uses
    ''' the same restart-after-removal scan as Brush_RemoveEvents and returns True if any point was
    ''' removed.
    ''' </summary>
    Public Function RemoveSelectedPoints(ByVal auto As AudioEngine.AutomationClass) As Boolean
        Dim R As Boolean = False
        Dim StartIndex As Integer = 2
        Dim Restart As Boolean

        With auto
            Dim ev As AudioEngine.AutomationClass.AutomationPointClass
            Do
                Restart = False
                For I As Integer = StartIndex To .Points.Count - 1
                    ev = .Points.Item(I)

                    If ev.Selected Then
                        R = True
                        .Points.RemoveAt(I)
                        StartIndex = I
                        Restart = True
                        Exit For
                    End If
                Next
            Loop While Restart
        End With

        Return R
    End Function

    ''' <summary>
    ''' Unlike the removal routines, this also counts the fixed endpoints.
    ''' </summary>
    Public Function AutomationHasSelectedPoints(ByVal auto As AudioEngine.AutomationClass) As Boolean
        Dim ev As AudioEngine.AutomationClass.AutomationPointClass
        For Each ev In auto.Points
            If ev.Selected Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Shifts selected points by AddValue, bounded to 0..1, and by AddBeats, then repairs ordering;
    ''' it returns True whatever was selected.
    ''' </summary>
    Public Function MoveSelectedPoints(ByVal auto As AudioEngine.AutomationClass, ByVal AddBeats As Double, ByVal AddValue As Double) As Boolean
        Dim R As Boolean = False


        Dim ap As AudioEngine.AutomationClass.AutomationPointClass
        With auto
            ' Index 0 is skipped, and index 1, the end point, gets only the value change because
            ' of the J <> 1 test.
            For J As Integer = 1 To .Points.Count - 1
                ap = .Points.Item(J)
                If ap.Selected Then
                    ap.Value = GlobalDefinitions.Util.FixBound((ap.Value + AddValue), 0, 1)
                    If J <> 1 Then ap.BeatN += AddBeats

                    R = True
                End If
            Next

            Dim ptCount As Integer = .Points.Count - 1
            ' A left shift can put a point before its predecessor, so a forward pass places it
            ' 0.001 beats after it. For example, a point moved to 3.5 behind one at 4.0 ends at
            ' 4.001.
            If AddBeats < 0 Then
                For J As Integer = 1 To ptCount
                    ap = .Points.Item(J)
                    If ap.BeatN < .Points(J - 1).BeatN Then
                        ap.BeatN = .Points(J - 1).BeatN + 0.001
                    End If
                Next
            Else

                ' A right shift is repaired backwards, placing each point 0.001 beats before its
                ' successor when it has passed it.
                For J As Integer = ptCount - 1 To 0 Step -1
                    ap = .Points.Item(J)
                    If ap.BeatN > .Points(J + 1).BeatN Then
                        ap.BeatN = .Points(J + 1).BeatN - 0.001
                    End If
                Next
            End If
        End With

        Return True
    End Function

#End Region

    ''' <summary>
    ''' Moves or copies selected points by AddBeats together with audio clip zones, rebuilding the
    ''' whole list. Without zones it falls back to MoveSelectedPoints with no value change.
    ''' </summary>
    Public Function MoveSelectedPointsAudioClip(ByVal auto As AudioEngine.AutomationClass, ByVal AddBeats As Double, ByVal CopyMode As Boolean, ByVal MovePointsZones As List(Of Defs.MovePointZone)) As Boolean
        If MovePointsZones Is Nothing OrElse MovePointsZones.Count = 0 Then
            Return MoveSelectedPoints(auto, AddBeats, 0)
        Else
            Dim FinalAddBeats As Double = AddBeats
            If FinalAddBeats < 0 Then
                Dim AudiocliptStartBeat As Double = MovePointsZones(0).BeatN1
                ' A left shift is limited to the first zone's BeatN1, so with BeatN1 = 3 a shift
                ' of -5 becomes -3.
                If FinalAddBeats < -AudiocliptStartBeat Then
                    FinalAddBeats = -AudiocliptStartBeat
                End If
            End If

            Dim np As New List(Of AudioEngine.AutomationClass.AutomationPointClass)

            With auto
                Dim Ap As AudioEngine.AutomationClass.AutomationPointClass
                Dim ApPosition As Double
                For I As Integer = 2 To .Points.Count - 1
                    Ap = .Points(I)
                    ApPosition = Ap.BeatN

                    If Ap.Selected Then
                        Dim OldPos As Double = ApPosition
                        ApPosition += FinalAddBeats

                        ' The shifted copy keeps the selection and gets a fresh ID.
                        Dim ap2 As AudioEngine.AutomationClass.AutomationPointClass = Ap.Clone()
                        ap2.ID = Project.IDCounter
                        ap2.BeatN = ApPosition
                        np.Add(ap2)

                        ' In copy mode the original is kept at its old position through the common
                        ' clone code below; in move mode it is dropped.
                        If CopyMode = True Then
                            ApPosition = OldPos
                        Else
                            Continue For
                        End If
                    Else
                        'Se il punto non e' selezionato, allora verifica se si trova nelll'area di spostamento.
                        'Se si trova in zone dove gli audioclips verranno spostati, allora gli automations point
                        'verranno spostati insieme ( Il punto verra' spostato solo se non esiste un punto
                        'ALL'INTERNO della zona in cui finira' quando viene spostato. )

                        Dim CopyThisPoint As Boolean = True
                        ' An unselected point is left out of the new list when any zone's
                        ' PointIsInsideZone reports True for its position and the shift.
                        For Each mz As Defs.MovePointZone In MovePointsZones
                            If mz.PointIsInsideZone(ApPosition, FinalAddBeats) = True Then
                                CopyThisPoint = False
                                Exit For
                            End If
                        Next
                        If CopyThisPoint = False Then
                            Continue For
                        End If

                        If Ap.Selected And Not CopyMode Then
                            Continue For
                        End If
                    End If

                    ' Every kept point is cloned again with a new ID, so point IDs read before
                    ' this call no longer match afterwards. In copy mode the kept originals are
                    ' unselected.
                    Ap = Ap.Clone
                    Ap.ID = Project.IDCounter
                    If CopyMode Then Ap.Selected = False
                    np.Add(Ap)
                Next

                ' Sorting uses the point type's default comparison. The fixed endpoints are then
                ' reinserted at index 0 and 1 so they keep their reserved slots.
                np.Sort()
                np.Insert(0, .Points(0))
                np.Insert(1, .Points(1))
            End With

            ' The list is replaced as a whole rather than edited in place.
            auto.Points = np

            Return True
        End If
    End Function

End Class
