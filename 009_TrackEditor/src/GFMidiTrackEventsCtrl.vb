' Draws and edits one MIDI track as a piano roll: a key panel on the left with two repeat-scroll
' buttons, and note bars to its right placed by beat horizontally and by note number vertically,
' with higher notes nearer the top. UpdateEvents rebuilds the private Events list from the note-on
' events of MidiEventsObj that fall inside the visible beat and note window. Painting, hit tests
' and the border queries all read that list, so it must be rebuilt after the view, the top note or
' the drag offsets change. Note rectangles are stored relative to the lane origin just right of
' the piano panel, so mouse handlers subtract PianoPanel.Rect.Right and Rect.Top before testing
' them, and exported positions add the panel edge back. Selection is kept both on the view copies
' and on the model MidiEvent objects, and each selection change here writes both, while presses
' mostly raise start events and the drag offsets from the base class are only read to build a
' preview.
Imports System.Windows.Forms
Imports AudioEngine
Imports System.Runtime.InteropServices
Imports GlobalDefinitions
Imports GlobalDefinitions.Definitions
Imports GlobalDefinitions.ConstantsAndTypes
Imports BriteRel
Imports System.Drawing.Drawing2D

Public Class GFMidiTrackEventsCtrl
    Inherits GFTrackEventsCtrlParentClass
    Implements iGFTrackEventCtrl

    ' interface iGFTrackEventCtrl implementation
    Public Event evClearSelection As iGFTrackEventCtrl.evClearSelectionEventHandler Implements iGFTrackEventCtrl.evClearSelection
    Public Event evSelectionChanged As iGFTrackEventCtrl.evSelectionChangedEventHandler Implements iGFTrackEventCtrl.evSelectionChanged
    Public Event evStartMove As iGFTrackEventCtrl.evStartMoveEventHandler Implements iGFTrackEventCtrl.evStartMove
    Public Event evStartSelection As iGFTrackEventCtrl.evStartSelectionEventHandler Implements iGFTrackEventCtrl.evStartSelection
    Public Event evStartResizeLeft As iGFTrackEventCtrl.evStartResizeLeftEventHandler Implements iGFTrackEventCtrl.evStartResizeLeft
    Public Event evStartResizeRight As iGFTrackEventCtrl.evStartResizeRightEventHandler Implements iGFTrackEventCtrl.evStartResizeRight
    Public Event evClickPlaybackCursor As iGFTrackEventCtrl.evClickPlaybackCursorEventHandler Implements iGFTrackEventCtrl.evClickPlaybackCursor
    Public Event evPaintGrid As iGFTrackEventCtrl.evPaintGridEventHandler Implements iGFTrackEventCtrl.evPaintGrid
    Public Event evStartBrush As iGFTrackEventCtrl.evStartBrushEventHandler Implements iGFTrackEventCtrl.evStartBrush
    Public Event evStartFadeIn As iGFTrackEventCtrl.evStartFadeInEventHandler Implements iGFTrackEventCtrl.evStartFadeIn
    Public Event evStartFadeOut As iGFTrackEventCtrl.evStartFadeOutEventHandler Implements iGFTrackEventCtrl.evStartFadeOut
    Public Event evRightClicked As iGFTrackEventCtrl.evRightClickedEventHandler Implements iGFTrackEventCtrl.evRightClicked
    Public Event evStartAutomationMove As iGFTrackEventCtrl.evStartAutomationMoveEventHandler Implements iGFTrackEventCtrl.evStartAutomationMove
    Public Event evAutomationPointRightClick As iGFTrackEventCtrl.evAutomationPointRightClickEventHandler Implements iGFTrackEventCtrl.evAutomationPointRightClick
    Public Event evAutomationLineRightClick As iGFTrackEventCtrl.evAutomationLineRightClickEventHandler Implements iGFTrackEventCtrl.evAutomationLineRightClick
    Public Event evGridRightClick As iGFTrackEventCtrl.evGridRightClickEventHandler Implements iGFTrackEventCtrl.evGridRightClick

    ' ************************************************************************************************
    ' GFMidiTrackEventsCtrl
    ' ************************************************************************************************
    Public Const PianoPanelWidth96DPI As Integer = 45

    ' ************************************************************************************************
    ' Tools
    ' ************************************************************************************************
    Public Shared DefaultCursor As Cursor = Cursors.Default


    ' ************************************************************************************************
    ' Search Notes list
    ' ************************************************************************************************
    ' VARIABLES
    Private Const MaxNotes As Integer = 127
    ''' <summary>
    ''' Note number drawn in the top row; each row below it is one note lower and NoteVSize pixels
    ''' tall. The scroll timer keeps it between the visible row count and MaxNotes.
    ''' </summary>
    Private StartNoteN As Integer = 70
    ''' <summary>
    ''' VB array bounds are inclusive, so these per-note arrays hold MaxNotes + 1 = 128 entries, one
    ''' for each MIDI note number 0 to 127; the constructor fills all of them.
    ''' </summary>
    Public ValidNotes(MaxNotes) As Boolean
    Public VisibleNotes(MaxNotes) As Boolean
    Public NoteCaptions(MaxNotes) As String
    ''' <summary>
    ''' Pixel height of one note row; it sets bar height, row position, the visible note range and
    ''' the piano key sizes.
    ''' </summary>
    Private NoteVSize As Integer = 8


    ' *************************************************************************************
    ' PIANO NOTE BUTTON
    ' *************************************************************************************
    Private DiatonicKeysRect(MaxNotes) As Rectangle
    Private SharpKeysRect(MaxNotes) As Rectangle
    Private NotePosition(MaxNotes) As Integer
    Private PositionToNote(MaxNotes) As Integer

    ''' <summary>
    ''' Set by Handler_MouseMove while hovering near a bar edge and read by Handler_MouseDown to
    ''' choose between resize-left, resize-right and move.
    ''' </summary>
    Private ResizeMode As ResizeModeENUM
    ''' <summary>
    ''' View copies of the notes visible after the last UpdateEvents, with rectangles in lane
    ''' coordinates; painting and hit tests read only this list.
    ''' </summary>
    Private Events As New List(Of EventClass)

    ''' <summary>
    ''' These pen widths are scaled in ScaleByDPI; ShadowPen takes the border width there, and
    ''' DrawEvents also uses that width as the shadow offset.
    ''' </summary>
    Private evBorderPen As New Pen(Color.Black)
    Private evBackBrush As SolidBrush = New SolidBrush(Color.DodgerBlue)
    ''' <summary>
    ''' Selected bars are filled with this semi-transparent white instead of evBackBrush, so the
    ''' grid painted before them shows through.
    ''' </summary>
    Private evSelectedBrush As SolidBrush = New SolidBrush(Color.FromArgb(150, Color.White))
    Private evSelectedPen As New Pen(Color.Black)
    Private ShadowPen As New Pen(Color.FromArgb(90, Color.Gray))

    ''' <summary>
    ''' Pixel-unit font for the octave captions on C keys; ScaleByDPI replaces it with a scaled
    ''' copy.
    ''' </summary>
    Private wFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)

    ' ************************************************************************************************
    ' Properties
    ' ************************************************************************************************
    Public Overrides ReadOnly Property AutomationRect As System.Drawing.Rectangle
        Get
            ' The automation area is the lane minus the piano panel, starting one pixel right of
            ' the panel edge.
            Dim R As Rectangle = Rect

            R.X += PianoPanel.Rect.Width + 1
            R.Width -= PianoPanel.Rect.Width + 0

            Return R
        End Get
    End Property
    ''' <summary>
    ''' Changes the color of the existing pen in place, so the new color shows at the next paint
    ''' without recreating the pen.
    ''' </summary>
    Public Property EventBorderColor As Color
        Get
            Return evBorderPen.Color
        End Get
        Set(ByVal value As Color)
            evBorderPen.Color = value
        End Set
    End Property

    Public Property EventBackBrush As Color
        Get
            Return evBackBrush.Color
        End Get
        Set(ByVal value As Color)
            evBackBrush.Color = value
        End Set
    End Property

    ''' <summary>
    ''' Only PianoNotes makes Handler_Paint draw the piano keys; with Text no keys are drawn by this
    ''' class.
    ''' </summary>
    Public Enum ViewModeEnum
        PianoNotes
        [Text]
    End Enum
    Private wViewMode As ViewModeEnum = ViewModeEnum.PianoNotes
    ' *************************************************************************************
    ' GETSET PROPERTY
    ' *************************************************************************************
    ' property
    Public Property ViewMode As ViewModeEnum
        Get
            Return wViewMode
        End Get
        Set(ByVal Value As ViewModeEnum)
            ' The setter only stores the value; no repaint is triggered here.
            wViewMode = Value
        End Set
    End Property
    ''' <summary>
    ''' When editing is turned off every note is deselected in both the model and the view list, so
    ''' no stale selection remains; the lane is redrawn whether editing was turned on or off.
    ''' </summary>
    Protected Overrides Sub EventsEditable_Changed()
        Dim ChildControls As List(Of GFControlClass) = GetChildControls()
        If wEventsEditable = False Then
            For Each ev As MidiEvent In MidiEventsObj.MidiEvents
                ev.Selected = False
            Next
            For Each ev As EventClass In Events
                ev.Selected = False
            Next
        End If
        Redraw()
    End Sub

    ''' <summary>
    ''' The base class receives the engine's MIDI clock; the scroll timer is prepared disabled with
    ''' a 100 ms repeat and is only enabled while a scroll button is held.
    ''' </summary>
    Public Sub New(ByVal Project As Project.ProjectClass)
        MyBase.New(Project.AudioEngineOBJ.MidiClock, Project)

        TimerMouseDown.Enabled = False
        TimerMouseDown.Interval = 100

        For a = 0 To MaxNotes
            ValidNotes(a) = True
            VisibleNotes(a) = True
            ' The note number is converted to its decimal text, so note 60 gets the caption "60".
            NoteCaptions(a) = a
        Next
    End Sub

    ''' <summary>
    ''' Lays out the piano panel over the full lane height at the left edge, places both scroll
    ''' buttons at its top and then moves the down button to the bottom. Base Created runs last,
    ''' after the panel and its buttons have been added.
    ''' </summary>
    Protected Overrides Sub Created()
        With PianoPanel
            ' 45 here equals PianoPanelWidth96DPI; the width is later scaled in ScaleByDPI.
            .Rect.Width = 45
            .Rect.Height = Rect.Height
            .Rect.X = 0
            .Rect.Y = 0
        End With
        PianoPanel.ShowBorder = True
        PianoPanel.BackBrush = Brushes.Transparent
        Dim RBtn As New Rectangle(1, 0, 45, 14)
        BtnScrollUp.Rect = RBtn
        BtnScrollUp.Text = "..."
        BtnScrollDown.Rect = RBtn
        BtnScrollDown.Text = "..."
        AddControl(PianoPanel, False)
        PianoPanel.ManageDPI = True

        PianoPanel.AddControl(BtnScrollUp, False)
        PianoPanel.AddControl(BtnScrollDown, False)

        BtnScrollUp.SetRectangleLeft(Rect.X + 1)
        BtnScrollUp.SetRectangleTop(Rect.Y)
        ' Shifts the down button by Rect.Height - 14 so its bottom meets the lane bottom; in a
        ' 200-pixel lane it sits at Y 186.
        BtnScrollDown.OffsetRectangle(0, Rect.Height - RBtn.Height)
        BtnScrollDown.SetRectangleLeft(Rect.X + 1)

        MyBase.Created()
    End Sub

    ' CLEAR SELECTION
    Public Overrides Sub ClearSelection()
        ' Automation point selection is cleared too, so the caller gets an empty selection across
        ' both editors.
        Me.AutomationEditor.ClearSelectedPoints()
        For Each ItemEV As EventClass In Events
            If ItemEV.Selected Then
                ItemEV.Selected = False
            End If
        Next
        ' The model's notes are cleared too, also those outside the current view list.
        For Each ev As MidiEvent In MidiEventsObj.MidiEvents
            ev.Selected = False
        Next
    End Sub

    Protected Overrides Sub ModeChanged()
    End Sub


    ' CW
    Public Overrides Sub Handler_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If wMode = TrackEditorModeENUM.Standard Then
            FindContainer.Cursor = GFMidiTrackEventsCtrl.DefaultCursor
        Else
            FindContainer.Cursor = Cursors.IBeam
        End If
    End Sub

    ' Select Events
    Public Overrides Sub SelectEvents(ByVal wRect As Rectangle, ByVal ShiftMode As System.ConsoleModifiers, ByVal AbsoulteRectPosition As Boolean)
        If AbsoulteRectPosition = False Then
            wRect.Offset(-PianoPanel.Rect.Right, 0)
        End If

        ' ShiftMode 0 means no modifier, which replaces the old selection instead of adding to it.
        If ShiftMode = 0 Then ClearSelection()

        If Me.wAutomationEditable Then
            Me.AutomationEditor.SelectEvents(wRect, ShiftMode)
        End If


        ' Note rectangles are relative to the view start and to the lane top (see UpdateEvents).
        Dim NotesRect As Rectangle = wRect
        ' Example: ViewBeatPos 8 and PixelsPerBeat 20 shift the rectangle 160 pixels left, and it
        ' is also moved up by the lane top.
        NotesRect.Offset(CInt(-ViewBeatPos * PixelsPerBeat), -Rect.Top)
        For Each EV As EventClass In Events
            If NotesRect.IntersectsWith(EV.Rect) Then
                ' Control toggles each hit note; Shift and no modifier both select it. The new
                ' state is copied to the model note with the same ID.
                If ShiftMode = ConsoleModifiers.Control Then
                    EV.Selected = Not EV.Selected
                ElseIf ShiftMode = ConsoleModifiers.Shift Then
                    EV.Selected = True
                Else
                    EV.Selected = True
                End If
                MidiEvent(EV.ID).Selected = EV.Selected
            End If
        Next
        Redraw()

    End Sub
    ''' <summary>
    ''' Linear search of the model by ID, returning Nothing when no note has that ID; callers here
    ''' use the result without a check, so the ID must belong to a note still in the model.
    ''' </summary>
    Private ReadOnly Property MidiEvent(ByVal ID As Long) As MidiEvent
        Get
            For Each Ev As MidiEvent In MidiEventsObj.MidiEvents
                If Ev.ID = ID Then
                    Return Ev
                End If
            Next
            Return Nothing
        End Get
    End Property
    ' UPDATE EVENTS
    Public Overrides Sub UpdateEvents()
        ' The beat window is widened by MaxEventLength on both sides so long notes that start
        ' before the view still overlap it, plus one beat at the right. Example: ViewBeatPos 16,
        ' 400 pixels of note area, 20 pixels per beat and MaxEventLength 4 give RightBeat 41 and
        ' LeftBeat 12.
        Dim RightBeat As Integer = ViewBeatPos + ((Rect.Width - PianoPanel.Rect.Width) / PixelsPerBeat) + 1 + MidiEventsObj.MaxEventLength
        Dim LeftBeat As Double = ViewBeatPos - MidiEventsObj.MaxEventLength

        ' While dragging, the window grows toward where the notes came from: a positive move
        ' lowers LeftBeat and a negative move raises RightBeat, so notes dragged into view from
        ' outside are still built.
        If MoveHorizonal_AddBeats <> 0 Then
            If MoveHorizonal_AddBeats > 0 Then
                LeftBeat -= MoveHorizonal_AddBeats
            Else
                RightBeat -= MoveHorizonal_AddBeats
            End If
        End If
        If ResizeRight_AddBeats <> 0 Then
            ' The condition holds only when ResizeRight_AddBeats is positive, and then LeftBeat
            ' moves left by that amount.
            If LeftBeat - ResizeRight_AddBeats < LeftBeat Then LeftBeat -= ResizeRight_AddBeats
        End If
        If ResizeLeft_AddBeats <> 0 Then
            ' Likewise this holds only for a negative ResizeLeft_AddBeats, which raises RightBeat.
            If RightBeat - ResizeLeft_AddBeats > RightBeat Then RightBeat -= ResizeLeft_AddBeats
        End If
        ' Index of the first model event at or after LeftBeat; the model list must be sorted by
        ' BeatN for this search.
        Dim StartIndex As Integer = Util_FindEventIndex(LeftBeat)

        ' The list is cleared before the empty check, so an empty result also removes stale bars.
        Events.Clear()

        If StartIndex = -1 Then Exit Sub

        ' Steps back one index when the event just before the found one already starts at or after
        ' the view start.
        If StartIndex > 0 AndAlso MidiEventsObj.MidiEvents(StartIndex - 1).BeatN >= ViewBeatPos Then StartIndex -= 1

        Dim I As Integer = StartIndex
        ' Lowest note row in view; a 200-pixel lane with 8-pixel rows shows 25 rows, so StartNoteN
        ' 70 gives MinNote 45.
        Dim MinNote As Integer = StartNoteN - (Rect.Height / NoteVSize)
        Dim E As MidiEvent
        Dim AddEvents As Boolean
        ' Do ... Loop While runs the body once at StartIndex before testing, then walks forward
        ' until the next event starts at or past RightBeat.
        Do
            AddEvents = False
            E = MidiEventsObj.MidiEvents(I)

            If E.IsNoteOnEvent Then
                ' For a note-on message the second data byte is the key number, as in the MIDI
                ' standard.
                Dim Note = E.Data(1)
                If Note <= StartNoteN And Note >= MinNote Then

                    ' Makes one bar normally, or two for a selected note in copy mode: first the
                    ' shifted preview, then on the second pass an unselected bar at the original
                    ' position.
                    Do
                        Dim EV As EventClass
                        EV = New EventClass
                        EV.BeatN = E.BeatN
                        EV.ID = E.ID
                        EV.NoteN = Note
                        EV.Length = E.Length
                        EV.Selected = E.Selected

                        ' Drag offsets apply only to selected notes on the first pass, giving a
                        ' live preview; the model note keeps its own values.
                        If EV.Selected Then
                            If AddEvents = False Then

                                EV.BeatN += MoveHorizonal_AddBeats
                                If EV.BeatN < 0 Then EV.BeatN = 0


                                EV.Length += ResizeRight_AddBeats
                                ' 0.03 beats is the shortest length a preview bar can take.
                                If EV.Length < 0.03 Then EV.Length = 0.03

                                ' Left resize moves the start and shortens by the same amount,
                                ' keeping the end fixed. With BeatN 4 and Length 2, an offset of
                                ' -5 gives start -1, clamped to 0 with length 6; an offset of +2.5
                                ' gives length -0.5, so the bar becomes start 5.97, length 0.03.
                                EV.BeatN += ResizeLeft_AddBeats
                                EV.Length -= ResizeLeft_AddBeats
                                If EV.BeatN < 0 Then
                                    EV.BeatN = 0
                                    EV.Length = E.BeatN + E.Length
                                ElseIf EV.Length < 0.03 Then
                                    EV.BeatN = (E.BeatN + E.Length) - 0.03
                                    EV.Length = 0.03
                                End If
                            Else
                                ' Second pass in copy mode: the bar stays at the model position
                                ' and unselected, which also ends the inner loop below.
                                EV.Selected = False
                            End If
                        End If


                        ' A bar is kept only if it starts before RightBeat and ends after the view
                        ' start. X and Y are relative to the view start and the top row; widths
                        ' below one pixel are raised to one so very short notes stay visible and
                        ' can be hit.
                        If EV.BeatN < RightBeat And EV.BeatN + EV.Length > ViewBeatPos Then
                            EV.Rect.Height = NoteVSize
                            EV.Rect.X = (EV.BeatN - ViewBeatPos) * PixelsPerBeat
                            EV.Rect.Width = EV.Length * PixelsPerBeat
                            If EV.Rect.Width < 1 Then EV.Rect.Width = 1

                            ' Example: with StartNoteN 70 and 8-pixel rows, note 68 sits at Y 16.
                            EV.Rect.Y = (StartNoteN - Note) * NoteVSize

                            Events.Add(EV)
                        End If


                        If Move_CopyMode AndAlso EV.Selected Then
                            AddEvents = True
                        Else
                            Exit Do
                        End If
                    Loop

                End If
            End If
            I += 1
        Loop While I < MidiEventsObj.MidiEvents.Count AndAlso MidiEventsObj.MidiEvents(I).BeatN < RightBeat
    End Sub

    ' ************************************************************************************************
    ' SEARCH
    ' ************************************************************************************************   
    Private Function Util_FindEventIndex(ByVal BeatN As Double) As Integer
        Return pvFindEvent(BeatN, 0, MidiEventsObj.MidiEvents.Count \ 2, MidiEventsObj.MidiEvents.Count - 1)
    End Function
    ' helper FindEvent
    Private Function pvFindEvent(ByVal BeatN As Double, ByVal index1 As Integer, ByVal index2 As Integer, ByVal endI As Integer) As Integer
        Dim wList As List(Of MidiEvent) = MidiEventsObj.MidiEvents
        If endI - index1 < 100 Then
            For a As Integer = index1 To endI
                If wList.Item(a).BeatN >= BeatN Then
                    Return a
                End If
            Next
            Return -1
        End If
        If wList.Item(index2 - 1).BeatN >= BeatN Then
            Return pvFindEvent(BeatN, index1, (index2 - index1) \ 2 + index1, index2)
        Else
            Return pvFindEvent(BeatN, index2, (endI - index2) \ 2 + index2, endI)
        End If
    End Function

    ' ************************************************************************************************
    ' HANDLER MOUSE
    ' ************************************************************************************************
    ' mouseup
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            Exit Sub
        End If
        If wMode = TrackEditorModeENUM.Standard Then
            Dim X As Integer = e.X - PianoPanel.Rect.Right
            Dim Y As Integer = e.Y - Rect.Top

            For Each EV As EventClass In Events
                If EV.Rect.Contains2(X, Y) And wEventsEditable Then
                    Dim IsSelected As Boolean = False
                    If Util.IsShiftKeyPressed() Then
                        EV.Selected = True
                    ElseIf Util.IsCtrlKeyPressed() Then
                        EV.Selected = Not EV.Selected
                    Else
                        If EV.Selected Then IsSelected = True
                        ' Raised before Selected is set, so a handler that clears the selection
                        ' does not undo the clicked note.
                        RaiseEvent evClearSelection()
                        EV.Selected = True
                    End If
                    MidiEvent(EV.ID).Selected = EV.Selected
                    RaiseEvent evSelectionChanged(Me, Nothing)

                    ' A plain click on a note that was already selected moves the playback cursor
                    ' instead of only repainting the note area.
                    If IsSelected Then
                        RaiseEvent evClickPlaybackCursor(Me, e.X)
                    Else
                        RedrawEventsPanel()
                    End If
                    Exit For
                End If
            Next

            ' Reached after every Standard-mode release that is not a middle click, whether or not
            ' a note was hit.
            RaiseEvent evClickPlaybackCursor(Me, e.X)
        End If
    End Sub
    ' MOUSE LEAVE
    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' A drag that leaves the control with the left button down keeps its resize mode;
        ' otherwise the mode resets, and the cursor is restored in either case.
        If Util.IsLButtonPressed = False Then
            If wMode = TrackEditorModeENUM.Standard Then ResizeMode = ResizeModeENUM.None
        End If
        FindContainer.Cursor = GFMidiTrackEventsCtrl.DefaultCursor
    End Sub
    ' MOUSE MOVE
    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim X As Integer = e.X - PianoPanel.Rect.Right
        Dim Y As Integer = e.Y - Rect.Top
        ' Edge detection runs only with no button pressed, so the mode chosen while hovering is
        ' fixed by the time MouseDown reads it.
        If e.Button = Windows.Forms.MouseButtons.None Then
            If wMode = TrackEditorModeENUM.Standard And wEventsEditable Then
                For Each EV As EventClass In Events
                    ' Bars no wider than twice the tolerance are skipped, so hovering them leaves
                    ' ResizeMode None and a press becomes a move. With a tolerance of 4 and a bar
                    ' at X 100, width 40, X below 104 is the left edge and X above 136 the right
                    ' edge.
                    If EV.Rect.Width > ResizeEventTolerancePixels * 2 Then
                        If EV.Rect.Contains2(X, Y) Then
                            If X < EV.Rect.X + ResizeEventTolerancePixels Then
                                ResizeMode = ResizeModeENUM.Left
                                FindContainer.Cursor = Cursors.SizeWE
                            ElseIf X > EV.Rect.Right - ResizeEventTolerancePixels Then
                                ResizeMode = ResizeModeENUM.Right
                                FindContainer.Cursor = Cursors.SizeWE
                            Else
                                ResizeMode = ResizeModeENUM.None
                                FindContainer.Cursor = Cursors.Default
                            End If
                            Exit Sub
                        End If
                    End If
                Next
                ResizeMode = ResizeModeENUM.None
                FindContainer.Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' The automation editor gets the first chance at a press or release, and its result is
    ''' returned to the caller.
    ''' </summary>
    Public Overrides Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return AutomationEditor.Handler_MouseDown(sender, e)
    End Function
    Public Overrides Function Preview_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Return AutomationEditor.Handler_MouseUp(sender, e)
    End Function
    ' Mouse Down
    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            Exit Sub
        End If
        Dim X As Integer = e.X - PianoPanel.Rect.Right
        Dim Y As Integer = e.Y - Rect.Top
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If wMode = TrackEditorModeENUM.Standard Then
                For Each EV As EventClass In Events
                    If EV.Rect.Contains2(X, Y) And wEventsEditable Then
                        Select Case ResizeMode
                            Case ResizeModeENUM.Left
                                RaiseEvent evStartResizeLeft(Me, EV.ID, e.X, e.Y)
                            Case ResizeModeENUM.Right
                                RaiseEvent evStartResizeRight(Me, EV.ID, e.X, e.Y)
                            Case ResizeModeENUM.None
                                RaiseEvent evStartMove(Me, EV.ID, e.X, e.Y)
                        End Select
                        Exit Sub
                    End If
                Next
                Dim Container As BriteRel.GFControlContainer = FindContainer()
                ' Selection starts from the container's own recorded mouse position rather than
                ' from e.X and e.Y.
                RaiseEvent evStartSelection(Container.MouseEventX, Container.MouseEventY)
            Else
                If X > 0 Then
                    RaiseEvent evStartBrush(Me, e.X, e.Y)
                End If
            End If
        End If
    End Sub

    ' ************************************************************************************************
    ' HANDLER PAINT
    ' ************************************************************************************************
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        ' Paints in layers: non-editable automation at the bottom, then the brush area, piano
        ' keys, the grid through evPaintGrid, the note bars and finally the lane border.
        Dim G As Drawing.Graphics = e.Graphics

        ' The clip is one pixel larger than Rect so the right and bottom lines that DrawRectangle
        ' draws for Rect fall inside it.
        G.SetClip(New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1))

        ' Non-editable automation is painted here below the notes; editable automation is painted
        ' in Handler_PaintForeground above them.
        If AutomationVisible And AutomationEditable = False Then
            AutomationEditor.Handler_Paint(Me, e)
        End If

        Dim G2 As Drawing.Graphics = e.Graphics

        ' ************************************************************************************************
        ' BRUSH AREA
        ' ************************************************************************************************
        If Me.Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            ' Example: StartBeatN 2, EndBeatN 6, ViewBeatPos 4, 20 pixels per beat and a 45-pixel
            ' panel give x1 5 and x2 125; the left end is then clamped to the panel edge, leaving
            ' X 45 and width 80 relative to Rect.X.
            If BrushArea.StartBeatN <> BrushArea.EndBeatN Then
                Dim LeftPanelWidth As Integer = DPI.ScaleX(PianoPanelWidth96DPI)
                Dim x1, x2 As Integer

                x1 = (BrushArea.StartBeatN - ViewBeatPos) * PixelsPerBeat + LeftPanelWidth
                x2 = (BrushArea.EndBeatN - ViewBeatPos) * PixelsPerBeat + LeftPanelWidth
                If x1 < Rect.Width Then
                    Dim R As Rectangle = Rect
                    R.X += x1
                    R.Width = x2 - x1

                    If R.X < Rect.X + LeftPanelWidth Then
                        Dim cc As Integer = R.Right
                        R.X = Rect.X + LeftPanelWidth
                        R.Width = cc - R.X
                    End If

                    e.Graphics.FillRectangle(ColorSettings.TrackViewBrushBackground, R)
                    e.Graphics.DrawLine(Pens.DimGray, R.X, R.Y, R.X, R.Bottom)
                    e.Graphics.DrawLine(Pens.DimGray, R.Right, R.Y, R.Right, R.Bottom)
                End If
            End If
        End If
        ' ************************************************************************************************
        ' VIRTUAL RESOLUTION
        ' ************************************************************************************************
        If e.ClipRectangle.IntersectsWith(PianoPanel.Rect) Then
            If ViewMode = GFMidiTrackEventsCtrl.ViewModeEnum.PianoNotes Then
                GeneratePianoRects()
                DrawPianoPanel(e)
            End If
        End If
        ' ************************************************************************************************
        ' PAINT GRID
        ' ************************************************************************************************
        RaiseEvent evPaintGrid(Me, e)


        ' ************************************************************************************************
        ' PAINT EVENTS
        ' ************************************************************************************************
        DrawEvents(e)
        ' DrawEvents leaves a translated transform and a clip that excludes the panel, so both are
        ' reset before the border is drawn.
        G2.ResetTransform()
        G2.SetClip(New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1))
        G2.DrawRectangle(Pens.Gray, Rect)


    End Function
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As PaintEventArgs)
        If AutomationVisible And AutomationEditable = True Then
            e.Graphics.SetClip(New Rectangle(Rect.X, Rect.Y, Rect.Width + 1, Rect.Height + 1))
            AutomationEditor.Handler_Paint(Me, e)
        End If
    End Sub

    ' ************************************************************************************************
    ' PIANO PANEL DRAW
    ' ************************************************************************************************
    Private Sub DrawPianoPanel(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Key rectangles are relative to the control, so the graphics are translated to Rect's
        ' corner. Diatonic keys are drawn first and the sharps over them.
        Dim G As Drawing.Graphics = e.Graphics
        G.SetClip(Rect)
        G.TranslateTransform(Rect.X, Rect.Y)

        Dim SF As New StringFormat
        SF.Alignment = StringAlignment.Far
        SF.LineAlignment = StringAlignment.Center

        For a = 0 To MaxNotes
            ' A nonzero Width means GeneratePianoRects built this key in the current pass.
            If DiatonicKeysRect(a).Width Then
                G.DrawRectangle(Pens.Black, DiatonicKeysRect(a))
                If a Mod 12 = 0 Then
                    ' Each C key carries its octave number, so note 60 reads C4 and note 0 reads
                    ' C-1.
                    Dim NoteText As String = "C" & (a \ 12) - 1
                    G.DrawString(NoteText, wFont, Brushes.Black, DiatonicKeysRect(a), SF)
                End If
            End If
        Next

        For a = 0 To MaxNotes
            If SharpKeysRect(a).Width Then
                G.FillRectangle(Brushes.DimGray, SharpKeysRect(a))
                G.DrawRectangle(Pens.Black, SharpKeysRect(a))
            End If
        Next
        SF.Dispose()

        ' The scroll buttons use container coordinates, so the translation is removed before
        ' filling them.
        G.ResetTransform()
        G.FillRectangle(Brushes.LightGray, BtnScrollUp.Rect)
        G.FillRectangle(Brushes.LightGray, BtnScrollDown.Rect)
    End Sub

    ' ************************************************************************************************
    ' DRAW EVENTS
    ' ************************************************************************************************
    Private Sub DrawEvents(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim G As Drawing.Graphics = e.Graphics

        G.ResetTransform()
        ' Clip and origin move to the lane area right of the piano panel, so bar rectangles are
        ' drawn as stored.
        G.SetClip(New Rectangle(PianoPanel.Rect.Right, Rect.Top, Rect.Width - PianoPanel.Rect.Width, Rect.Height))
        G.TranslateTransform(PianoPanel.Rect.Right, Rect.Top)

        Dim TranslateS As Integer = ShadowPen.Width

        G.SmoothingMode = SmoothingMode.AntiAlias

        For Each EV As EventClass In Events
            Dim R As Drawing.Rectangle = EV.Rect
            ' The shadow outline is offset down and right by the pen width and drawn first, so the
            ' bar covers most of it.
            R.Offset(TranslateS, TranslateS)
            G.DrawRectangle(ShadowPen, R)


            If EV.Selected Then
                G.FillRectangle(evSelectedBrush, EV.Rect)
                G.DrawRectangle(evSelectedPen, EV.Rect)
            Else
                G.FillRectangle(evBackBrush, EV.Rect)
                G.DrawRectangle(evBorderPen, EV.Rect)
            End If

        Next

        G.SmoothingMode = SmoothingMode.Default
    End Sub

    ''' <summary>
    ''' Walks the rows from the top, with note StartNoteN in row 0 and one note lower per row, until
    ''' the rows or the notes run out. Sharps get a half-width, one-row key; C, D, F, G and A get
    ''' two rows starting half a row above their own; E and B start on their own row with 1.5 rows,
    ''' and the key above them is shortened by half a row so the two meet.
    ''' </summary>
    Private Sub GeneratePianoRects()
        Array.Clear(SharpKeysRect, 0, MaxNotes + 1)
        Array.Clear(DiatonicKeysRect, 0, MaxNotes + 1)
        Dim LocalStartNote As Integer = StartNoteN
        Dim MinI As Double = 0

        Dim wNN As Integer, wX As Integer, wY As Integer
        ' The inclusive upper bound adds one partial row at the bottom.
        For a As Double = MinI To Rect.Height / NoteVSize
            If LocalStartNote < 0 Then Exit For
            wNN = LocalStartNote Mod 12
            Select Case wNN
                Case 0, 2, 4, 5, 7, 9, 11 ' diatonic
                    If wNN = 11 Or wNN = 4 Then
                        If a < MaxNotes Then
                            ' Example with 8-pixel rows: F in row 3 spans Y 20 to 36; when E is
                            ' reached in row 4 the F key is cut to end at 32, and E spans Y 32 to
                            ' 44.
                            DiatonicKeysRect(LocalStartNote + 1).Height -= NoteVSize / 2
                        End If
                        wX = LocalStartNote
                        DiatonicKeysRect(wX).Width = PianoPanel.Rect.Width
                        DiatonicKeysRect(wX).Height = NoteVSize * 1.5
                        DiatonicKeysRect(wX).Y = a * NoteVSize
                    Else
                        wY = LocalStartNote
                        DiatonicKeysRect(wY).Width = PianoPanel.Rect.Width
                        DiatonicKeysRect(wY).Height = NoteVSize * 2
                        DiatonicKeysRect(wY).Y = a * NoteVSize - (NoteVSize / 2)
                    End If
                Case Else ' sharp
                    Dim IndexX As Integer = LocalStartNote
                    SharpKeysRect(IndexX).Width = PianoPanel.Rect.Width / 2
                    SharpKeysRect(IndexX).Height = NoteVSize
                    SharpKeysRect(IndexX).Y = a * NoteVSize
            End Select
            LocalStartNote -= 1
        Next
    End Sub

    ' ************************************************************************************************
    ' CHECK RESIZE CONTROL
    ' ************************************************************************************************
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' Scales the caption font, the piano panel width and the pen widths by the DPI factor; the
        ' shadow pen copies the scaled border width.
        Dim name As String = wFont.FontFamily.Name.ToString
        wFont = New Font(name, DPI.ScaleY(wFont.Size), wFont.Style, GraphicsUnit.Pixel)
        PianoPanel.Rect.Width = DPI.ScaleX(PianoPanel.Rect.Width)
        evBorderPen.Width = DPI.ScaleY(evBorderPen.Width)
        evSelectedPen.Width = DPI.ScaleY(evSelectedPen.Width)
        ShadowPen.Width = evBorderPen.Width
    End Sub

    Public Overrides Sub Resize()

        ' Keeps the piano panel at full lane height and the down button pinned to the lane bottom.
        PianoPanel.Rect.Height = Rect.Height


        BtnScrollDown.SetRectangleTop(Rect.Bottom - BtnScrollDown.Rect.Height)

    End Sub
    ''' <summary>
    ''' 0 scrolls toward higher notes, 1 toward lower notes.
    ''' </summary>
    Private TimerMode As Integer
    Private WithEvents TimerMouseDown As New Timer

    ' ************************************************************************************************
    ' CHECK RESIZE CONTROL
    ' ************************************************************************************************
    Private WithEvents BtnScrollUp As New GFButton
    Private WithEvents BtnScrollDown As New GFButton
    Private WithEvents PianoPanel As New GFPanel

    ''' <summary>
    ''' Both scroll buttons share this handler; the sender picks the direction, and the timer
    ''' repeats the step every 100 ms until MouseUp disables it.
    ''' </summary>
    Private Sub BtnScrollUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnScrollDown.MouseDown, BtnScrollUp.MouseDown
        If sender Is BtnScrollUp Then
            TimerMode = 0
        Else
            TimerMode = 1
        End If
        TimerMouseDown.Enabled = True
    End Sub

    Private Sub BtnScrollUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnScrollDown.MouseUp, BtnScrollUp.MouseUp
        TimerMouseDown.Enabled = False
    End Sub

    Private Sub TimerMouseDown_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerMouseDown.Tick
        ' Scrolling up raises the top note to at most 127; scrolling down stops once the top note
        ' equals the visible row count, 25 in a 200-pixel lane, so the bottom row stays at or
        ' above note 0. The note list is rebuilt for the new range before the redraw.
        If TimerMode = 0 Then
            StartNoteN += 1
            If StartNoteN > MaxNotes Then StartNoteN = MaxNotes
            UpdateEvents()
        Else
            StartNoteN -= 1
            Dim MinN As Integer = Rect.Height / NoteVSize
            If StartNoteN < MinN Then StartNoteN = MinN
            UpdateEvents()
        End If
        Redraw()
    End Sub


    ' METHODS


    ' REDRAW EVENTS
    Public Sub RedrawEventsPanel()
        ' Invalidates only the note area right of the piano panel, so the keys are not repainted.
        Dim C As GFControlContainer = FindContainer()

        Dim R As Rectangle = Rect
        R.Width -= PianoPanel.Rect.Width
        R.X += PianoPanel.Rect.Width + 1

        C.Invalidate(R)
    End Sub


    ' *************************************************************************************************
    ' CLASS EVENT
    ' *************************************************************************************************
    Private Class EventClass
        Public Rect As Rectangle
        Public ID As Long
        Public NoteN As Integer
        Public Length As Double
        Public BeatN As Double

        Public Selected As Boolean
    End Class

    Public Overrides Function SelectEvent(ByVal EventID As Long, ByVal Selected As Boolean) As Boolean
    End Function

    Public Overrides Sub AutomationEditor_ClearSelection()
        RaiseEvent evClearSelection()
    End Sub

    Public Overrides Sub AutomationEditor_PointRightClick(ByVal AutomationID As Long, ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        ' Point right-clicks are passed on without the mouse position.
        RaiseEvent evAutomationPointRightClick(Me, AutomationID, PointID)
    End Sub

    Public Overrides Sub AutomationEditor_StartMove(ByVal PointID As Long, ByVal X As Integer, ByVal Y As Integer)
        RaiseEvent evStartAutomationMove(Me, PointID, X, Y)
    End Sub

    Public Overrides Sub AutomationEditor_LineRightClick(ByVal AutomationID As Long, ByVal X As Integer, ByVal Y As Integer)
        ' The position is made relative to the control's corner before it is passed on.
        RaiseEvent evAutomationLineRightClick(Me, AutomationID, X - Rect.X, Y - Rect.Y)
    End Sub


    ''' <summary>
    ''' Note borders in container coordinates: note rectangles start right of the piano panel.
    ''' </summary>
    Public Overrides Function GetEventsBordersList() As System.Collections.Generic.List(Of GFTrackEventsCtrlParentClass.EventXClass)
        ' Only notes in the last-built Events list appear, with two entries each: the left border,
        ' then the right border.
        Dim w As New List(Of EventXClass)
        For Each EV As EventClass In Events
            w.Add(New EventXClass(EV.Rect.Left + PianoPanel.Rect.Right, EV.ID, EventXClass.BorderEnum.Left))
            w.Add(New EventXClass(EV.Rect.Right + PianoPanel.Rect.Right, EV.ID, EventXClass.BorderEnum.Right))
        Next
        Return w
    End Function

    Public Overrides Function GetEventXPos(ByVal EventID As Long) As Integer
        ' Returns the container X of the bar's left edge when the note is in the current view
        ' list, and GetEventXPos_NullResult otherwise.
        For Each EV As EventClass In Events
            If EV.ID = EventID Then Return EV.Rect.Left + PianoPanel.Rect.Right
        Next
        Return GetEventXPos_NullResult
    End Function
End Class
