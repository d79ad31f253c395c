' Holds shared helper types: a beat range for brush areas, and zones between automation points
' that can be built from a point list and sorted by start beat.
Imports AudioEngine.EventClass
Imports AudioEngine

Public Class Defs


    ''' <summary>
    ''' A beat range that is Empty when start equals end. It is valid only when start is
    ''' non-negative and end lies strictly after it, so after Clear it is Empty and not valid.
    ''' </summary>
    Structure BrushAreaStruct
        Implements System.ICloneable

        Dim StartBeatN As Double             'palette area
        Dim EndBeatN As Double

        Public ReadOnly Property Empty As Boolean
            Get
                If StartBeatN = EndBeatN Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property ValidArea As Boolean
            Get
                Return StartBeatN >= 0 AndAlso EndBeatN > StartBeatN
            End Get
        End Property

        Public Sub Clear()
            StartBeatN = 0
            EndBeatN = 0
        End Sub

        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Returns a boxed copy of the structure's two fields.
            Return Me.MemberwiseClone
        End Function
    End Structure

    ''' <summary>
    ''' A zone from one automation point to a later one, holding both beats and both point indexes
    ''' in the source list.
    ''' </summary>
    Class MovePointZone
        Implements IComparable(Of MovePointZone)

        Public BeatN1 As Double
        Public BeatN2 As Double
        Public Point1I As Integer
        Public Point2I As Integer

        Function PointIsInsideZone(ByVal BeatN As Double, Optional ByVal OffsetBeats As Double = 0) As Boolean
            ' Both ends are inclusive and are shifted together by OffsetBeats.
            If (BeatN >= BeatN1 + OffsetBeats) And (BeatN <= BeatN2 + OffsetBeats) Then Return True
            Return False
        End Function

        Public Function CompareTo(ByVal other As MovePointZone) As Integer Implements IComparable(Of MovePointZone).CompareTo
            ' Compares start beats rounded to four decimals and scaled to whole numbers. For
            ' example, 2.5 against 1.25 gives 25000 - 12500 = 12500, so the first zone sorts
            ' later.
            Return CInt(Math.Round(BeatN1, 4) * 10000 - Math.Round(other.BeatN1, 4) * 10000)
        End Function

        Shared Function GenerateZoneList(ByVal PointsList As List(Of AutomationClass.AutomationPointClass)) As List(Of MovePointZone)
            Dim i As Integer
            Dim Done As Integer = 0
            Dim Item As MovePointZone
            Dim BeatN_tmp As Double
            Dim idx_tmp As Integer

            Dim Places As New List(Of MovePointZone)


            Done = 0
            For i = 0 To PointsList.Count - 1
                ' Pairs the first Start point with the next EndLine point. Further Start points
                ' before that EndLine are ignored, as are EndLine points with no pending Start and
                ' a trailing Start with no EndLine. For example, Start at beat 1, Start at beat 2
                ' and EndLine at beat 4 give one zone from 1 to 4 with points 0 and 2.
                Select Case PointsList(i).Flag
                    Case AutomationClass.AutomationPointClass.AutoPointFlagENUM.Start
                        If Done < 1 Then
                            BeatN_tmp = PointsList(i).BeatN
                            idx_tmp = i
                            Done = 1
                        End If
                    Case AutomationClass.AutomationPointClass.AutoPointFlagENUM.EndLine
                        If Done = 1 Then
                            'add item
                            Item = New MovePointZone
                            With Item
                                .BeatN1 = BeatN_tmp
                                .Point1I = idx_tmp
                                .BeatN2 = PointsList(i).BeatN
                                .Point2I = i
                            End With
                            Places.Add(Item)
                            Done = 0
                        End If
                End Select
            Next

            ' Zones are returned ordered by start beat.
            Places.Sort()
            Return Places
        End Function
    End Class
End Class
