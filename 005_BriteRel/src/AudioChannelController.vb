' Draws and drives one channel strip of an audio mixer on the GF control framework, kept in step
' with the iAudioChannel held in AudioChannel. Created builds the title bar (name label plus mute,
' solo, record and monitor buttons), the In/Out panel, the signal panel, the inserts/aux panel and
' the VU meter. The controls read back from the channel whenever it raises UpdateProperties,
' UpdateAllAux, UpdateAllInserts and similar events. User actions write the channel's properties,
' usually after AudioChannel.SaveUndoState. ResizeVertical picks among three layouts by height,
' and GetNextHeight/GetPreviousHeight step through four preset heights. Volume, pan, mute and solo
' gestures are tracked through a shared change ID, a start value and a valid-change flag that
' other code can read while the change is applied.
Imports System.Math

Partial Public Class AudioChannelController
    Inherits GFControlClass
    Implements iChannelController

    ''' <summary>
    ''' Use Light theme colors
    ''' </summary>
    ''' <remarks></remarks>
    Public LightColor_Background As Brush = Brushes.GhostWhite
    ''' <summary>
    ''' Filled under the whole strip by Handler_Paint in light mode when the channel is not
    ''' selected.
    ''' </summary>
    Public LightColor_BackgroundDark As Brush = Brushes.Gainsboro

    ''' <summary>
    ''' Background of the three panels in light mode while the channel is selected; the same colour
    ''' as TitleBarSelectedBrush_MASK, so the panels match the masks painted behind the title-bar
    ''' buttons.
    ''' </summary>
    Public LightColor_SelectedBackground As Brush = New SolidBrush(Color.FromArgb(255, 205, 213, 233))
    ''' <summary>
    ''' Filled under the whole strip by Handler_Paint in light mode when the channel is selected.
    ''' </summary>
    Public LightColor_SelectedBackgroundDark As Brush = Brushes.LightSlateGray

    ''' <summary>
    ''' When True and the channel is selected, the title bar is filled with TitleBarSelectedBrush up
    ''' to DpiX(60) short of its right edge and each button gets a mask. When False, the translucent
    ''' gradient covers only the name area, up to the mute button.
    ''' </summary>
    Public SelectedColorV2 As Boolean = True

    ''' <summary>
    ''' Strip width at 96 DPI; the Width property and Created pass it through DpiX.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 260
    ''' <summary>
    ''' 260 - 46 = 214 pixels, the width left for the panels beside the VU meter.
    ''' </summary>
    Private Const PanelsWidth As Integer = WidthDPI96 - 46

    ''' <summary>
    ''' Minimum height of the insert list in AudioChannel_UpdateAllInserts. The value 100 is also
    ''' used as the alpha of the first title-bar brush, as VFader's zOrder and as the numeric
    ''' argument of the insert undo states.
    ''' </summary>
    Private Const InsertCtrlHeight As Integer = 100

    Private Const InsertAuxPanelHeight As Integer = 200

    ''' <summary>
    ''' The channel model. Every "Handles AudioChannel.*" method below depends on it, and it must be
    ''' assigned before Created runs, because the Create_* routines read ShowInput, ChannelName and
    ''' ShowRecordButton from it.
    ''' </summary>
    Public WithEvents AudioChannel As iAudioChannel

    Private WithEvents VUMeter As GFVUMeter = New GFVUMeter
    Private WithEvents SignalSettingsContainer As New GFPanel()
    Private WithEvents InsertsAuxContainer As New GFPanel
    Private WithEvents InOutSettingsContainer As New GFPanel

    ''' <summary>
    ''' Single instance for TRIM control
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents VFader As New GFVerticalFader

    ' Controles del área de Señal superior'
    Private WithEvents btnTrim As GFButton
    Private WithEvents btnPhase As GFButton
    Private WithEvents btnPan As GFButton
    Private WithEvents btnAutoMode As GFButton

    Private WithEvents VolumeBar As GFHVolumeBar
    Private WithEvents PanControl As GFPanControl

    Private WithEvents InsertPanel As New GFInsertPanel

    Private WithEvents btnMute As GFButton
    Private WithEvents btnSolo As GFButton
    Private WithEvents btnRec As GFButton

    Private WithEvents btnMonitor As GFButton
    Private WithEvents lblName As GFLabel
    Private WithEvents lblNumber As GFLabel

    Private WithEvents lblIn As New GFLabel
    Private WithEvents lblOut As New GFLabel
    Private WithEvents lblTrim As GFLabel
    Private WithEvents lblVol As GFLabel
    Private WithEvents lblEffects As GFLabel

    Private WithEvents btnIn As GFButton
    Private WithEvents btnOut As GFButton

    ''' <summary>
    ''' Sorted copy of the channel's aux entries, rebuilt by AudioChannel_UpdateAllAux; each entry's
    ''' AuxNumber is rewritten to its position in this list.
    ''' </summary>
    Private AuxList As New List(Of iAudioChannelDefinitions.AuxDataClass)


    ''' <summary>
    ''' Title-bar area in the container's coordinates: it is built at the origin, shifted by
    ''' Rect.X/Rect.Y and by every Handler_OffsetRectangle, and its height is scaled in ScaleByDPI.
    ''' </summary>
    Private TitleBarRect As Rectangle
    ''' <summary>
    ''' Title colour and the darker strip background, both rebuilt by CreateColorsBrush only when
    ''' the channel's TitleColorIndex changes.
    ''' </summary>
    Private TitleColorBrush As SolidBrush
    Private BackColorBrush As SolidBrush

    ''' <summary>
    ''' Replaced by utilInitSelectedBrush with a vertical gradient bound to TitleBarRect.
    ''' </summary>
    Private TitleBarTranslucentGradientBrush As Brush = New SolidBrush(Color.FromArgb(InsertCtrlHeight, Color.White))

    Private TitleBarSelectedBrush As Brush = New SolidBrush(Color.FromArgb(255, 131, 153, 207))
    Private TitleBarSelectedBrush_MASK As Brush = New SolidBrush(Color.FromArgb(255, 205, 213, 233))

    ''' <summary>
    ''' Starts at -1, so the first CreateColorsBrush call builds both brushes unless TitleColorIndex
    ''' is itself -1.
    ''' </summary>
    Private PrevColor As Integer = -1

    Protected Shared AutomatedBrush As SolidBrush = New SolidBrush(Color.FromArgb(100, Color.DarkBlue))

    ''' <summary>
    ''' Set around the controller's own writes to Volume and Pan. If the channel raises
    ''' UpdateProperties during such a write, the handler returns at once and does not push values
    ''' back into the control being dragged.
    ''' </summary>
    Private CancelUpdateProperties As Boolean

    ''' <summary>
    ''' Raised on a Shift+left click on an unselected channel, carrying AudioChannel.ID.
    ''' </summary>
    Public Event SelectChannel_ShiftModifier(ByVal ChnID As Long)

    ''' <summary>
    ''' True only between a volume/pan StartValueChange and EndValueChange, and for the duration of
    ''' a mute or solo assignment; ChangeProperty_ValidChange exposes it.
    ''' </summary>
    Private wChangeProperty_ValidChange As Boolean

    ''' <summary>
    ''' ManageDPI = True makes DpiX/DpiY apply DPI scaling; with it False they return values
    ''' unchanged.
    ''' </summary>
    Public Sub New()
        Me.Name = "AudioChannelController"
        Me.ManageDPI = True
    End Sub

    ''' <summary>
    ''' Shared by all instances, so one counter numbers the gestures of every strip.
    ''' </summary>
    Public ReadOnly Property ChangeProperty_ChangeID() As Integer
        Get
            Return wChangeProperty_ChangeID
        End Get
    End Property

    Public ReadOnly Property ChangeProperty_ValidChange() As Boolean
        Get
            Return wChangeProperty_ValidChange
        End Get
    End Property

    Private wChangeProperty_StartValue As Double
    ''' <summary>
    ''' Incremented with "(x + 1) And 65535" at the start of each gesture, so it wraps from 65535 to
    ''' 0 and never leaves 0..65535.
    ''' </summary>
    Private Shared wChangeProperty_ChangeID As Integer

    ''' <summary>
    ''' Value before the current gesture. For mute and solo it holds a Boolean converted to Double,
    ''' which VB makes -1 for True and 0 for False.
    ''' </summary>
    Public Property ChangeProperty_StartValue() As Double
        Get
            Return wChangeProperty_StartValue
        End Get
        Set(ByVal value As Double)
            wChangeProperty_StartValue = value
        End Set
    End Property

    ''' <summary>
    ''' Return the width of controller's rectangle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Width() As Integer
        Get
            ' Equals 260 when ManageDPI is False; otherwise whatever DPI.ScaleX makes of 260.
            Return DpiX(AudioChannelController.WidthDPI96)
        End Get
    End Property

    ''' <summary>
    ''' Returns the next possible height for controller
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNextHeight() As Integer
        ' Walks the presets from small to huge and returns the first one more than 10 pixels above
        ' the current height. The margin keeps a strip already at a preset, give or take rounding,
        ' from getting the same preset back. Example: at exactly HeightMedium, Medium fails the
        ' test and HeightLarge is returned. Past the last preset the result is HeightHuge.
        Dim CurrentHeight As Integer = Rect.Height
        Dim NextHeight As Integer = 0
        Dim idx As Integer
        Dim T As Integer

        For idx = 0 To 3

            T = Me.HeightByIndex(idx)
            If T > CurrentHeight + 10 Then
                NextHeight = T
                Exit For
            End If

        Next

        If NextHeight = 0 Then Return Me.HeightHuge
        Return NextHeight

    End Function

    ''' <summary>
    ''' Returns the previous possible height for controller
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPreviousHeight() As Integer
        ' Mirror of GetNextHeight: walks from huge down and returns the first preset more than 10
        ' pixels below the current height, falling back to HeightSmall.
        Dim CurrentHeight As Integer = Rect.Height
        Dim PrevHeight As Integer = 0
        Dim idx As Integer
        Dim T As Integer

        For idx = 3 To 0 Step -1

            T = Me.HeightByIndex(idx)
            If T < CurrentHeight - 10 Then
                PrevHeight = T
                Exit For
            End If

        Next

        If PrevHeight = 0 Then Return Me.HeightSmall
        Return PrevHeight

    End Function

    ''' <summary>
    ''' Default property, so controller(i) reads preset i: 0 small, 1 medium, 2 large, 3 huge. Any
    ''' other index gives HeightSmall.
    ''' </summary>
    Default Public ReadOnly Property HeightByIndex(ByVal Index As Integer) As Integer
        Get
            Select Case Index
                Case 0 : Return HeightSmall
                Case 1 : Return HeightMedium
                Case 2 : Return HeightLarge
                Case 3 : Return HeightHuge
                Case Else
                    Return HeightSmall
            End Select
        End Get
    End Property

    ''' <summary>
    ''' The title bar, half of the In/Out panel and DpiY(14). The "/" yields a Double that is
    ''' converted back on return; with a 24-pixel title and a 24-pixel panel, unscaled, it gives 24
    ''' + 12 + 14 = 50.
    ''' </summary>
    Public ReadOnly Property HeightSmall() As Integer
        Get
            Return TitleBarRect.Height + (InOutSettingsContainer.Rect.Height / 2) + DpiY(14)
        End Get
    End Property

    Public ReadOnly Property HeightMedium() As Integer
        Get
            ' Exactly the title bar plus both panels plus DpiY(2). That is not above the DpiY(10)
            ' threshold in ResizeVertical, so at this height the inserts/aux panel stays hidden.
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(2)
        End Get
    End Property

    Public ReadOnly Property HeightLarge() As Integer

        Get
            ' Adds DpiY(8) + DpiY(150), which passes the full-layout test in ResizeVertical, so
            ' the inserts/aux panel shows with roughly 150 scaled pixels of room.
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(150)
        End Get
    End Property

    Public ReadOnly Property HeightHuge() As Integer
        Get
            ' Same as HeightLarge but with DpiY(300) for the inserts/aux area.
            Return TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(300)
        End Get
    End Property

    ''' <summary>
    ''' Lays out the panels for the current Rect.Height in one of three ways: full (all panels),
    ''' medium (In/Out plus signal) or compact (signal only, under the title bar).
    ''' </summary>
    Public Sub ResizeVertical()

        Dim NextTopPosition As Integer

        ' The VU meter follows the strip's height, except for heights of 20 or less.
        If Rect.Height > 20 Then
            VUMeter.Rect.Height = Rect.Height
        End If

        NextTopPosition = TitleBarRect.Bottom + 1

        ' Full layout only when the height exceeds the title bar plus both panels by more than
        ' DpiY(10).
        If Rect.Height > TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(10) Then

            If Settings.ShowInOutSettings Then
                Me.InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
                Me.InOutSettingsContainer.Visible = True

                NextTopPosition = (Me.InOutSettingsContainer.Rect.Bottom + 1)

            Else
                Me.InOutSettingsContainer.Visible = False

            End If

            Me.SignalSettingsContainer.SetRectangleTop(NextTopPosition)
            Me.InsertsAuxContainer.SetRectangleTop(Me.SignalSettingsContainer.Rect.Bottom + 1)
            ' Stretches the inserts/aux panel from its top down to the strip's bottom: Rect.Height
            ' less the panel's offset from Rect.Top.
            Me.InsertsAuxContainer.Rect.Height = Rect.Height - (Me.InsertsAuxContainer.Rect.Top - Rect.Top)
            Me.InsertsAuxContainer.Visible = True

            ' Returns here so the later branches, which hide the inserts/aux panel, do not run.
            Exit Sub

        End If

        ' Medium layout, used only when In/Out settings are enabled and the height covers the
        ' title bar and both panels.
        If Rect.Height >= (TitleBarRect.Height + SignalSettingsContainer.Rect.Height + InOutSettingsContainer.Rect.Height) AndAlso Settings.ShowInOutSettings Then

            If Settings.ShowInOutSettings Then
                Me.InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
                Me.InOutSettingsContainer.Visible = True

                NextTopPosition = (Me.InOutSettingsContainer.Rect.Bottom + 1)

            Else
                Me.InOutSettingsContainer.Visible = False

            End If

            Me.SignalSettingsContainer.SetRectangleTop(NextTopPosition)
            Me.InsertsAuxContainer.Visible = False

        Else
            ' Compact layout, also reached whenever ShowInOutSettings is False and the full layout
            ' does not fit: the signal panel sits right under the title bar and the other two
            ' panels are hidden.
            Me.SignalSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            Me.InsertsAuxContainer.Visible = False
            Me.InOutSettingsContainer.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' TitleBarRect is not a child control, so it has to be moved here by hand; the gradient brush
    ''' is then rebuilt because it is bound to the rectangle it was created from.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        Me.TitleBarRect.Offset(addX, addY)

        Me.utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' In light mode, reapplies the panel, pan and volume colours to match the selection state; in
    ''' every mode it then invalidates this strip's rectangle in the container.
    ''' </summary>
    Public Overrides Sub Redraw()

        Dim ParentContainer As GFControlContainer = FindContainer()
        Dim RedrawRect As Rectangle = Rect

        If Settings.LightColors Then
            Me.SignalSettingsContainer.BackBrush = LightColor_Background
            Me.InsertsAuxContainer.BackBrush = LightColor_Background
            Me.InOutSettingsContainer.BackBrush = LightColor_Background

            If AudioChannel.Selected Then

                Me.PanControl.SetDefaultColors()
                Me.VolumeBar.SetDefaultColors()

                Me.SignalSettingsContainer.BackBrush = LightColor_SelectedBackground
                Me.InsertsAuxContainer.BackBrush = LightColor_SelectedBackground
                Me.InOutSettingsContainer.BackBrush = LightColor_SelectedBackground
            Else
                Me.PanControl.BackBrush = LightColor_Background
                Me.PanControl.SomePathColor = Color.Green
                Me.PanControl.TextColorBrush = Brushes.Black
                ' Clone gives the pan control a pen of its own, since the stock Pens.SlateGray
                ' instance cannot be changed by the DPI scaling call that follows.
                Me.PanControl.BorderPen = Pens.SlateGray.Clone
                Me.PanControl.ScaleBorderPen_by_DPI()

                Me.VolumeBar.SetBarGradientColors(Color.SlateGray, Color.LightGray)
                Me.VolumeBar.BackBrush = LightColor_Background

            End If

        End If

        ParentContainer.Invalidate(RedrawRect)
    End Sub

    ''' <summary>
    ''' Left empty: title-bar clicks are handled on mouse-up through lblName_MouseUp.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Raised once per press, when a left-button drag that began on the title bar moves past the
    ''' threshold in lblName_MouseMove.
    ''' </summary>
    Public Event BeginVerticalMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ''' <summary>
    ''' Armed by a left press on the name/title bar and disarmed by any other press or once
    ''' BeginVerticalMove is raised.
    ''' </summary>
    Private TestMoveChannel As Boolean
    Private MoveChannel_StartX As Integer
    Private MoveChannel_StartY As Integer

    ''' <summary>
    ''' Disarms first, so a press outside the title bar cancels a pending move test.
    ''' </summary>
    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.TestMoveChannel = False

        If Me.TitleBarRect.Contains(e.X, e.Y) Then
            lblName_MouseDown(sender, e)
        End If

    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.TestMoveChannel Then
            lblName_MouseMove(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Records where the press began; the drag threshold is measured from this point.
    ''' </summary>
    Private Sub lblName_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            TestMoveChannel = True

            MoveChannel_StartX = e.X
            MoveChannel_StartY = e.Y

        Else
            TestMoveChannel = False

        End If

    End Sub

    ''' <summary>
    ''' Drag threshold of 8 pixels, scaled per axis. Example: with ManageDPI False, a left-button
    ''' move from (10,5) to (19,5) differs by 9 &gt; 8 and raises BeginVerticalMove. Disarming
    ''' afterwards limits it to one event per press.
    ''' </summary>
    Private Sub lblName_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseMove
        Dim DeltaMouseMove As Integer = 8
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _
            TestMoveChannel Then

            If Abs(e.X - MoveChannel_StartX) > DpiX(DeltaMouseMove) OrElse _
                Abs(e.Y - MoveChannel_StartY) > DpiY(DeltaMouseMove) Then

                RaiseEvent BeginVerticalMove(Me, e)
                Me.TestMoveChannel = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Vertical resize channel
    ''' </summary>
    ''' <param name="sender">The object sender</param>
    ''' <param name="e">The mouse event args</param>
    ''' <remarks></remarks>
    Public Event BeginVerticalResize(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    ''' <summary>
    ''' True while the pointer is within the bottom DpiY(4) pixels, where the SizeNS cursor is
    ''' shown.
    ''' </summary>
    Private ResizeVerticalMode As Boolean

    ''' <summary>
    ''' Restores the container's cursor if the pointer leaves while in the resize band.
    ''' </summary>
    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If ResizeVerticalMode Then
            Me.FindContainer.Cursor = Cursors.Default
            ResizeVerticalMode = False
        End If
        MyBase.Handler_MouseLeave(sender, e)
    End Sub

    ''' <summary>
    ''' Hit-tests a band just above the bottom edge, Y in (Bottom - DpiY(4), Bottom]. Example:
    ''' unscaled with Bottom 200, Y from 197 to 200 qualifies. Inside the band it sets the cursor
    ''' and returns True without calling the base; elsewhere it resets the cursor and defers to the
    ''' base.
    ''' </summary>
    Public Overrides Function Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal PrevHoverCtrl As GFControlClass) As Boolean
        If (e.Y > (Rect.Bottom - DpiY(4)) And e.Y <= Rect.Bottom) Then

            If Not ResizeVerticalMode Then
                FindContainer.Cursor = Cursors.SizeNS
                ResizeVerticalMode = True
            End If

            Return True
        Else
            If ResizeVerticalMode Then
                FindContainer.Cursor = Cursors.Default
                ResizeVerticalMode = False
            End If
        End If
        Return MyBase.Preview_MouseMove(sender, e, PrevHoverCtrl)
    End Function

    ''' <summary>
    ''' A left press while in the resize band raises BeginVerticalResize and returns True instead of
    ''' running the base preview.
    ''' </summary>
    Public Overrides Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

        If ResizeVerticalMode AndAlso e.Button = MouseButtons.Left Then
            RaiseEvent BeginVerticalResize(Me, e)
            ResizeVerticalMode = False
            Return True
        End If
        Return MyBase.Preview_MouseDown(sender, e)
    End Function

    ''' <summary>
    ''' Only releases inside the title bar reach the selection and double-click logic.
    ''' </summary>
    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If Me.TitleBarRect.Contains(e.X, e.Y) Then
            lblName_MouseUp(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Shared click handler for the title bar, labels and panels. Static locals in an instance
    ''' method are per instance in VB, so each strip keeps its own last click time and position for
    ''' double-click detection.
    ''' </summary>
    Private Sub lblName_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseUp

        Static LastClickTickCount As Integer = 0
        Static LastClickX As Integer = 0
        Static LastClickY As Integer = 0
        Dim LastClickRectangle As Rectangle

        ' The container ends a press it loses focus during (a dialog opened by the double-click)
        ' without event arguments.
        If e Is Nothing Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' Counts as a second click when fewer than DoubleClickTime milliseconds have passed.
            ' Example: DoubleClickTime 500, last click at tick 10000, this one at 10300: 300 <
            ' 500.
            If SystemInformation.DoubleClickTime > System.Environment.TickCount - LastClickTickCount Then
                Dim DblClickZzeRect As Size = SystemInformation.DoubleClickSize

                ' Rectangle of the system DoubleClickSize centred on the previous click; the
                ' release must fall inside it as well.
                LastClickRectangle = New Rectangle(LastClickX - (DblClickZzeRect.Width / 2), _
                                                   LastClickY - (DblClickZzeRect.Height / 2), _
                                                   DblClickZzeRect.Width, DblClickZzeRect.Height)

                If LastClickRectangle.Contains(e.X, e.Y) Then

                    AudioChannel.TitleBarDoubleClick()
                    ' Clearing the tick makes a third quick click start a fresh sequence instead
                    ' of firing another double-click.
                    LastClickTickCount = 0
                    Exit Sub

                End If
            End If

            ' Ctrl toggles this channel alone. Shift only asks, through the event, for the channel
            ' to be added when it is not already selected. A plain click clears the other
            ' selections and selects this channel.
            If UtilFunctions.IsCtrlKeyPressed Then
                AudioChannel.Selected = Not AudioChannel.Selected
            ElseIf UtilFunctions.IsShiftKeyPressed Then

                If Not AudioChannel.Selected Then
                    RaiseEvent SelectChannel_ShiftModifier(AudioChannel.ID)
                End If

            Else
                AudioChannel.ClearChannelSelection()
                AudioChannel.Selected = True

            End If

            ' Stored only for clicks that were not double-clicks, since the double-click path
            ' exits above.
            LastClickX = e.X
            LastClickY = e.Y
            LastClickTickCount = System.Environment.TickCount

        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            ' A right click skips double-click timing and selection changes entirely.
            AudioChannel.TitleBarRightClick()

        End If

    End Sub

    ''' <summary>
    ''' Overrides base Paint method
    ''' </summary>
    ''' <param name="sender">The object sending the message</param>
    ''' <param name="e">Painting arguments and graphics for drawing</param>
    ''' <returns>A boolean indicating if further base overridable method overrides must be called</returns>
    ''' <remarks>This method can be overriden</remarks>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean

        ' Paints the background, the title colour, the selection highlight or translucent
        ' gradient, and the border, in that order, so each layer covers the one before it.
        Dim g As Graphics = e.Graphics, DrawRect As Rectangle

        ' Clears any clip left by earlier painting so the fills below cover the whole strip.
        g.ResetClip()

        ' Builds or refreshes the title and background brushes before they are used below.
        Me.CreateColorsBrush()

        If Settings.LightColors Then

            If AudioChannel.Selected Then
                g.FillRectangle(Me.LightColor_SelectedBackgroundDark, Me.Rect)
            Else
                g.FillRectangle(Me.LightColor_BackgroundDark, Rect)
            End If

        Else
            g.FillRectangle(BackColorBrush, Rect)
        End If

        g.FillRectangle(TitleColorBrush, TitleBarRect)

        DrawRect = TitleBarRect

        If AudioChannel.Selected Then
            If Me.SelectedColorV2 Then
                ' In V2 style the highlight stops DpiX(60) short of the right edge, and
                ' DrawButtonsMask then paints masks behind the buttons.
                DrawRect.Width = DrawRect.Width - DpiX(60)
            Else
                ' In the older style the highlight covers only the name area, up to the mute
                ' button's left edge.
                DrawRect.Width = btnMute.Rect.Left - DrawRect.Left
            End If
        End If

        If Me.SelectedColorV2 And AudioChannel.Selected Then
            g.FillRectangle(Me.TitleBarSelectedBrush, DrawRect)

            DrawButtonsMask(e)
        Else
            g.FillRectangle(TitleBarTranslucentGradientBrush, DrawRect)
        End If
        g.DrawRectangle(Pens.DimGray, Rect)

        ' Leaves the Graphics clipped to the strip for whatever paints after this handler.
        e.Graphics.SetClip(Rect)

        g = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Paints TitleBarSelectedBrush_MASK inside each title-bar button, inset by one scaled pixel on
    ''' every side. Example: a 20x20 button at (200,2), unscaled, gives (201,3,18,18). Record and
    ''' monitor are masked only when visible.
    ''' </summary>
    Private Sub DrawButtonsMask(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim g As Graphics = e.Graphics
        Dim DpiDelta_X As Integer = DpiX(1)
        Dim DpiDelta_Y As Integer = DpiY(1)

        Dim DrawRect As Rectangle

        DrawRect = btnMute.Rect
        DrawRect.X += DpiDelta_X
        DrawRect.Y += DpiDelta_Y
        DrawRect.Width -= (DpiDelta_X * 2)
        DrawRect.Height -= (DpiDelta_Y * 2)
        g.FillRectangle(TitleBarSelectedBrush_MASK, DrawRect)

        DrawRect = btnSolo.Rect
        DrawRect.X += DpiDelta_X
        DrawRect.Y += DpiDelta_Y
        DrawRect.Width -= (DpiDelta_X * 2)
        DrawRect.Height -= (DpiDelta_Y * 2)
        g.FillRectangle(TitleBarSelectedBrush_MASK, DrawRect)

        If btnRec.Visible Then
            DrawRect = btnRec.Rect
            DrawRect.X += DpiDelta_X
            DrawRect.Y += DpiDelta_Y
            DrawRect.Width -= (DpiDelta_X * 2)
            DrawRect.Height -= (DpiDelta_Y * 2)
            g.FillRectangle(TitleBarSelectedBrush_MASK, DrawRect)
        End If

        If btnMonitor.Visible Then
            DrawRect = btnMonitor.Rect
            DrawRect.X += DpiDelta_X
            DrawRect.Y += DpiDelta_Y
            DrawRect.Width -= (DpiDelta_X * 2)
            DrawRect.Height -= (DpiDelta_Y * 2)
            g.FillRectangle(TitleBarSelectedBrush_MASK, DrawRect)
        End If

        g = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds both brushes only when TitleColorIndex differs from PrevColor; the background is
    ''' the title colour passed through ColorsUtil.AddRGB with -50 for each channel.
    ''' </summary>
    Private Sub CreateColorsBrush()

        If AudioChannel.TitleColorIndex <> PrevColor Then
            ' In a single-line If every statement after Then belongs to it, so neither Dispose
            ' runs on the first call, when both brushes are still Nothing.
            If TitleColorBrush IsNot Nothing Then TitleColorBrush.Dispose() : BackColorBrush.Dispose()
            TitleColorBrush = New SolidBrush(GFColor.GetColorObj(AudioChannel.TitleColorIndex).Color2)
            BackColorBrush = New SolidBrush(ColorsUtil.AddRGB(TitleColorBrush.Color, -50, -50, -50))

            PrevColor = AudioChannel.TitleColorIndex
        End If

    End Sub

    ''' <summary>
    ''' The order matters. The width is set first because the VU meter's X comes from it. The VU
    ''' meter is placed before the toolbar because the buttons are laid out leftward from its X. The
    ''' toolbar comes before the panels because the In/Out panel's Y comes from TitleBarRect. Aux
    ''' and inserts are filled in only once their panel exists.
    ''' </summary>
    Protected Overrides Sub Created()

        Me.Rect.Width = DpiX(WidthDPI96)

        With Me.VUMeter
            ' Unscaled placement, 46 wide with a 1-pixel margin; ScaleByDPI later re-anchors it to
            ' Rect.Right.
            .Rect.X = Rect.Width - 47
            .Rect.Y = 1
            .Rect.Height = Rect.Height - 2
            .Rect.Width = 46
        End With

        ' Fixed 50x160 size, hidden until the trim button is pressed.
        With Me.VFader
            .Rect.X = 0
            .Rect.Y = 0
            .Rect.Width = 50
            .Rect.Height = 160
        End With

        Me.VFader.Visible = False
        Me.VFader.Name = "AudioChannelController_TrimFader"

        Create_TopToolbar()

        Create_InOutContainer()

        Create_SignalSettingsContainer()

        Create_InsertsAuxContainer()

        AddControl(Me.VUMeter, True)

        AudioChannel_UpdateAllAux()
        AudioChannel_UpdateAllInserts()

        utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' Builds the In/Out row. The panel is added to the strip only when ShowInOutSettings is set,
    ''' and the input label and button only when the channel's ShowInput is set. Its Y,
    ''' TitleBarRect.Bottom - Rect.Top, is relative to the strip because TitleBarRect is already in
    ''' container coordinates.
    ''' </summary>
    Private Sub Create_InOutContainer()
        Dim LabelsFont As Font

        With Me.InOutSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 24
            .Rect.Y = TitleBarRect.Bottom - Rect.Top
            .Rect.X = 1
        End With

        If Settings.ShowInOutSettings Then
            AddControl(Me.InOutSettingsContainer, True)
        End If

        If Settings.LightColors Then
            Me.InOutSettingsContainer.BackBrush = LightColor_Background
        End If

        Me.btnIn = New GFButton
        Me.btnOut = New GFButton

        Me.btnIn.TextAlignment = GFButton.Alignment.RightIfDoesntFit
        Me.btnOut.TextAlignment = GFButton.Alignment.RightIfDoesntFit

        ' A pixel-unit font, so the size is given in device pixels rather than points.
        LabelsFont = New Font("Segoe UI", 12, FontStyle.Regular, GraphicsUnit.Pixel)

        Me.lblIn.Font = LabelsFont
        Me.lblOut.Font = LabelsFont

        Me.lblIn.Text = "In"
        Me.lblOut.Text = "Out"

        ' Horizontal layout: In label 2–22, input button 20–100, Out label 104–128, output button
        ' 130–210, all inside the 214-pixel panel.
        With Me.lblIn

            .Rect.X = 2
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 20

        End With

        With Me.lblOut
            .Rect.X = 104
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 24
        End With

        If AudioChannel.ShowInput Then
            Me.InOutSettingsContainer.AddControl(Me.lblIn, False)
        End If

        Me.InOutSettingsContainer.AddControl(Me.lblOut, False)

        With Me.btnIn

            .Rect.X = 20
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80

            ' Placeholder text; AudioChannel_UpdateProperties and btnIn_Click overwrite it with
            ' the channel's InputName.
            Me.btnIn.Text = "Input 1"

            Me.btnIn.BackColor1 = Color.LightSteelBlue
            Me.btnIn.BackColor2 = Color.LightSlateGray

        End With

        With Me.btnOut

            .Rect.X = 130
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80

            Me.btnOut.Text = "Output 1"

            Me.btnOut.BackColor1 = Color.LightSteelBlue
            Me.btnOut.BackColor2 = Color.LightSlateGray

        End With

        If AudioChannel.ShowInput Then
            Me.InOutSettingsContainer.AddControl(Me.btnIn, False)
        End If

        Me.InOutSettingsContainer.AddControl(Me.btnOut, False)

    End Sub

    ''' <summary>
    ''' Lays the buttons out right to left from the VU meter, each 20 wide with 2-pixel gaps and an
    ''' 8-pixel gap between record and solo. Example at width 260: VU at 213, monitor 191, record
    ''' 169, solo 141, mute 119, so the name label spans 2 to 119.
    ''' </summary>
    Private Sub Create_TopToolbar()
        Dim RecSoloMuteRect As Rectangle
        Dim ButtonLabelsFont As Font, NameLabelFont As Font

        Me.btnMute = New GFButton
        Me.btnSolo = New GFButton
        Me.btnRec = New GFButton
        Me.btnMonitor = New GFButton
        Me.lblName = New GFLabel
        Me.lblNumber = New GFLabel


        Me.TitleBarRect.Width = Me.Rect.Width
        Me.TitleBarRect.Height = 24

        ButtonLabelsFont = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
        NameLabelFont = New Font(ButtonLabelsFont, FontStyle.Bold)

        ' Rectangle is a structure, so each button gets its own copy and changing one X does not
        ' move the others.
        RecSoloMuteRect = New Rectangle(0, 2, 20, 20)
        Me.btnMonitor.Rect = RecSoloMuteRect
        Me.btnMonitor.Rect.X = Me.VUMeter.Rect.X - RecSoloMuteRect.Width - 2
        Me.btnMonitor.Text = "L"
        Me.btnMonitor.ToolTip = "Listen to/Monitor Input"
        Me.btnMonitor.Font = ButtonLabelsFont


        ' Record Button
        Me.btnRec.Rect = RecSoloMuteRect
        Me.btnRec.Rect.X = Me.btnMonitor.Rect.X - RecSoloMuteRect.Width - 2
        Me.btnRec.Text = "R"
        Me.btnRec.ToolTip = "Set this channel for recording"
        Me.btnRec.Font = ButtonLabelsFont

        ' Solo Button
        Me.btnSolo.Rect = RecSoloMuteRect
        Me.btnSolo.Rect.X = Me.btnRec.Rect.X - RecSoloMuteRect.Width - 8
        Me.btnSolo.Text = "S"
        Me.btnSolo.ToolTip = "Solo channel"
        Me.btnSolo.Font = ButtonLabelsFont
        Me.btnSolo.FontColor = Color.FromArgb(255, 48, 48, 48)

        ' Mute Button
        Me.btnMute.Rect = RecSoloMuteRect
        Me.btnMute.Rect.X = Me.btnSolo.Rect.X - RecSoloMuteRect.Width - 2
        Me.btnMute.Text = "M"
        Me.btnMute.ToolTip = "Mute channel"
        Me.btnMute.Font = ButtonLabelsFont
        Me.btnMute.FontColor = Color.FromArgb(255, 48, 48, 48)

        Me.lblName.Font = NameLabelFont
        With (Me.lblName)

            .Rect.X = 2
            .Rect.Y = 2
            ' Fills the title bar below the 2-pixel top margin: 24 - 2 = 22.
            .Rect.Height = (Me.TitleBarRect.Height - .Rect.Y)

            .Rect.Width = Me.btnMute.Rect.X - .Rect.X

        End With

        Me.lblName.Text = AudioChannel.ChannelName
        Me.lblName.TextAlign = ContentAlignment.MiddleLeft

        Me.AddControl(Me.lblName, True)

        ' Record and monitor are still added when hidden; DrawButtonsMask checks Visible before
        ' masking them.
        If AudioChannel.ShowRecordButton Then

        Else
            Me.btnRec.Visible = False
            Me.btnMonitor.Visible = False
        End If

        Me.AddControl(Me.btnRec, True)
        Me.AddControl(Me.btnMonitor, True)

        Me.AddControl(Me.btnSolo, True)
        Me.AddControl(Me.btnMute, True)

        ' The title bar was built at the origin and is moved here into the container's
        ' coordinates, matching what Handler_OffsetRectangle keeps up afterwards.
        Me.TitleBarRect.Offset(Rect.X, Rect.Y)

    End Sub

    ''' <summary>
    ''' Places the inserts/aux panel below the signal panel. With DPI management on, the signal
    ''' panel's bottom goes through DPI.UnScaleY and the width is fixed at 213; otherwise the signal
    ''' panel's width is copied.
    ''' </summary>
    Private Sub Create_InsertsAuxContainer()
        Const InsertCtrlsize As Integer = 100
        Const InsertLabelHeight As Integer = 16

        If ManageDPI Then
            With Me.InsertsAuxContainer
                .Rect.X = 1
                .Rect.Y = DPI.UnScaleY(SignalSettingsContainer.Rect.Bottom) - Rect.Top
                .Rect.Height = Me.Rect.Height - .Rect.Y
                .Rect.Width = 213
            End With
        Else
            With Me.InsertsAuxContainer
                .Rect.X = 1
                .Rect.Y = SignalSettingsContainer.Rect.Bottom - Rect.Top
                .Rect.Height = Me.Rect.Height - .Rect.Y
                .Rect.Width = SignalSettingsContainer.Rect.Width
            End With
        End If

        Me.InsertsAuxContainer.ShowBorder = False
        Me.InsertsAuxContainer.BorderPen = Pens.Gray

        If Settings.LightColors Then
            Me.InsertsAuxContainer.BackBrush = LightColor_Background
        End If

        AddControl(Me.InsertsAuxContainer, True)

        ' The insert list sits at X 108 under its caption label, leaving the left part of the
        ' panel for the aux panels, which start at X 2.
        With Me.InsertPanel
            .Rect.X = 108
            .Rect.Y = 16
            .Rect.Height = InsertCtrlsize
            .Rect.Width = InsertCtrlsize
        End With
        Me.InsertsAuxContainer.AddControl(Me.InsertPanel, False)

        Me.lblEffects = New GFLabel
        With Me.lblEffects
            .Rect.X = 106
            .Rect.Y = 0
            .Rect.Height = InsertLabelHeight
            .Rect.Width = 50
        End With
        lblEffects.Text = Settings.InsertPluralCaption
        Me.InsertsAuxContainer.AddControl(Me.lblEffects, False)

    End Sub

    ''' <summary>
    ''' Builds a vertical white gradient from alpha 230 to 180 over the current TitleBarRect. It
    ''' must be rebuilt whenever the title bar moves or changes height, since the gradient is tied
    ''' to the rectangle passed in.
    ''' </summary>
    Private Sub utilInitSelectedBrush()
        Dim TitleBar As Rectangle = TitleBarRect

        If SelectedColorV2 Then
            Me.TitleBarTranslucentGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(TitleBar, _
                                                Color.FromArgb(230, Color.White), Color.FromArgb(180, Color.White), _
                                                Drawing2D.LinearGradientMode.Vertical)
        Else
            Me.TitleBarTranslucentGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(TitleBar, _
                                                Color.FromArgb(230, Color.White), Color.FromArgb(180, Color.White), _
                                                Drawing2D.LinearGradientMode.Vertical)

        End If

    End Sub

    ''' <summary>
    ''' Scales the title height and re-anchors the VU meter to the right edge. It then lays the
    ''' buttons out right to left again, using the monitor button's width for each step and scaled
    ''' gaps of 2, 2, 8 and 2 as in Create_TopToolbar. The button tops are set in container
    ''' coordinates (Rect.Y + DpiY(2)).
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        Me.TitleBarRect.Height = DpiY(Me.TitleBarRect.Height)

        With VUMeter
            .Rect.X = Rect.Right - .Rect.Width
            .Rect.Height = Rect.Height - 1
        End With

        Me.btnMonitor.SetRectangleLeft(VUMeter.Rect.X - btnMonitor.Rect.Width - DpiX(2))
        Me.btnRec.SetRectangleLeft(Me.btnMonitor.Rect.X - btnMonitor.Rect.Width - DpiX(2))
        Me.btnSolo.SetRectangleLeft(Me.btnRec.Rect.X - btnMonitor.Rect.Width - DpiX(8))
        Me.btnMute.SetRectangleLeft(Me.btnSolo.Rect.X - btnMonitor.Rect.Width - DpiX(2))

        Me.btnMonitor.SetRectangleTop(DpiY(2) + Rect.Y)
        Me.btnRec.SetRectangleTop(DpiY(2) + Rect.Y)
        Me.btnSolo.SetRectangleTop(DpiY(2) + Rect.Y)
        Me.btnMute.SetRectangleTop(DpiY(2) + Rect.Y)

        utilInitSelectedBrush()
    End Sub

    ''' <summary>
    ''' A right press saves an undo state, resets trim to 0 and refreshes the controls. Any other
    ''' press opens the shared pop-up fader at the pointer.
    ''' </summary>
    Private Sub btnTrim_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnTrim.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Right Then
            AudioChannel.SaveUndoState("Trim change", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.TrimChanged, 0, False)

            AudioChannel.Trim = (0)
            Me.AudioChannel_UpdateProperties()

            Exit Sub
        End If

        Dim Ctrl As GFControlClass
        Dim ParentContainer As GFControlContainer = FindContainer()
        Dim NeedsRedraw As Boolean
        Dim FaderList As List(Of GFVerticalFader)

        If Not ParentContainer Is Nothing Then

            ' Remove any other trim fader
            FaderList = New List(Of GFVerticalFader)

            ' Matches are collected first and removed in a second loop, so the collection being
            ' enumerated is not changed during the For Each.
            For Each Ctrl In ParentContainer.ChildControls
                If TypeOf (Ctrl) Is GFVerticalFader AndAlso Ctrl.Name = "AudioChannelController_TrimFader" Then
                    FaderList.Add(Ctrl)
                    NeedsRedraw = True
                End If
            Next

            For Each CtrlFader As GFVerticalFader In FaderList
                ParentContainer.RemoveControl(CtrlFader)
            Next

            ' The fader goes into the parent container rather than this strip. It is centred on
            ' the pointer through FaderCenterX/FaderCenterY and given zOrder 100, with the trim
            ' button as its Tag.
            ParentContainer.AddControl(VFader)

            VFader.SetTrimMode()
            VFader.Value = AudioChannel.Trim
            VFader.Rect.X = (e.X - VFader.FaderCenterX)
            VFader.Rect.Y = (e.Y - VFader.FaderCenterY)
            VFader.zOrder = InsertCtrlHeight
            VFader.Tag = btnTrim
            VFader.Visible = True

            ' A full refresh is needed only when an old fader was removed and its image has to be
            ' erased; otherwise redrawing the new fader is enough.
            If NeedsRedraw Then
                ParentContainer.Refresh()
            Else
                VFader.Redraw()
            End If

            ' Forwarding the press lets the drag on the fader start at once, without a second
            ' click.
            VFader.Handler_MouseDown(Me, e)

        End If

    End Sub

    ''' <summary>
    ''' Hides the fader, pulls the channel's values back into the controls and repaints this strip's
    ''' full-height column of the container.
    ''' </summary>
    Private Sub VFader_SelectionFinished() Handles VFader.SelectionFinished
        Dim redrawrect As Rectangle

        RemoveControl(VFader)
        VFader.Visible = False

        Me.AudioChannel_UpdateProperties()

        Dim ParentContainer As GFControlContainer = FindContainer()
        redrawrect = New Rectangle(Rect.X, 0, Rect.Width, ParentContainer.Height)
        ParentContainer.Invalidate(redrawrect)
    End Sub

    ''' <summary>
    ''' Saves an undo state before each trim value is written to the channel.
    ''' </summary>
    Private Sub VFader_ValueChanged(ByVal NewValue As Double) Handles VFader.ValueChanged


        AudioChannel.SaveUndoState("Trim change", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.TrimChanged, 0, False)
        AudioChannel.Trim = (NewValue)

    End Sub

    ''' <summary>
    ''' Applies DPI.ScaleY only when ManageDPI is set; otherwise returns the value unchanged. DpiX
    ''' below does the same for X.
    ''' </summary>
    Private Function DpiY(ByVal value As Integer) As Integer

        If ManageDPI Then
            Return DPI.ScaleY(value)
        End If

        Return value

    End Function

    Private Function DpiX(ByVal value As Integer) As Integer

        If ManageDPI Then
            Return DPI.ScaleX(value)
        End If

        Return value

    End Function

    ''' <summary>
    ''' Lets the channel obtain this controller by raising GetControllerOBJ with a ByRef argument.
    ''' </summary>
    Private Sub AudioChannel_GetControllerOBJ(ByRef ctrl As AudioChannelController) Handles AudioChannel.GetControllerOBJ
        ctrl = Me
    End Sub

    Private Sub AudioChannel_Resize() Handles AudioChannel.Resize
        Me.ResizeVertical()
    End Sub

    ''' <summary>
    ''' Rebuilds the aux panels. It detaches SettingsChanged from the old panels so removed ones no
    ''' longer reach AuxPanel_SettingsChanged, removes them, copies and sorts the channel's aux
    ''' entries, then stacks one new panel per entry at Y = height × Idx + 4 × (Idx + 1). Example:
    ''' with 33-pixel panels they land at 4, 41 and 78.
    ''' </summary>
    Private Sub AudioChannel_UpdateAllAux() Handles AudioChannel.UpdateAllAux
        Const AuxHeight As Integer = 18 + 15

        Dim GFControl As GFControlClass
        Dim Pnl As GFAuxPanel
        Dim Idx As Integer
        Dim NewPanel As GFAuxPanel

        Dim tmpAux As iAudioChannelDefinitions.AuxDataClass

        For Each GFControl In InsertsAuxContainer.GetChildControls
            If TypeOf (GFControl) Is GFAuxPanel Then
                Pnl = GFControl
                RemoveHandler Pnl.SettingsChanged, AddressOf AuxPanel_SettingsChanged
            End If
        Next
        ClearAuxiliars()

        Me.AuxList.Clear()

        For Idx = 0 To AudioChannel.TotalAux - 1
            tmpAux = AudioChannel.AuxData(Idx)
            AuxList.Add(tmpAux)
        Next

        ' List.Sort orders the entries with AuxDataClass's own default comparison.
        AuxList.Sort()

        For Idx = 0 To AuxList.Count - 1
            NewPanel = New GFAuxPanel
            ' AuxNumber becomes the 0-based position after sorting, whatever it was before.
            AuxList(Idx).AuxNumber = Idx

            NewPanel.Name = "AuxPanel"
            NewPanel.Rect.X = 2
            NewPanel.Rect.Y = (NewPanel.Rect.Height * Idx) + ((Idx + 1) * 4)
            NewPanel.AuxData = AuxList(Idx)

            AddHandler NewPanel.SettingsChanged, AddressOf AuxPanel_SettingsChanged
            Me.InsertsAuxContainer.AddControl(NewPanel, False)

            NewPanel.Update()
        Next

        Me.InsertsAuxContainer.Redraw()

    End Sub

    ''' <summary>
    ''' Refreshes only the first aux panel whose AuxData.ID equals the given ID; no match leaves
    ''' everything unchanged.
    ''' </summary>
    Private Sub AudioChannel_UpdateAux(ByVal Sender As Object, ByVal ID As Object) Handles AudioChannel.UpdateAux
        Dim GFControl As GFControlClass
        Dim Pnl As GFAuxPanel

        For Each GFControl In InsertsAuxContainer.GetChildControls
            If TypeOf (GFControl) Is GFAuxPanel Then
                Pnl = GFControl

                If Pnl.AuxData.ID = ID Then
                    Pnl.Update()
                    Exit Sub
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Removing a control changes the collection being walked, so after each removal GoTo restarts
    ''' the For Each from the beginning. The loop ends after a full pass that finds no control named
    ''' "AuxPanel", which leaves the insert panel and its label in place.
    ''' </summary>
    Private Sub ClearAuxiliars()
    L_Loop:
        For Each ctrl As GFControlClass In Me.InsertsAuxContainer.GetChildControls

            If ctrl.Name = "AuxPanel" Then
                Me.InsertsAuxContainer.RemoveControl(ctrl)
                GoTo L_Loop
            End If

        Next
    End Sub

    ''' <summary>
    ''' Refills the insert list from the channel's inserts in sorted order and sizes it to (count +
    ''' 1) × InsertTotalHeight, never less than InsertCtrlHeight. Example: with a row height of 20,
    ''' six inserts give 140 and three give 80, which is raised to 100.
    ''' </summary>
    Private Sub AudioChannel_UpdateAllInserts() Handles AudioChannel.UpdateAllInserts
        Dim idx As Integer, KeyList As List(Of iAudioChannelDefinitions.InsertDataClass), Key As iAudioChannelDefinitions.InsertDataClass

        Me.InsertPanel.InsertList.Clear()

        KeyList = New List(Of iAudioChannelDefinitions.InsertDataClass)

        For idx = 0 To AudioChannel.TotalInserts - 1
            KeyList.Add(AudioChannel.InsertData(idx))
        Next

        KeyList.Sort()

        For Each Key In KeyList
            Me.InsertPanel.InsertList.Add(New GFInsertPanel.InsertObj(Key.Name, Key.ID, Key.Bypass))
        Next

        If ((KeyList.Count + 1) * Me.InsertPanel.InsertTotalHeight) > InsertCtrlHeight Then

            Me.InsertPanel.Rect.Height = ((KeyList.Count + 1) * Me.InsertPanel.InsertTotalHeight)
            Me.InsertPanel.Resize()

        Else

            Me.InsertPanel.Rect.Height = (InsertCtrlHeight)
            Me.InsertPanel.Resize()

        End If

        Me.InsertPanel.ParentControl.Redraw()

    End Sub

    ''' <summary>
    ''' Any change to one insert rebuilds the whole list.
    ''' </summary>
    Private Sub AudioChannel_UpdateInsert(ByVal Sender As Object, ByVal ID As Object) Handles AudioChannel.UpdateInsert
        Me.AudioChannel_UpdateAllInserts()
    End Sub

    ''' <summary>
    ''' Copies every channel property into the controls: the automation-mode text, the name, the
    ''' In/Out names, the button colours, pan, volume, phase and trim. It then invalidates only from
    ''' the title bar's top to the signal panel's bottom. It does nothing while
    ''' CancelUpdateProperties is set.
    ''' </summary>
    Private Sub AudioChannel_UpdateProperties() Handles AudioChannel.UpdateProperties
        Dim RedrawRect As Rectangle

        If Me.CancelUpdateProperties Then Exit Sub

        With Me.AudioChannel


            Select Case .AutomationMode
                Case iAudioChannelDefinitions.AutomationMode_Enum.Both : Me.btnAutoMode.Text = "Both"
                Case iAudioChannelDefinitions.AutomationMode_Enum.Read : Me.btnAutoMode.Text = "Read"
                Case iAudioChannelDefinitions.AutomationMode_Enum.Write : Me.btnAutoMode.Text = "Write"
            End Select

            Me.lblName.Text = .ChannelName

            Me.btnIn.Text = .InputName
            Me.btnOut.Text = .OutputName

            Me.btnSolo.SetColor(IIf(.Solo, GFButton.GFButtonColor.Green, GFButton.GFButtonColor.Default))
            Me.btnMute.SetColor(IIf(.Mute, GFButton.GFButtonColor.Yellow, GFButton.GFButtonColor.Default))
            Me.btnRec.SetColor(IIf(.Record, GFButton.GFButtonColor.Red, GFButton.GFButtonColor.Default))
            Me.btnMonitor.SetColor(IIf(.MonitorInput, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.Default))

            Me.PanControl.Value = .Pan
            Me.VolumeBar.Value = .Volume

            Me.btnPhase.SetColor(IIf(.PhaseInvert, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.LightGray))

            ' Trim is shown with one decimal and a dB suffix, for example 0 as "0.0 dB" and 2.5 as
            ' "2.5 dB".
            Me.btnTrim.Text = Format(.Trim, "#0.0 dB")
        End With

        RedrawRect = Me.Rect
        RedrawRect.Height = Me.SignalSettingsContainer.Rect.Bottom - (Me.TitleBarRect.Top)
        FindContainer().Invalidate(RedrawRect)

    End Sub

    ''' <summary>
    ''' The button's UsingDefaultColor result becomes the new flag. UpdateProperties paints the
    ''' button in its default colour exactly when monitoring is off, so a click switches it on and
    ''' vice versa.
    ''' </summary>
    Private Sub btnMonitor_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMonitor.Click
        Me.AudioChannel.MonitorInput = Me.btnMonitor.UsingDefaultColor
    End Sub

    Private Sub btnMute_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMute.Click
        ' Opens a change: a new ID, the start value (-1 or 0 as a Double) and a valid flag. The
        ' flag is True only while the Mute assignment runs, so code reached during that assignment
        ' can tell it comes from a user click.
        wChangeProperty_ChangeID = (wChangeProperty_ChangeID + 1) And 65535
        wChangeProperty_StartValue = Me.btnMute.UsingDefaultColor()
        wChangeProperty_ValidChange = True

        Me.AudioChannel.Mute = Me.btnMute.UsingDefaultColor()

        wChangeProperty_ValidChange = False
    End Sub

    Private Sub btnSolo_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnSolo.Click
        wChangeProperty_ChangeID = (wChangeProperty_ChangeID + 1) And 65535
        wChangeProperty_StartValue = Me.btnSolo.UsingDefaultColor
        wChangeProperty_ValidChange = True

        Me.AudioChannel.Solo = Me.btnSolo.UsingDefaultColor

        wChangeProperty_ValidChange = False
    End Sub

    ''' <summary>
    ''' Record is toggled with no change-ID tracking.
    ''' </summary>
    Private Sub btnRec_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnRec.Click
        Me.AudioChannel.Record = Me.btnRec.UsingDefaultColor
    End Sub

    ''' <summary>
    ''' Opens the channel's input menu just under the button's bottom-left corner, in container
    ''' coordinates, and updates the button text only when the menu reports a change.
    ''' </summary>
    Private Sub btnIn_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnIn.Click
        Dim CtrlCtn As GFControlContainer, X As Integer, Y As Integer

        CtrlCtn = FindContainer()
        X = Me.btnIn.Rect.Left
        Y = Me.btnIn.Rect.Bottom

        If AudioChannel.ShowInputDeviceMenu(CtrlCtn, X, Y) Then
            Me.btnIn.Text = AudioChannel.InputName
            Me.btnIn.Redraw()
        End If

    End Sub

    Private Sub btnOut_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnOut.Click
        Dim CtrlCtn As GFControlContainer, X As Integer, Y As Integer

        CtrlCtn = FindContainer()
        X = Me.btnOut.Rect.Left
        Y = Me.btnOut.Rect.Bottom

        If AudioChannel.ShowOutputDeviceMenu(CtrlCtn, X, Y) Then
            Me.btnOut.Text = AudioChannel.OutputName
            Me.btnOut.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Closes the volume gesture opened by VolumeBar_StartValueChange.
    ''' </summary>
    Private Sub VolumeBar_EndValueChange() Handles VolumeBar.EndValueChange
        wChangeProperty_ValidChange = False
    End Sub

    ''' <summary>
    ''' Saves an undo state, then writes Value_SetDefault to Volume while UpdateProperties is
    ''' suppressed.
    ''' </summary>
    Private Sub VolumeBar_SetDefaultValue() Handles VolumeBar.SetDefaultValue

        AudioChannel.SaveUndoState("Volume to 0 dB", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.VolumeSetDefault, 0, False)

        Me.CancelUpdateProperties = True
        AudioChannel.Volume = AudioChannel.Value_SetDefault
        Me.CancelUpdateProperties = False

    End Sub

    ''' <summary>
    ''' Opens a volume gesture: a new change ID, the bar's value before the drag, and the valid flag
    ''' set.
    ''' </summary>
    Private Sub VolumeBar_StartValueChange() Handles VolumeBar.StartValueChange
        wChangeProperty_ChangeID = (wChangeProperty_ChangeID + 1) And 65535
        wChangeProperty_StartValue = VolumeBar.Value
        wChangeProperty_ValidChange = True
    End Sub

    ''' <summary>
    ''' Saves an undo state before each volume value, and suppresses UpdateProperties while writing
    ''' so the bar being dragged is not reset.
    ''' </summary>
    Private Sub VolumeBar_ValueChanged(ByVal NewValue As Double) Handles VolumeBar.ValueChanged

        AudioChannel.SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.VolumeChange, 0, False)

        Me.CancelUpdateProperties = True
        AudioChannel.Volume = (NewValue)
        Me.CancelUpdateProperties = False

    End Sub

    ''' <summary>
    ''' Closes the pan gesture opened by PanControl_StartValueChange.
    ''' </summary>
    Private Sub PanControl_EndValueChange() Handles PanControl.EndValueChange
        wChangeProperty_ValidChange = False
    End Sub

    Private Sub PanControl_SetDefaultValue() Handles PanControl.SetDefaultValue

        AudioChannel.SaveUndoState("Set stereo pan to center", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.PanSetDefault, 0, False)

        Me.CancelUpdateProperties = True
        AudioChannel.Pan = AudioChannel.Value_SetDefault
        Me.CancelUpdateProperties = False

    End Sub

    ''' <summary>
    ''' Opens a pan gesture the same way as VolumeBar_StartValueChange.
    ''' </summary>
    Private Sub PanControl_StartValueChange() Handles PanControl.StartValueChange
        wChangeProperty_ChangeID = (wChangeProperty_ChangeID + 1) And 65535
        wChangeProperty_StartValue = PanControl.Value
        wChangeProperty_ValidChange = True
    End Sub

    Private Sub PanControl_ValueChanged(ByVal NewValue As Double) Handles PanControl.ValueChanged

        AudioChannel.SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, UndoActionsENUM.PanChanged, 0, False)

        Me.CancelUpdateProperties = True
        AudioChannel.Pan = (NewValue)
        Me.CancelUpdateProperties = False
    End Sub

    Private Sub btnPhase_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnPhase.Click
        Me.AudioChannel.PhaseInvert = Me.btnPhase.UsingDefaultColor
    End Sub

    ''' <summary>
    ''' Cycles the mode through 0, 1, 2 and back to 0; for example mode 2 gives (2 + 1) Mod 3 = 0.
    ''' </summary>
    Private Sub btnAutoMode_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnAutoMode.Click
        Dim Val As Integer = (Me.AudioChannel.AutomationMode + 1) Mod 3

        Me.AudioChannel.AutomationMode = Val
    End Sub

    ''' <summary>
    ''' Sends the changed panel's data to the channel, then reloads the panel from a Clone of
    ''' AudioChannel.AuxData(AuxID). The panel then shows what the channel kept and holds its own
    ''' copy.
    ''' </summary>
    Private Sub AuxPanel_SettingsChanged(ByVal AuxID As Object)
        Dim ctrl As GFControlClass
        Dim Pnl As GFAuxPanel

        For Each ctrl In Me.InsertsAuxContainer.GetChildControls
            If TypeOf (ctrl) Is GFAuxPanel Then

                Pnl = ctrl

                If Pnl.AuxData.ID = AuxID Then

                    Me.AudioChannel.ChangeAuxSettings(AuxID, Pnl.AuxData)
                    Pnl.AuxData = AudioChannel.AuxData(AuxID).Clone

                    Pnl.Update()
                    Pnl.Redraw()
                    Exit For
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Turns the insert panel's current order and bypass flags into a list for the channel. Only
    ''' ID, position (InsertNumber) and Bypass carry information; Name is set to "-".
    ''' </summary>
    Private Sub PassInsertListToHost()
        Dim KeyList As New List(Of iAudioChannelDefinitions.InsertDataClass)
        Dim Key As iAudioChannelDefinitions.InsertDataClass, Itm As GFInsertPanel.InsertObj
        Dim idx As Integer

        For idx = 0 To Me.InsertPanel.InsertList.Count - 1
            Itm = Me.InsertPanel.InsertList.Item(idx)

            Key = New iAudioChannelDefinitions.InsertDataClass
            Key.ID = Itm.ID
            Key.Name = "-"
            Key.InsertNumber = idx
            Key.Bypass = Itm.Bypass

            KeyList.Add(Key)
            Itm = Nothing
        Next

        If Me.AudioChannel.ChangeInsertSettings(KeyList) = False Then
            ' Hubo problemas al modificar la lista de inserts'
            Me.AudioChannel_UpdateAllInserts()
            Me.InsertPanel.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Saves the undo state before the new bypass state is sent to the channel.
    ''' </summary>
    Private Sub InsertPanel_EffectBypassChanged(ByVal EffID As Object, ByVal Bypass As Boolean) Handles InsertPanel.EffectBypassChanged
        AudioChannel.SaveUndoState(Settings.InsertCaption & " bypass status", UndoStateTypeENUM.FxList, UndoActionsENUM.EffectBypassChanged, AudioChannelController.InsertCtrlHeight, False)

        Me.PassInsertListToHost()
    End Sub

    ''' <summary>
    ''' Opens the channel's insert menu at the insert panel's last mouse-up position.
    ''' </summary>
    Private Sub InsertPanel_EffectShowContextMenu(ByVal EffID As Object) Handles InsertPanel.EffectShowContextMenu
        Me.AudioChannel.ShowInsertContextMenu(EffID, FindContainer(), Me.InsertPanel.MouseUpX, Me.InsertPanel.MouseUpY)
    End Sub

    Private Sub InsertPanel_EffectShowWindow(ByVal EffID As Object) Handles InsertPanel.EffectShowWindow
        Me.AudioChannel.ShowInsertGUI(EffID)
    End Sub

    ''' <summary>
    ''' Saves the undo state before the reordered list is sent to the channel.
    ''' </summary>
    Private Sub InsertPanel_ListOrderChanged() Handles InsertPanel.ListOrderChanged
        AudioChannel.SaveUndoState(Settings.InsertCaption & " order change", UndoStateTypeENUM.FxList, UndoActionsENUM.FxOrderChanged, _
                                   AudioChannelController.InsertCtrlHeight, False)

        Me.PassInsertListToHost()
    End Sub

    Private Sub InsertPanel_ShowWorkAreaContextMenu() Handles InsertPanel.ShowWorkAreaContextMenu
        Me.AudioChannel.ShowInsertWorkAreaContextMenu(FindContainer(), Me.InsertPanel.MouseUpX, Me.InsertPanel.MouseUpY)
    End Sub

    ''' <summary>
    ''' Refreshes aux, then inserts, then the property controls, then the VU meter mode.
    ''' </summary>
    Private Sub AudioChannel_UpdateALL() Handles AudioChannel.UpdateALL
        AudioChannel_UpdateAllAux()
        AudioChannel_UpdateAllInserts()
        AudioChannel_UpdateProperties()
        AudioChannel_UpdateVUMeterMode(Me)

    End Sub

    ''' <summary>
    ''' Public entry point for the same complete refresh the channel triggers with UpdateALL.
    ''' </summary>
    Public Sub UpdateAllProperties()
        AudioChannel_UpdateALL()
    End Sub

    ''' <summary>
    ''' Click arguments carry the button as a KeyEventArgs; only a right click opens the aux menu,
    ''' at the click position.
    ''' </summary>
    Private Sub InsertsAuxContainer_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs) Handles InsertsAuxContainer.Click
        If Button.KeyCode = Keys.RButton Then
            AudioChannel.ShowAuxWorkAreaContextMenu(FindContainer, X, Y)
        End If
    End Sub

    ''' <summary>
    ''' Shows the record-input levels while the channel is armed for recording and not forced to
    ''' output mode; otherwise shows the output levels.
    ''' </summary>
    Public Sub SetVUMeterValue(ByVal OutputValueLeft As Double, ByVal OutputValueRight As Double, ByVal RECValueLeft As Double, ByVal RECValueRight As Double)
        If AudioChannel.Record And Not (AudioChannel.VU_Meter_AlwaysOutputMode) Then
            VUMeter.SetValue(RECValueLeft, RECValueRight)
        Else
            VUMeter.SetValue(OutputValueLeft, OutputValueRight)
        End If
    End Sub

    ''' <summary>
    ''' For each automated parameter, draws a 4-pixel strip in the automation colour 5 pixels left
    ''' of its control, shortened by one pixel at top and bottom. Example: a volume bar at
    ''' (60,80,140,20) gets a strip at (55,81,4,18).
    ''' </summary>
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim DrawRect As Rectangle
        Dim DrawAutomation As iAutomation = AudioChannel.AutomationInfo

        If DrawAutomation.HasVolumeAutomation Then
            DrawRect = VolumeBar.Rect
            DrawRect.Offset(-5, 1)
            DrawRect.Width = 4
            DrawRect.Height -= 2
            Using AutoBrush As New SolidBrush(DrawAutomation.VolumeColor)
                e.Graphics.FillRectangle(AutoBrush, DrawRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, DrawRect)
        End If


        If DrawAutomation.HasPanAutomation Then
            DrawRect = PanControl.Rect
            DrawRect.Offset(-5, 1)
            DrawRect.Width = 4
            DrawRect.Height -= 2
            Using AutoBrush As New SolidBrush(DrawAutomation.PanColor)
                e.Graphics.FillRectangle(AutoBrush, DrawRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, DrawRect)
        End If


        If DrawAutomation.HasTrimAutomation Then
            DrawRect = btnTrim.Rect
            DrawRect.Offset(-5, 1)
            DrawRect.Width = 4
            DrawRect.Height -= 2
            Using AutoBrush As New SolidBrush(DrawAutomation.TrimColor)
                e.Graphics.FillRectangle(AutoBrush, DrawRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, DrawRect)
        End If
    End Sub

    ''' <summary>
    ''' Disables only the controls whose parameter has automation; StopPlayback re-enables all three
    ''' regardless.
    ''' </summary>
    Private Sub AudioChannel_StartPlayback() Handles AudioChannel.StartPlayback
        If AudioChannel.AutomationInfo.HasVolumeAutomation Then
            Me.VolumeBar.Enabled = False
        End If
        If AudioChannel.AutomationInfo.HasPanAutomation Then
            Me.PanControl.Enabled = False
        End If
        If AudioChannel.AutomationInfo.HasTrimAutomation Then
            Me.btnTrim.Enabled = False
        End If
    End Sub

    Private Sub AudioChannel_StopPlayback() Handles AudioChannel.StopPlayback
        Me.VolumeBar.Enabled = True
        Me.PanControl.Enabled = True
        Me.btnTrim.Enabled = True
    End Sub

    ''' <summary>
    ''' During automation updates, refreshes only the controls of automated parameters, leaving the
    ''' rest as they are.
    ''' </summary>
    Sub UpdateAutomatedProperties() Handles AudioChannel.UpdateAutomatedProperties
        If AudioChannel.AutomationInfo.HasVolumeAutomation Then
            VolumeBar.Value = AudioChannel.Volume
            VolumeBar.Redraw()
        End If
        If AudioChannel.AutomationInfo.HasPanAutomation Then
            PanControl.Value = AudioChannel.Pan
            PanControl.Redraw()
        End If
        If AudioChannel.AutomationInfo.HasTrimAutomation Then
            btnTrim.Text = Format(AudioChannel.Trim, "#0.0 dB")
            btnTrim.Redraw()
        End If
    End Sub

    Private Sub AudioChannel_UpdateTitleBar() Handles AudioChannel.UpdateTitleBar
        Me.lblName.Text = AudioChannel.ChannelName
    End Sub

    ''' <summary>
    ''' The panels and labels forward only left releases, so clicking empty space selects the
    ''' channel while right-click menus stay tied to the title bar.
    ''' </summary>
    Private Sub SignalSettingsContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SignalSettingsContainer.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    Private Sub InOutSettingsContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InOutSettingsContainer.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    Private Sub InsertsAuxContainer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles InsertsAuxContainer.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    Private Sub lbls_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblIn.MouseUp, lblOut.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same condition as SetVUMeterValue: a reddish background marks the meter as showing
    ''' record input.
    ''' </summary>
    Private Sub AudioChannel_UpdateVUMeterMode(ByVal Sender As Object) Handles AudioChannel.UpdateVUMeterMode
        If AudioChannel.Record And Not (AudioChannel.VU_Meter_AlwaysOutputMode) Then
            VUMeter.BackColor = Color.FromArgb(255, 192, 112, 112)
        Else
            VUMeter.BackColor = VUMeter.DefaultBackColor
        End If
        VUMeter.Redraw()
    End Sub

    ''' <summary>
    ''' A right click on the meter toggles between record-input and always-output display.
    ''' </summary>
    Private Sub VUMeter_RightClicked() Handles VUMeter.RightClicked
        AudioChannel.VU_Meter_AlwaysOutputMode = Not AudioChannel.VU_Meter_AlwaysOutputMode
    End Sub

    Private Sub lblVol_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblVol.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    Private Sub lblTrim_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTrim.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub

    Private Sub lblEffects_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblEffects.MouseUp
        If e.Button = MouseButtons.Left Then
            lblName_MouseUp(sender, e)
        End If
    End Sub


    ''' <summary>
    ''' Exposes the strip's rectangle to iChannelController.
    ''' </summary>
    Public Property ControllerRect() As Rectangle Implements iChannelController.ControllerRect
        Get
            Return Rect
        End Get
        Set(ByVal value As Rectangle)
            Rect = value
        End Set
    End Property

    ''' <summary>
    ''' The same value as the floor of GetPreviousHeight.
    ''' </summary>
    Public ReadOnly Property MinimumHeight() As Integer Implements iChannelController.MinimumHeight
        Get
            Return HeightSmall
        End Get
    End Property

End Class
