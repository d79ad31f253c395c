' Draws and edits the automation curves of the owner's lane. Painting turns each visible
' automation's points into markers and line or peak segments, and records each segment's screen
' endpoints in a hit-test list. The mouse handlers use that list and the owner's automations to
' find the point or line under the cursor, change the selection, and raise events for the host,
' such as the start of a drag. While a drag is in progress, the host sets the move offsets and the
' copy flag, and painting applies them to cloned points only. Clicks can find only what the last
' paint recorded.
Imports AudioEngine
Imports GlobalDefinitions
Imports GlobalDefinitions.Util
Imports System.Math

Public Class GFAutomationEditor
    Public Visible As Boolean
    Public ShowValues As Boolean
    Public Owner As GFTrackEventsCtrlParentClass

    ''' <summary>
    ''' Beats and value offset of the current drag. Painting adds them to clones of the selected
    ''' points, so the stored points keep their positions.
    ''' </summary>
    Public MoveHorizonal_AddBeats As Double
    Public MoveVertical_DifValue As Double
    ''' <summary>
    ''' ID of the point whose outgoing segment gets a bold caption while moving. Zero counts as none
    ''' for the caption condition in DrawAutomation.
    ''' </summary>
    Public MoveVertical_CaptionPointID As Long
    ''' <summary>
    ''' When set, the zone-based drag path keeps each selected point at its old beat as well as at
    ''' its moved beat.
    ''' </summary>
    Public Move_CopyMode As Boolean

    Public Event StartMove(ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
    Public Event PointRightClick(ByVal AutomationID As Long, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
    Public Event LineRightClick(ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
    Public Event ClearSelection()


    ''' <summary>
    ''' Beat zones that hide unselected points during a move. When this is Nothing or empty,
    ''' painting uses the simpler path.
    ''' </summary>
    Private wMovePointsZones As List(Of Project.Defs.MovePointZone)
    Private CommonPen As Pen
    Private wAutomationRect As Rectangle
    Public wFontSel As Font
    Public wFontDefault As Font

    ''' <summary>
    ''' Sorts unselected captions before selected ones, and each group by left edge. The overlap
    ''' pass in DrawAutomation then favours earlier, unselected captions.
    ''' </summary>
    Private Class PointCaptionClass
        Implements System.IComparable(Of PointCaptionClass)
        Public Caption As String
        Public Rectangle As Rectangle
        Public Selected As Boolean

        Public Function CompareTo(ByVal other As PointCaptionClass) As Integer Implements System.IComparable(Of PointCaptionClass).CompareTo
            If Selected = other.Selected Then
                Return Rectangle.X - other.Rectangle.X
            Else
                If Selected And Not other.Selected Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        End Function
    End Class

    ''' <summary>
    ''' One drawn segment between two consecutive points. It holds screen endpoints, point IDs and
    ''' start and end values, and is used for both hit testing and captions.
    ''' </summary>
    Private Class LinePointsClass
        Public Point1 As Point
        Public Point2 As Point
        Public ID1 As Long
        Public ID2 As Long
        Public Value1 As Double
        Public Value2 As Double
        Public AutomationID As Long
        Public DisplayLine As Boolean

        Public Sub New()

        End Sub

        Public Sub New(ByVal p1 As Point, ByVal p2 As Point, ByVal ID1 As Long, ByVal ID2 As Long, ByVal AutomationID As Long)
            Me.Point1 = p1
            Me.Point2 = p2
            Me.ID1 = ID1
            Me.ID2 = ID2
            Me.AutomationID = AutomationID
        End Sub
    End Class

    ''' <summary>
    ''' Segments from the last paint of all visible automations. Every hit test reads this list, so
    ''' it matches the last paint, drag offsets included.
    ''' </summary>
    Private LinePoints As List(Of LinePointsClass)
    ''' <summary>
    ''' Marker-sized rectangle that painting and hit testing both reuse as scratch space. Only its
    ''' Width and Height persist, and each use overwrites X and Y.
    ''' </summary>
    Private PointRect As Rectangle


    ''' <summary>
    ''' Mouse down only starts a move, and only for an already selected point under the left button.
    ''' Selection changes happen on mouse up. Returns True once a known point is hit; otherwise it
    ''' falls through and returns False.
    ''' </summary>
    Public Function Handler_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim ID As Long
        Dim AutID As Long
        Dim mv As AutomationClass.AutomationPointClass

        If e.Button = Windows.Forms.MouseButtons.Middle Then Return False
        If Not (Me.Visible And Me.Owner.AutomationEditable) Then Return False
        If Me.Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            ID = Me.pvGetPointAtPosition(e.X, e.Y, AutID)
            If ID <> -1 Then
                mv = Point(ID)
                If mv IsNot Nothing Then
                    If mv.Selected Then
                        If e.Button = Windows.Forms.MouseButtons.Left Then
                            RaiseEvent StartMove(ID, e.X, e.Y)
                        End If
                    End If
                    Return True
                End If
            End If
        ElseIf Me.Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
        End If

    End Function

    ''' <summary>
    ''' Marquee selection. The rectangle's X range is converted to beats, and each point's value is
    ''' converted to a lane Y. Ctrl toggles a point; Shift and plain both set Selected, and nothing
    ''' is cleared here.
    ''' </summary>
    Public Sub SelectEvents(ByVal wRect As Rectangle, ByVal ShiftMode As ConsoleModifiers)
        Dim BeatN1 As Double
        Dim BeatN2 As Double
        Dim auto As AutomationClass
        Dim ap As AutomationClass.AutomationPointClass
        Dim Y As Integer

        If Not Me.Owner.AutomationEditable Then Exit Sub

        ' GetValuePointY reads wAutomationRect, so the rectangle is refreshed before any Y is
        ' computed.
        wAutomationRect = Me.Owner.AutomationRect

        ' Divides raw rectangle X by PixelsPerBeat, with no view offset added. Example: at 100
        ' pixels per beat, X 200 to 450 covers beats 2 to 4.5.
        BeatN1 = wRect.X / Me.Owner.PixelsPerBeat
        BeatN2 = wRect.Right / Me.Owner.PixelsPerBeat
        For Each auto In Me.Owner.Automation
            For Each ap In auto.Points
                If ap.BeatN >= BeatN1 And ap.BeatN <= BeatN2 Then
                    Y = Me.GetValuePointY(ap.Value)
                    If wRect.Top <= Y And wRect.Bottom >= Y Then
                        If ShiftMode = ConsoleModifiers.Control Then
                            ap.Selected = Not ap.Selected
                        ElseIf ShiftMode = ConsoleModifiers.Shift Then
                            ap.Selected = True
                        Else
                            ap.Selected = True
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Ctrl toggles, Shift adds, and a plain click on an unselected point clears the rest and
    ''' selects it. A plain click on a selected point leaves the selection as it is, so a
    ''' multi-point drag keeps its group.
    ''' </summary>
    Public Function Handler_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim ID As Long
        Dim AutID As Long
        Dim mv As AutomationClass.AutomationPointClass
        Dim lp As LinePointsClass

        If Not (Me.Visible And Me.Owner.AutomationEditable) Then Return False
        If e.Button = Windows.Forms.MouseButtons.Middle Then Return False

        If Me.Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            ID = Me.pvGetPointAtPosition(e.X, e.Y, AutID)
            If ID <> -1 Then
                mv = Point(ID)
                If mv IsNot Nothing Then
                    If IsCtrlKeyPressed() Then
                        mv.Selected = Not mv.Selected
                    ElseIf IsShiftKeyPressed() Then
                        mv.Selected = True
                    Else
                        If Not mv.Selected Then
                            RaiseEvent ClearSelection()
                            mv.Selected = True
                        End If
                    End If
                    Me.Owner.Redraw()
                    ' The right-click event fires after the selection update and redraw, so the
                    ' handler sees the clicked point as selected.
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        RaiseEvent PointRightClick(AutID, ID, e.X, e.Y)
                    End If
                End If
                Return True
            Else
                lp = Me.pvPointInsideLine(e.X, e.Y)
                If lp IsNot Nothing Then
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        RaiseEvent LineRightClick(lp.AutomationID, e.X, e.Y)
                        Return True
                    End If
                End If
            End If
        ElseIf Me.Owner.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
        End If
    End Function

    ''' <summary>
    ''' Hit test on drawn line segments within a tolerance of 2 scaled pixels. The swapped Y values
    ''' serve only the bounding-box check. The interpolation uses the original endpoints. Segments
    ''' are checked in list order, and the first match is returned.
    ''' </summary>
    Private Function pvPointInsideLine(ByVal X As Integer, ByVal Y As Integer) As LinePointsClass
        Dim lp As LinePointsClass
        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer
        Dim p As Double
        Dim yval As Double
        Dim Z As Integer

        Z = BriteRel.DPI.ScaleY(2)

        For Each lp In Me.LinePoints
            If lp.DisplayLine Then
                X1 = lp.Point1.X
                X2 = lp.Point2.X
                Y1 = lp.Point1.Y
                Y2 = lp.Point2.Y
                If Y1 > Y2 Then
                    Swap(Y1, Y2)
                End If
                If X >= X1 And X <= X2 AndAlso Y >= Y1 - Z And Y <= Y2 + Z Then
                    ' Linear interpolation of the line's Y at the cursor X. Example: (100,50) to
                    ' (200,150) with X=150 gives p=0.5 and yval=100, so a Y from 98 to 102 hits at
                    ' Z=2.
                    p = (X - X1) / (X2 - X1)
                    yval = (lp.Point2.Y - lp.Point1.Y) * p + lp.Point1.Y
                    If Abs(Y - yval) <= Z Then
                        Return lp
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears Selected on every point of every automation of the owner, visible or not.
    ''' </summary>
    Public Sub ClearSelectedPoints()
        Dim auto As AutomationClass
        Dim mv As AutomationClass.AutomationPointClass

        For Each auto In Me.Owner.Automation
            For Each mv In auto.Points
                mv.Selected = False
            Next
        Next
    End Sub

    Public Property MovePointZones() As List(Of Project.Defs.MovePointZone)
        Get
            Return Me.wMovePointsZones
        End Get
        Set(ByVal value As List(Of Project.Defs.MovePointZone))
            Me.wMovePointsZones = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves Owner, pen and fonts unset, so only the owner constructor yields an editor that can
    ''' paint or handle mice.
    ''' </summary>
    Public Sub New()
        Me.PointRect = New Rectangle
        Me.LinePoints = New List(Of LinePointsClass)
    End Sub

    ''' <summary>
    ''' The editor of one lane. It is shown at once: each automation's own Visible flag decides
    ''' what is drawn.
    ''' </summary>
    Public Sub New(ByVal Owner As GFTrackEventsCtrlParentClass)
        Me.New()
        Me.Owner = Owner
        Me.CommonPen = New Pen(Color.Black)
        ' Markers are 8 by 8 scaled pixels. The same size sets the hit area and the Y margins in
        ' GetValuePointY.
        Me.PointRect = New Rectangle(0, 0, BriteRel.DPI.ScaleX(8), BriteRel.DPI.ScaleY(8))
        Me.wFontDefault = New Font("Arial", BriteRel.DPI.ScaleY(10), FontStyle.Regular, GraphicsUnit.Pixel)
        Me.wFontSel = New Font("Arial", BriteRel.DPI.ScaleY(10), FontStyle.Bold, GraphicsUnit.Pixel)
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Searches the owner's automations in order and returns the first one whose Point lookup
    ''' returns something for the ID, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Point(ByVal ID As Long) As AutomationClass.AutomationPointClass
        Get
            Dim mv As AudioEngine.AutomationClass.AutomationPointClass

            For Each auto As AudioEngine.AutomationClass In Me.Owner.Automation
                mv = auto.Point(ID)
                If mv IsNot Nothing Then Return mv
            Next

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Centres PointRect on each segment's start and then its end, and returns the first point ID
    ''' whose marker contains the cursor. A miss returns -1 and leaves AutomationID untouched.
    ''' </summary>
    Private Function pvGetPointAtPosition(ByVal X As Integer, ByVal Y As Integer, ByRef AutomationID As Long) As Long
        Dim w2 As Integer
        Dim h2 As Integer

        w2 = (Me.PointRect.Width) \ 2
        h2 = (Me.PointRect.Height) \ 2

        For Each lp As LinePointsClass In Me.LinePoints
            Me.PointRect.X = lp.Point1.X - w2
            Me.PointRect.Y = lp.Point1.Y - h2
            If Me.PointRect.Contains(X, Y) Then
                AutomationID = lp.AutomationID
                Return lp.ID1
            End If

            Me.PointRect.X = lp.Point2.X - w2
            Me.PointRect.Y = lp.Point2.Y - h2
            If Me.PointRect.Contains(X, Y) Then
                AutomationID = lp.AutomationID
                Return lp.ID2
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' The first visible automation is drawn with ResetData True, which empties the hit-test list.
    ''' Later automations append to it, so one paint rebuilds hits for all of them.
    ''' </summary>
    Public Sub Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim first As Boolean
        Dim auto As AutomationClass

        If Not Me.Visible Then Exit Sub

        first = True
        For Each auto In Me.Owner.Automation
            If auto.Visible Then
                Me.DrawAutomation(first, auto, auto.DisplayMode, e)
                first = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a display list of cloned points, with any drag applied, from just before the view to
    ''' just past it. It forces that list into beat order, then draws segments and markers, the end
    ''' tail and optional value captions. The new segments are appended to LinePoints.
    ''' </summary>
    Private Sub DrawAutomation(ByVal ResetData As Boolean, ByVal auto As AutomationClass, ByVal DisplayMode As AutomationClass.DisplayMode_ENUM, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim LineP As List(Of LinePointsClass)
        Dim Point1 As Point
        Dim Point2 As Point
        Dim OnPointID As Long

        Dim LastSelected As Boolean
        Dim ClientHeight As Integer
        Dim PointRectTopPos As Integer
        Dim MaxBeatN As Double
        Dim ClipRegionSave As Region
        Dim OnPointValue As Double
        Dim ViewBeatPos As Double
        Dim MoveBeats As Double
        Dim ap2 As AutomationClass.AutomationPointClass
        Dim APList As List(Of AutomationClass.AutomationPointClass)
        Dim APIndex As Integer
        Dim i As Integer
        Dim LastIndex As Integer
        Dim FixIndex As Integer
        Dim apFix As AutomationClass.AutomationPointClass
        Dim BeatN1 As Double
        Dim BeatN2 As Double
        Dim ZoneFound As Boolean
        Dim zn As Project.Defs.MovePointZone
        Dim Xp As Integer
        Dim ap As AutomationClass.AutomationPointClass
        Dim p1 As Point
        Dim lp As LinePointsClass
        Dim Xr As Integer
        Dim lp2 As LinePointsClass
        Dim CrossLine As Integer
        Dim setVis As Boolean
        Dim setText As Boolean
        Dim capfont As Font
        Dim capSize As SizeF
        Dim pc As PointCaptionClass
        Dim ccr As Rectangle
        Dim aux_Y As Integer
        Dim aux_X As Integer
        Dim rx As Integer
        Dim drawn As Integer
        Dim AutomationMode As Boolean

        Me.wAutomationRect = Me.Owner.AutomationRect

        ' Restricts drawing to the lane rectangle and restores the previous clip at the end.
        ClipRegionSave = e.Graphics.Clip
        e.Graphics.Clip = New Region(Me.wAutomationRect)

        With CommonPen

            AutomationMode = Me.Owner.AutomationEditable
            If Me.Owner.AutomationEditable Then
                .Color = auto.Color

                If DisplayMode = AutomationClass.DisplayMode_ENUM.Lines Then
                    .Width = BriteRel.DPI.ScaleY(2)
                ElseIf DisplayMode = AutomationClass.DisplayMode_ENUM.Peaks Then
                    .Width = BriteRel.DPI.ScaleX(1)
                End If
            Else
                .Color = Color.FromArgb(80, auto.Color)
                If DisplayMode = AutomationClass.DisplayMode_ENUM.Lines Then
                    .Width = BriteRel.DPI.ScaleY(1)
                ElseIf DisplayMode = AutomationClass.DisplayMode_ENUM.Peaks Then
                    .Width = BriteRel.DPI.ScaleX(1)
                End If
            End If

            MoveBeats = Me.MoveHorizonal_AddBeats
            ViewBeatPos = Me.Owner.ViewBeatPos

            ' Last beat to include: view start plus the visible width in beats plus the drag
            ' distance. Example: start 4, width 400 pixels at 100 per beat, and a move of -2 give
            ' 10. Points dragged into view are therefore included.
            MaxBeatN = Me.Owner.ViewBeatPos + wAutomationRect.Width / Me.Owner.PixelsPerBeat + Abs(MoveBeats)
            ClientHeight = wAutomationRect.Height - Me.PointRect.Height
            PointRectTopPos = wAutomationRect.Bottom - PointRect.Height \ 2

            ' Limpia la lista de puntos y prepara la lista de nuevos puntos
            If ResetData Then
                Me.LinePoints.Clear()
            End If
            LineP = New List(Of LinePointsClass)

            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

            Dim pCaption As List(Of PointCaptionClass)


            Dim IndexPosition As Integer
            ' Starts the scan one drag distance before the view, so points being dragged in from
            ' the left are drawn.
            IndexPosition = auto.GetPointIndexAtPosition(ViewBeatPos - Abs(Me.MoveHorizonal_AddBeats))

            'Create a list of AP to display, IF AP is selected do a move
            APList = New List(Of AutomationClass.AutomationPointClass)
            ' Simple path, used when the lane isn't editable or no move zones are set. Selected
            ' clones shift by the value offset through FixBound with bounds 0 and 1. Only indexes
            ' above 1 move in beats.
            If Not Me.Owner.AutomationEditable OrElse Me.wMovePointsZones Is Nothing OrElse Me.wMovePointsZones.Count = 0 Then
                For i = IndexPosition To auto.Points.Count - 1
                    ap2 = auto.Points(i).Clone

                    If ap2.Selected And Me.Owner.AutomationEditable Then
                        ap2.Value = FixBound(ap2.Value + Me.MoveVertical_DifValue, 0, 1)
                        If i > 1 Then ap2.BeatN += MoveBeats
                    End If

                    APList.Add(ap2)

                    ' The first point past MaxBeatN is still added, so a segment reaches beyond
                    ' the right edge.
                    If ap2.BeatN > MaxBeatN Then Exit For
                Next
            Else
                ' A leftward move is limited to the first zone's start beat. Example: a zone
                ' starting at beat 3 turns a move of -5 into -3.
                If MoveBeats < 0 Then 'Check if move to negative
                    BeatN1 = Me.wMovePointsZones(0).BeatN1
                    If MoveBeats < -BeatN1 Then
                        MoveBeats = -BeatN1
                    End If
                End If

                For i = IndexPosition To auto.Points.Count - 1
                    ap = auto.Points(i)
                    BeatN1 = ap.BeatN
                    ' A selected point is added at its moved beat when that beat lies in view. In
                    ' copy mode its old beat is also added through addPoint, as an unselected
                    ' clone.
                    If ap.Selected Then
                        BeatN2 = BeatN1
                        BeatN1 = BeatN1 + MoveBeats

                        If BeatN1 >= ViewBeatPos And BeatN1 <= MaxBeatN Then
                            ap2 = ap.Clone
                            ap2.BeatN = BeatN1
                            APList.Add(ap2)
                        End If

                        If Move_CopyMode Then
                            If BeatN2 >= ViewBeatPos And BeatN2 <= MaxBeatN Then
                                BeatN1 = BeatN2
                                GoTo addPoint
                            Else
                                GoTo continueFor
                            End If
                        Else
                            GoTo continueFor
                        End If
                    End If


                    ' An unselected point inside any move zone is hidden, except the one at index
                    ' 1.
                    ZoneFound = True
                    For Each zn In Me.wMovePointsZones
                        If zn.PointIsInsideZone(BeatN1, MoveBeats) Then
                            If i = 1 Then Exit For
                            ZoneFound = False
                            Exit For
                        End If
                    Next
                    If ZoneFound = False Then GoTo continueFor
                    If ap.Selected And Not Move_CopyMode Then GoTo continueFor

addPoint:
                    ap = ap.Clone

                    If Move_CopyMode Then ap.Selected = False
                    APList.Add(ap)
continueFor:
                    If BeatN1 > MaxBeatN Then Exit For
                Next

                ' After mixing moved and unmoved points the list is out of order, so it is sorted
                ' by the point type's own ordering.
                APList.Sort()
            End If

            LastIndex = APList.Count - 1
            ' Keeps beats nondecreasing after a move. Moving left scans forward and puts a point
            ' that falls behind its predecessor 0.001 after it. Example: 2 then 1.5 becomes 2 then
            ' 2.001. Moving right scans backward the same way, putting a point 0.001 before its
            ' successor.
            If MoveBeats < 0 Then
                For FixIndex = 1 To LastIndex
                    apFix = APList(FixIndex)
                    If apFix.BeatN < APList(FixIndex - 1).BeatN Then
                        apFix.BeatN = APList(FixIndex - 1).BeatN + 0.001
                    End If
                Next
            Else
                For FixIndex = LastIndex - 1 To 0 Step -1
                    apFix = APList(FixIndex)
                    If apFix.BeatN > APList(FixIndex + 1).BeatN Then
                        apFix.BeatN = APList(FixIndex + 1).BeatN - 0.001
                    End If
                Next
            End If

            ' Seeds the first segment's start value from Points(1), so the automation needs at
            ' least two points.
            OnPointValue = auto.Points(1).Value

            For APIndex = 0 To APList.Count - 1
                ap = APList(APIndex)
                Xp = CInt(wAutomationRect.Left + (ap.BeatN - ViewBeatPos) * Me.Owner.PixelsPerBeat)

                p1 = New Point(Xp, Me.GetValuePointY(ap.Value))

                ' Display automation Lines
                If Not Point1.IsEmpty Then
                    lp = New LinePointsClass(Point1, p1, OnPointID, ap.ID, auto.ID)
                    lp.Value1 = OnPointValue
                    lp.Value2 = ap.Value
                    lp.DisplayLine = (DisplayMode = AutomationClass.DisplayMode_ENUM.Lines)
                    LineP.Add(lp)
                    ' The previous point's marker is drawn again after its segment so it sits on
                    ' top. LastSelected keeps that point's selection state.
                    Me.PointRect.X = Point1.X - Me.PointRect.Width \ 2
                    Me.PointRect.Y = Point1.Y - Me.PointRect.Height \ 2

                    If DisplayMode = AutomationClass.DisplayMode_ENUM.Lines Then
                        e.Graphics.DrawLine(CommonPen, Point1, p1)
                    ElseIf DisplayMode = AutomationClass.DisplayMode_ENUM.Peaks Then
                        ' Peaks mode draws a vertical stem from the previous marker's bottom to
                        ' the lane bottom, not a connecting line.
                        Xr = Me.PointRect.X + Me.PointRect.Width \ 2
                        e.Graphics.DrawLine(CommonPen, Xr, Me.PointRect.Bottom, Xr, wAutomationRect.Bottom)
                    End If

                    If AutomationMode Then
                        If LastSelected Then
                            e.Graphics.FillEllipse(Brushes.DodgerBlue, Me.PointRect)
                        End If

                        e.Graphics.DrawEllipse(Pens.Black, Me.PointRect)
                    End If

                End If

                Me.PointRect.X = p1.X - Me.PointRect.Width \ 2
                Me.PointRect.Y = p1.Y - Me.PointRect.Height \ 2

                If AutomationMode Then
                    If ap.Selected Then
                        e.Graphics.FillEllipse(Brushes.DodgerBlue, Me.PointRect)
                    End If

                    e.Graphics.DrawEllipse(Pens.Black, Me.PointRect)
                End If


                Point1 = p1
                LastSelected = ap.Selected
                OnPointID = ap.ID
                OnPointValue = ap.Value
                ' Stops after the first point beyond MaxBeatN, matching the build loop, so the
                ' off-screen segment is kept.
                If ap.BeatN > MaxBeatN Then Exit For
            Next

            ' When the last point ends inside the lane, a flat tail runs 100 pixels past the right
            ' edge. Its hit entry reuses the last value for both ends and takes Points(0)'s ID as
            ' its second ID.
            If Point1.X < wAutomationRect.Right Then
                Point2 = New Point(wAutomationRect.Right + 100, Point1.Y)
                If DisplayMode = AutomationClass.DisplayMode_ENUM.Lines Then
                    e.Graphics.DrawLine(CommonPen, Point1, Point2)
                ElseIf DisplayMode = AutomationClass.DisplayMode_ENUM.Peaks Then
                    CrossLine = Point1.X
                    e.Graphics.DrawLine(CommonPen, CrossLine, Point1.Y + PointRect.Height \ 2, CrossLine, wAutomationRect.Bottom)
                End If

                lp2 = New LinePointsClass(Point1, Point2, OnPointID, auto.Points(0).ID, auto.ID)
                lp2.Value1 = OnPointValue
                lp2.Value2 = OnPointValue
                lp2.DisplayLine = (DisplayMode = AutomationClass.DisplayMode_ENUM.Lines)
                LineP.Add(lp2)
            End If

            pCaption = New List(Of PointCaptionClass)

            ' Captions appear only on editable lanes, either for the segment being dragged or for
            ' every segment when ShowValues is on. Each caption shows its segment's start value.
            If (Me.MoveVertical_CaptionPointID <> 0 Or Me.ShowValues) AndAlso Me.Owner.AutomationEditable Then
                'Draw captions
                For Each lp In LineP
                    setVis = False
                    setText = False
                    If lp.ID1 = MoveVertical_CaptionPointID Then
                        setVis = True
                        setText = True
                        capfont = wFontSel
                    ElseIf ShowValues Then
                        setVis = True
                        capfont = wFontDefault
                    End If

                    If setVis Then
                        Dim c As String = Me.Owner.Project.Edit.Automation.GetAutomationValueCaption(auto, lp.Value1)
                        capSize = e.Graphics.MeasureString(c, capfont)

                        With lp
                            ' Places the caption 8 scaled pixels right of and 4 above the
                            ' segment's start point.
                            aux_X = .Point1.X + BriteRel.DPI.ScaleX(8)
                            aux_Y = .Point1.Y - BriteRel.DPI.ScaleY(4)
                        End With

                        pc = New PointCaptionClass
                        ccr = New Rectangle(aux_X, aux_Y, CInt(capSize.Width), CInt(capSize.Height))
                        pc.Rectangle = ccr
                        pc.Caption = c
                        pc.Selected = setText
                        pCaption.Add(pc)
                    End If
                Next

                pCaption.Sort()

                ' Greedy overlap filter. Each caption is tested against every earlier caption in
                ' sorted order, whether or not that one was drawn. A caption that intersects any
                ' of them is skipped.
                For rx = 0 To pCaption.Count - 1
                    Dim shown As Boolean
                    shown = True
                    For drawn = 0 To rx - 1
                        If pCaption(drawn).Rectangle.IntersectsWith(pCaption(rx).Rectangle) Then
                            shown = False
                            Exit For
                        End If
                    Next

                    If shown Then
                        With pCaption(rx)
                            If .Selected Then
                                e.Graphics.DrawString(.Caption, wFontSel, Brushes.Black, .Rectangle.X, .Rectangle.Y)
                            Else
                                e.Graphics.DrawString(.Caption, wFontDefault, Brushes.Black, .Rectangle.X, .Rectangle.Y)
                            End If
                        End With
                    End If
                Next

            End If

        End With

        ' The new segments are appended after drawing, so hit tests during this paint still see
        ' the previous entries.
        Me.LinePoints.AddRange(LineP)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.Default
        e.Graphics.Clip = ClipRegionSave
    End Sub

    ''' <summary>
    ''' Maps a value in 0 to 1 onto the lane, keeping half a marker of margin at both ends. Example:
    ''' Top 0 and Height 100 with an 8-pixel marker give 96 for value 0, 4 for value 1 and 50 for
    ''' 0.5. It uses the wAutomationRect stored by the last caller.
    ''' </summary>
    Private Function GetValuePointY(ByVal Value As Double) As Integer
        Dim ClientHeight As Integer
        Dim PointRectTopPos As Integer

        ClientHeight = Me.wAutomationRect.Height - Me.PointRect.Height
        PointRectTopPos = Me.wAutomationRect.Bottom - Me.PointRect.Height \ 2

        Return CType(PointRectTopPos - Value * ClientHeight, Integer)
    End Function
End Class
