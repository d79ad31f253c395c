''' <summary>
''' Holds the state and contract shared by a track's audio and MIDI event editors: view position and
''' scale, per-edit beat offsets, the source event data and an embedded automation editor. Each
''' property setter stores its value and then calls an overridable or MustOverride hook
''' (EventsColorChanged, ModeChanged, EventsEditable_Changed, AutomationEditable_Changed), so
''' derived controls react to every assignment, even a repeated one. The automation editor's events
''' are caught here and passed to MustOverride methods, leaving painting, selection and event layout
''' to derived controls, while Redraw invalidates this control's area on its container.
''' </summary>
Public MustInherit Class GFTrackEventsCtrlParentClass
    Inherits BriteRel.GFControlClass
    ' Track edit - parent class for Audio/Midi events controls
    Enum TrackEditorModeENUM
        Standard
        Brush
    End Enum

    Enum TrackEditorSubModeENUM
        Standard
        AutomationEditor
    End Enum

    ''' <summary>
    ''' Horizontal pixel position of one edge of an event, tagged with the event's ID and which edge
    ''' it is; GetEventsBordersList returns a list of these. The empty constructor leaves X and ID
    ''' at 0 and Border at Left.
    ''' </summary>
    Public Class EventXClass
        Public X As Integer
        Public ID As Long
        Public Border As BorderEnum
        Enum BorderEnum
            Left
            Right
        End Enum

        Public Sub New(X As Integer, ID As Long, Border As BorderEnum)
            Me.X = X
            Me.ID = ID
            Me.Border = Border
        End Sub

        Public Sub New()

        End Sub
    End Class

    Private wSrcEvents As Object ' Pointer to original midi/audio event data (to retrieve all usefull information)

    Public Automation As List(Of AudioEngine.AutomationClass)
    ''' <summary>
    ''' Field initializers run before the constructor body, so the editor is created while Project
    ''' and Clock are still Nothing.
    ''' </summary>
    Public WithEvents AutomationEditor As New GFAutomationEditor(Me)
    Protected wAutomationEditable As Boolean = True
    Protected wEventsEditable As Boolean = True

    Protected AudioEventsObj As AudioEngine.AudioEventsData
    Protected MidiEventsObj As AudioEngine.MidiEventsData

    Public ViewBeatPos As Double
    ''' <summary>
    ''' Horizontal scale of the view, 16 pixels per beat until changed.
    ''' </summary>
    Public PixelsPerBeat As Double = 16
    Public Clock As AudioEngine.MidiClock
    Public Project As Project.ProjectClass
    Public MoveHorizonal_AddBeats As Double
    Public ResizeLeft_AddBeats As Double
    Public ResizeRight_AddBeats As Double
    Public Move_CopyMode As Boolean
    Public Highlight_Selected As Boolean
    Public FadeIn_AddBeats As Double
    Public FadeOut_AddBeats As Double

    Protected wEventsColor As Color
    Public SourceChannelID As Long

    Public Property EventsColor As Color ' Set default events color
        Get
            Return wEventsColor
        End Get
        Set(value As Color)
            ' An alpha below &H14 (20) is made fully opaque with the RGB kept: a red with alpha 0
            ' becomes opaque red, while alpha 20 is left as it is.
            If value.A < &H14 Then value = Color.FromArgb(255, value)
            wEventsColor = value
            EventsColorChanged()
        End Set
    End Property

    Public Overridable Sub EventsColorChanged()

    End Sub

    Public Overridable Sub UpdateRecordingEvents()

    End Sub

    Public Overridable Sub RemoveRecordingEvents()

    End Sub

    ''' <summary>
    ''' Keeps no state of its own; visibility is read from and written to the automation editor.
    ''' </summary>
    Public Property AutomationVisible As Boolean
        Get
            Return AutomationEditor.Visible
        End Get
        Set(value As Boolean)
            AutomationEditor.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the whole control rectangle; derived controls may override it with a smaller
    ''' area.
    ''' </summary>
    Public Overridable ReadOnly Property AutomationRect As Rectangle
        Get
            Return Rect
        End Get
    End Property

    ''' <summary>
    ''' The setter calls ModeChanged on every assignment, even when the value is unchanged.
    ''' </summary>
    Public Property Mode As TrackEditorModeENUM
        Get
            Return wMode
        End Get
        Set(value As TrackEditorModeENUM)
            wMode = value
            ModeChanged()
        End Set
    End Property
    Protected wMode As TrackEditorModeENUM
    Protected wSubMode As TrackEditorSubModeENUM

    Public Property EventsEditable As Boolean
        Get
            Return wEventsEditable
        End Get
        Set(value As Boolean)
            wEventsEditable = value
            EventsEditable_Changed()
        End Set
    End Property

    Protected Overridable Sub EventsEditable_Changed()

    End Sub

    Public Property AutomationEditable As Boolean
        Get
            Return wAutomationEditable
        End Get
        Set(value As Boolean)
            wAutomationEditable = value
            AutomationEditable_Changed()
        End Set
    End Property

    Protected Overridable Sub AutomationEditable_Changed()

    End Sub

    Public BrushArea As Project.Defs.BrushAreaStruct

    Public Overrides Sub Handler_Click(sender As Object, X As Integer, Y As Integer, Button As System.Windows.Forms.KeyEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    ''' <summary>
    ''' Clears any clip region left on the Graphics object, then reports True.
    ''' </summary>
    Public Overrides Function Handler_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) As Boolean
        e.Graphics.ResetClip()
        Return True
    End Function

    Protected Overrides Sub ScaleByDPI(Optional KeepPosition As Boolean = False)

    End Sub

    Public Property SourceEvents As Object
        Get
            Return wSrcEvents
        End Get
        Set(value As Object)
            ' Only AudioEventsData or MidiEventsData is accepted; anything else, including Nothing
            ' (TypeOf on Nothing tests False), throws before wSrcEvents changes.
            If TypeOf value Is AudioEngine.AudioEventsData Then
                AudioEventsObj = value
            ElseIf TypeOf value Is AudioEngine.MidiEventsData Then
                MidiEventsObj = value
            Else
                Throw New Exception("SourceEvents::Set - Invalid object")
            End If
            wSrcEvents = value
        End Set
    End Property

    Public Sub New(Clock As AudioEngine.MidiClock, Project As Project.ProjectClass)
        Me.Project = Project
        Me.Clock = Clock
    End Sub

    Public Overrides Sub Redraw()
        ' The invalidated area is one pixel taller than Rect because DrawRectangle paints its
        ' bottom edge at Rect.Bottom, just outside the rectangle; for Y 10 and height 40, rows 10
        ' through 50 are repainted.
        Dim Cnt As BriteRel.GFControlContainer = FindContainer()
        Dim ClearRect As System.Drawing.Rectangle = Rect
        ClearRect.Size = New Drawing.Size(ClearRect.Width, ClearRect.Height + 1)
        Cnt.Invalidate(ClearRect)
    End Sub

    ''' <summary>
    ''' These handlers only forward the automation editor's events to the MustOverride methods
    ''' below, so derived controls handle them without declaring their own WithEvents field.
    ''' </summary>
    Private Sub evAutomationEditor_ClearSelection() Handles AutomationEditor.ClearSelection
        AutomationEditor_ClearSelection()
    End Sub

    Private Sub evAutomationEditor_LineRightClick(AutomationID As Long, X As Integer, Y As Integer) Handles AutomationEditor.LineRightClick
        AutomationEditor_LineRightClick(AutomationID, X, Y)
    End Sub

    Private Sub evAutomationEditor_PointRightClick(AutomationID As Long, PointID As Long, X As Integer, Y As Integer) Handles AutomationEditor.PointRightClick
        AutomationEditor_PointRightClick(AutomationID, PointID, X, Y)
    End Sub

    Private Sub evAutomationEditor_StartMove(PointID As Long, X As Integer, Y As Integer) Handles AutomationEditor.StartMove
        AutomationEditor_StartMove(PointID, X, Y)
    End Sub

    Public MustOverride Sub UpdateEvents()
    Public MustOverride Sub ClearSelection()

    Public MustOverride Sub Resize()
    ''' <summary>
    ''' Integer.MinValue, which no on-screen X coordinate reaches, serves as the sentinel to compare
    ''' GetEventXPos results against.
    ''' </summary>
    Public Const GetEventXPos_NullResult As Integer = Integer.MinValue
    Public MustOverride Function GetEventXPos(EventID As Long) As Integer
    Public MustOverride Function GetEventsBordersList() As List(Of EventXClass)
    Public MustOverride Function SelectEvent(ByVal EventID As Long, ByVal Selected As Boolean) As Boolean
    Public MustOverride Sub SelectEvents(ByVal wRect As Rectangle, ByVal ShiftMode As ConsoleModifiers, ByVal AbsoulteRectPosition As Boolean)
    Protected MustOverride Sub ModeChanged()
    Public MustOverride Sub AutomationEditor_ClearSelection()
    Public MustOverride Sub AutomationEditor_PointRightClick(AutomationID As Long, PointID As Long, X As Integer, Y As Integer)
    Public MustOverride Sub AutomationEditor_StartMove(PointID As Long, X As Integer, Y As Integer)
    Public MustOverride Sub AutomationEditor_LineRightClick(AutomationID As Long, X As Integer, Y As Integer)

End Class
