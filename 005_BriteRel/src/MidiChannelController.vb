' Draws and runs one MIDI channel strip: a coloured title bar with the name and M/S/R/L buttons,
' an in/out row, a signal panel and an instrument panel, stacked top to bottom. It binds two ways
' to MidiChannel. Clicks, sliders and menus write to the channel, and the channel's Update*,
' Resize and playback events push values back into the widgets. Height moves between four preset
' steps through GetNextHeight/GetPreviousHeight, and ResizeVertical lays the panels out for the
' current height. Title-bar presses select the channel, detect double clicks or start a drag-move,
' and a press on the bottom edge starts a vertical resize.
Imports BriteRel.iAudioChannelDefinitions
Imports System.Drawing.Drawing2D


Partial Public Class MidiChannelController
    Inherits GFControlClass
    Implements iChannelController


#Region "Variable Declarations"

    ''' <summary>
    ''' Strip width at 96 DPI; Width and Created pass it through DpiX so the strip scales with the
    ''' display.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 215
    ''' <summary>
    ''' Panel width, unscaled; with panels placed at X = 1 it ends at 215, which is the strip's 96
    ''' DPI width.
    ''' </summary>
    Private Const PanelsWidth As Integer = 214

    ''' <summary>
    ''' The model this strip shows. Created reads ShowInput, ShowRecordButton and ChannelName from
    ''' it, so it must be assigned before Created runs; WithEvents lets the Handles methods below
    ''' receive its events.
    ''' </summary>
    Public WithEvents MidiChannel As iMidiChannel

    ''' <summary>
    ''' The three panels stack as in/out, signal, then instrument; ResizeVertical positions them and
    ''' decides which are visible.
    ''' </summary>
    Private SignalSettingsContainer As New GFPanel
    Private InstrumentSettingsContainer As New GFPanel
    Private InOutSettingsContainer As New GFPanel
    Private WithEvents VelocityBar As GFHTrackBar
    Private WithEvents btnPan As GFButton
    Private WithEvents btnAutoMode As GFButton
    Private WithEvents VolumeBar As GFHTrackBar
    Private WithEvents TransposeBar As New GFHTrackBar
    Private WithEvents PanControl As GFPanControl

    Private WithEvents btnMute As GFButton
    Private WithEvents btnSolo As GFButton
    Private WithEvents btnRec As GFButton
    Private WithEvents btnMonitor As GFButton
    Private WithEvents btnPatch As GFButton
    Private WithEvents btnBank As GFButton
    Private WithEvents btnOuputChannel As GFButton

    Private WithEvents lblName As GFLabel
    Private WithEvents lblNumber As GFLabel

    Private WithEvents btnIn As GFButton
    Private WithEvents btnOut As GFButton

    ''' <summary>
    ''' Held in container coordinates: Create_TopToolbar offsets it by Rect.X/Rect.Y and
    ''' Handler_OffsetRectangle keeps it in step, so mouse hit tests and painting can use it
    ''' directly.
    ''' </summary>
    Private TitleBarRect As Rectangle
    Private TitleColorBrush As SolidBrush
    Private BackColorBrush As SolidBrush
    ''' <summary>
    ''' -1 means no brushes have been built yet, so the first CreateColorsBrush call always creates
    ''' them.
    ''' </summary>
    Private PrevColor As Integer = -1    'Cache the colour we created stuff for
    ''' <summary>
    ''' Replaced by a vertical gradient in utilInitSelectedBrush whenever the title bar rectangle
    ''' moves or scales.
    ''' </summary>
    Private SelectTitleBarBrush As Brush = New SolidBrush(Color.FromArgb(100, Color.White)) 'Brush for titlebar when in selected state

    Private wChangeProperty_StartValue As Double
    Private wChangeProperty_ChangeID As Integer
#End Region


#Region "Show/Hide Properties"

    ''' <summary>
    ''' Current change counter; it only advances when ChangeProperty_StartValue is read.
    ''' </summary>
    Public ReadOnly Property ChangeProperty_ChangeID() As Double
        Get
            Return wChangeProperty_ChangeID
        End Get
    End Property

    Public ReadOnly Property ChangeProperty_StartValue() As Double
        Get
            ' Reading the start value bumps the ID and masks it to 17 bits, so it wraps: 131071 +
            ' 1 = 131072, And &H1FFFF gives 0.
            wChangeProperty_ChangeID = (wChangeProperty_ChangeID + 1) And &H1FFFF ' 17 bits
            Return wChangeProperty_StartValue
        End Get
    End Property
#End Region

#Region "Dimensions and Sizes"

    ''' <summary>
    ''' Returns the first preset height, smallest first, that is more than 10 pixels above the
    ''' current height. With presets 50/120/350/450 and a current height of 125, 350 is chosen
    ''' because 350 &gt; 135. Nothing qualifies at or near the top, so the result falls back to
    ''' HeightHuge.
    ''' </summary>
    Public Function GetNextHeight() As Integer
        Dim MinDiff As Integer = 10
        Dim h As Integer = Rect.Height
        Dim NewH As Integer = 0
        Dim Deltah As Integer
        Dim TotalSteps As Integer = 3
        Dim n As Integer

        For n = 0 To TotalSteps
            Deltah = HeightByIndex(n)
            If Deltah > h + MinDiff Then
                NewH = Deltah
                Exit For
            End If
        Next

        If NewH = 0 Then NewH = HeightHuge

        Return NewH
    End Function

    ''' <summary>
    ''' Mirror of GetNextHeight: scans from the largest preset down for one more than 10 pixels
    ''' below the current height. With presets 50/120/350/450 at 125, 120 is skipped (not below 115)
    ''' and 50 is returned; with none found it falls back to HeightSmall.
    ''' </summary>
    Public Function GetPreviousHeight() As Integer
        Dim MinDiff As Integer = 10
        Dim h As Integer = Rect.Height
        Dim NewH As Integer = 0
        Dim Deltah As Integer
        Dim TotalSteps As Integer = 3
        Dim n As Integer

        For n = TotalSteps To 0 Step -1
            Deltah = HeightByIndex(n)
            If Deltah < h - MinDiff Then
                NewH = Deltah
                Exit For
            End If
        Next

        If NewH = 0 Then NewH = HeightSmall

        Return NewH
    End Function

    ''' <summary>
    ''' Default indexed property mapping steps 0..3 to the four preset heights; any other index
    ''' yields HeightSmall.
    ''' </summary>
    Default Public ReadOnly Property HeightByIndex(ByVal Index As Integer) As Integer
        Get
            Select Case Index
                Case 0 : Return HeightSmall
                Case 1 : Return HeightMedium
                Case 2 : Return HeightLarge
                Case 3 : Return HeightHuge
            End Select

            Return HeightSmall
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return DpiX(WidthDPI96)
        End Get
    End Property

    Public ReadOnly Property HeightSmall() As Integer
        Get
            ' Title bar, half the in/out row and 14 more. VB's / produces a Double that is rounded
            ' back to Integer, so a 24-pixel row adds 12: 24 + 12 + 14 = 50 when DpiY leaves
            ' values unchanged.
            Dim h As Integer = TitleBarRect.Height + InOutSettingsContainer.Rect.Height / 2 + DpiY(14)
            Return h
        End Get
    End Property

    Public ReadOnly Property HeightMedium() As Integer
        Get
            ' Title bar, in/out row and signal panel, plus 2; this is just over the sum that
            ' ResizeVertical uses to show all three panels.
            Dim h As Integer = TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(2)
            Return h
        End Get
    End Property

    Public ReadOnly Property HeightLarge() As Integer
        Get
            ' Same as medium, with 8 + 200 scaled pixels left for the instrument panel; HeightHuge
            ' gives it 300 instead.
            Dim h As Integer = TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(200)
            Return h
        End Get
    End Property

    Public ReadOnly Property HeightHuge() As Integer
        Get
            Dim h As Integer = TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height + DpiY(8) + DpiY(300)
            Return h
        End Get
    End Property

    ''' <summary>
    ''' Three layouts chosen by comparing the height with title + in/out + signal. Taller: all
    ''' panels are stacked one pixel apart and the instrument panel stretches to the strip's bottom.
    ''' Shorter: the signal panel moves directly under the title bar and the other two are hidden.
    ''' Exactly equal: in/out and signal are shown and the instrument panel is hidden.
    ''' </summary>
    Public Sub ResizeVertical()
        If Rect.Height > TitleBarRect.Height + InOutSettingsContainer.Rect.Height + SignalSettingsContainer.Rect.Height Then
            InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InOutSettingsContainer.Visible = True
            SignalSettingsContainer.SetRectangleTop(InOutSettingsContainer.Rect.Bottom + 1)
            InstrumentSettingsContainer.SetRectangleTop(SignalSettingsContainer.Rect.Bottom + 1)
            InstrumentSettingsContainer.Rect.Height = Rect.Height - (InstrumentSettingsContainer.Rect.Top - Rect.Top)
            InstrumentSettingsContainer.Visible = True

        ElseIf Rect.Height < TitleBarRect.Height + SignalSettingsContainer.Rect.Height + InOutSettingsContainer.Rect.Height Then
            SignalSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InstrumentSettingsContainer.Visible = False
            InOutSettingsContainer.Visible = False
        Else
            InOutSettingsContainer.SetRectangleTop(TitleBarRect.Bottom + 1)
            InOutSettingsContainer.Visible = True
            SignalSettingsContainer.SetRectangleTop(InOutSettingsContainer.Rect.Bottom + 1)
            InstrumentSettingsContainer.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The gradient brush is fixed to the rectangle it was built from, so it is rebuilt after the
    ''' title bar moves or the highlight would be painted from the old position.
    ''' </summary>
    Public Overrides Sub Handler_OffsetRectangle(ByVal addX As Integer, ByVal addY As Integer)
        TitleBarRect.Offset(addX, addY)
        utilInitSelectedBrush()
    End Sub
#End Region

#Region "Handlers"


    ''' <summary>
    ''' Left empty; title-bar clicks are handled on mouse-up instead.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Presses on the title bar outside the label reach the same click logic as presses on the
        ' label, sharing its double-click state.
        If TitleBarRect.Contains(e.X, e.Y) Then lblName_MouseUp(sender, e)
    End Sub

    Private Sub lblName_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseUp
        ' Static locals keep the last single click's time and position between calls, for this
        ' instance, across both routes into this method.
        Static DoubleClickTime As Integer = 0, mousex As Integer = 0, mousey As Integer = 0
        ' The container ends a press it loses focus during (a dialog opened by the double-click)
        ' without event arguments.
        If e Is Nothing Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then

            ' A second left click counts as a double click only if it arrives within the system
            ' double-click time of the recorded click.
            If SystemInformation.DoubleClickTime > Environment.TickCount - DoubleClickTime Then
                Dim ClickRect As Rectangle, Sz As Size
                Sz = SystemInformation.DoubleClickSize
                ' Box of the system double-click size centred on the previous click: a 4x4 size
                ' around (100, 10) gives Rectangle(98, 8, 4, 4).
                ClickRect = New Rectangle(mousex - Sz.Width / 2, mousey - Sz.Height / 2, Sz.Width, Sz.Height)
                If ClickRect.Contains(e.X, e.Y) Then

                    'Call event handler
                    MidiChannel.TitleBarDoubleClick()
                    ' Clearing the time means a third quick click starts afresh instead of firing
                    ' a second double click; exiting also skips the selection changes below.
                    DoubleClickTime = 0

                    Exit Sub
                End If
            End If

            ' Ctrl toggles only this channel. Shift hands range selection to whoever handles
            ' SelectChannel_ShiftModifier, passing this channel's ID. A plain click makes this the
            ' only selected channel.
            If IsCtrlKeyPressed() Then
                'Toggle selection state 
                MidiChannel.Selected = Not MidiChannel.Selected
            ElseIf IsShiftKeyPressed() Then
                RaiseEvent SelectChannel_ShiftModifier(MidiChannel.ID)
            Else
                'If user clicks on titlebar then..
                'Clear selection of other channels 
                MidiChannel.ClearChannelSelection()

                'Make this channel selected
                MidiChannel.Selected = True
            End If

            'note time for DoubleClickTimer handling above
            mousex = e.X
            ' Recorded only on the single-click path, so a double click is always measured against
            ' the preceding plain click.
            mousey = e.Y
            DoubleClickTime = Environment.TickCount
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

            ' Right clicks are passed to the channel, which decides what to show.
            MidiChannel.TitleBarRightClick()

        End If
    End Sub

    ''' <summary>
    ''' Paints the darker body, then the title colour, then a translucent white highlight when
    ''' selected, then a black border. Clipping is reset first so the whole strip can be filled, and
    ''' set to Rect afterwards.
    ''' </summary>
    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics
        Dim r As Rectangle
        g = e.Graphics

        g.ResetClip()

        ' Brushes are rebuilt only when the channel's colour index changes, not on every paint.
        CreateColorsBrush()
        g.FillRectangle(BackColorBrush, Rect)
        g.FillRectangle(TitleColorBrush, TitleBarRect)

        If MidiChannel.Selected Then
            r = TitleBarRect
            g.FillRectangle(SelectTitleBarBrush, r)
        End If

        g.DrawRectangle(Pens.Black, Rect)


        e.Graphics.SetClip(Rect)
        g = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Title colour is Color2 of the palette entry for TitleColorIndex; the body uses the same
    ''' colour with -50 added to each RGB channel, so (200, 150, 100) goes to (150, 100, 50).
    ''' </summary>
    Private Sub CreateColorsBrush()
        If MidiChannel.TitleColorIndex <> PrevColor Then
            ' Both brushes are always created together, so checking one is enough before disposing
            ' the pair.
            If TitleColorBrush IsNot Nothing Then TitleColorBrush.Dispose() : BackColorBrush.Dispose()
            TitleColorBrush = New SolidBrush(GFColor.GetColorObj(MidiChannel.TitleColorIndex).Color2)
            BackColorBrush = New SolidBrush(ColorsUtil.AddRGB(TitleColorBrush.Color, -50, -50, -50))
            PrevColor = MidiChannel.TitleColorIndex
        End If
    End Sub

    ''' <summary>
    ''' Order matters: the width is needed by the title bar layout, and TitleBarRect.Bottom by the
    ''' in/out row. The widgets must exist before UpdateProperties fills them, and the highlight
    ''' brush needs the final title bar rectangle.
    ''' </summary>
    Protected Overrides Sub Created()
        Rect.Width = DpiX(WidthDPI96)
        Create_TopToolbar()
        Create_InOutContainer()
        Create_SignalSettingsContainer()
        Create_InstrumentSettingsContainer()
        Me.MidiChannel_UpdateProperties()
        Me.utilInitSelectedBrush()
    End Sub

    Private Sub Create_InOutContainer()
        Dim lblIn As GFLabel
        Dim lblOut As GFLabel
        Dim fnt As Font
        With InOutSettingsContainer
            .Rect.Width = PanelsWidth
            .Rect.Height = 24
            ' Top relative to the strip: TitleBarRect is already in container coordinates here, so
            ' subtracting Rect.Top leaves the title bar height.
            .Rect.Y = TitleBarRect.Bottom - Rect.Top
            .Rect.X = 1
        End With

        Me.AddControl(InOutSettingsContainer, True)

        btnIn = New GFButton
        btnOut = New GFButton

        ' One 12-pixel font object is shared by both labels.
        fnt = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)

        lblIn = New GFLabel
        lblOut = New GFLabel

        lblIn.Font = fnt
        lblOut.Font = fnt

        lblIn.Text = "In"
        lblOut.Text = "Out"

        With lblIn
            .Rect.X = 2
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 20
        End With

        With lblOut
            ' Row layout at 96 DPI: "In" 2..22, input button 20..100, "Out" 104..128, output
            ' button 130..210, all within the 214-pixel panel.
            .Rect.X = 104
            .Rect.Y = 4
            .Rect.Height = 18
            .Rect.Width = 24
        End With

        ' The input label and button are created even when hidden, so code that sets btnIn.Text
        ' still has a control to write to.
        If MidiChannel.ShowInput Then InOutSettingsContainer.AddControl(lblIn, False)
        InOutSettingsContainer.AddControl(lblOut, False)

        With btnIn
            .Rect.X = 20
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With

        btnIn.Text = "Input 1"
        btnIn.BackColor1 = Color.LightSteelBlue
        btnIn.BackColor2 = Color.LightSlateGray


        With btnOut
            .Rect.X = 130
            .Rect.Y = 2
            .Rect.Height = 18
            .Rect.Width = 80
        End With

        btnOut.Text = "Output 1"
        btnOut.BackColor1 = Color.LightSteelBlue
        btnOut.BackColor2 = Color.LightSlateGray

        If MidiChannel.ShowInput Then InOutSettingsContainer.AddControl(btnIn, False)
        InOutSettingsContainer.AddControl(btnOut, False)
    End Sub

    ''' <summary>
    ''' Lays the title bar buttons out right to left from the strip's right edge. At a width of 215:
    ''' monitor X = 215 - 20 - 2 = 193, record 171, solo 171 - 20 - 8 = 143, mute 121. The name
    ''' label then spans 2..121, and the 8-pixel gap sets R/L apart from M/S.
    ''' </summary>
    Private Sub Create_TopToolbar()
        Dim lblNumberRect As Rectangle
        Dim fnt As Font
        btnMute = New GFButton
        btnSolo = New GFButton
        btnRec = New GFButton
        btnMonitor = New GFButton
        lblName = New GFLabel
        lblNumber = New GFLabel

        ' Built at the origin with the strip's width, then moved into container coordinates at the
        ' end of this method.
        TitleBarRect.Width = Rect.Width
        TitleBarRect.Height = 24

        fnt = New Font("Arial", 12, FontStyle.Bold, GraphicsUnit.Pixel)

        'Buttons
        lblNumberRect = New Rectangle(0, 2, 20, 20)

        ' Rectangle is a value type, so each button gets its own copy of lblNumberRect to adjust.
        btnMonitor.Rect = lblNumberRect
        btnMonitor.Rect.X = Rect.Width - DpiX(lblNumberRect.Width) - DpiX(2)
        btnMonitor.Text = "L"
        btnMonitor.ToolTip = "Listen to/Monitor Input"
        btnMonitor.Font = fnt

        btnRec.Rect = lblNumberRect
        btnRec.Rect.X = btnMonitor.Rect.X - lblNumberRect.Width - 2
        btnRec.Text = "R"
        btnRec.ToolTip = "Set this channel for recording"
        btnRec.Font = fnt

        btnSolo.Rect = lblNumberRect
        btnSolo.Rect.X = btnRec.Rect.X - lblNumberRect.Width - 8
        btnSolo.Text = "S"
        btnSolo.ToolTip = "Solo channel"
        btnSolo.Font = fnt

        btnMute.Rect = lblNumberRect
        btnMute.Rect.X = btnSolo.Rect.X - lblNumberRect.Width - 2
        btnMute.Text = "M"
        btnMute.ToolTip = "Mute channel"
        btnMute.Font = fnt

        lblName.Font = fnt

        With lblName
            .Rect.X = 2
            .Rect.Y = 2
            .Rect.Height = TitleBarRect.Height - .Rect.Y
            .Rect.Width = btnMute.Rect.X - .Rect.X
        End With

        lblName.Text = MidiChannel.ChannelName
        lblName.TextAlign = ContentAlignment.MiddleLeft

        Me.AddControl(lblName, True)
        ' Record and monitor are positioned even when not added, so solo and mute keep the same
        ' place either way.
        If MidiChannel.ShowRecordButton Then
            Me.AddControl(btnRec, True)
            Me.AddControl(btnMonitor, True)
        End If

        Me.AddControl(btnSolo, True)
        Me.AddControl(btnMute, True)

        TitleBarRect.Offset(Rect.X, Rect.Y)
    End Sub

    ''' <summary>
    ''' After DPI scaling, recomputes the title bar height and the M/S/R left edges from the monitor
    ''' button's scaled position and width with scaled gaps. Each button's top is set to 2 scaled
    ''' pixels below the strip's top in container coordinates, and the highlight brush is rebuilt
    ''' for the new title bar size.
    ''' </summary>
    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        TitleBarRect.Height = DpiY(TitleBarRect.Height)

        btnRec.SetRectangleLeft(btnMonitor.Rect.X - btnMonitor.Rect.Width - DpiX(2))
        btnSolo.SetRectangleLeft(btnRec.Rect.X - btnMonitor.Rect.Width - DpiX(8))
        btnMute.SetRectangleLeft(btnSolo.Rect.X - btnMonitor.Rect.Width - DpiX(2))
        btnMonitor.SetRectangleTop(DpiY(2) + Rect.Y)
        btnRec.SetRectangleTop(DpiY(2) + Rect.Y)
        btnSolo.SetRectangleTop(DpiY(2) + Rect.Y)
        btnMute.SetRectangleTop(DpiY(2) + Rect.Y)

        Me.utilInitSelectedBrush()
    End Sub

    Private Sub utilInitSelectedBrush()
        Dim R As Rectangle
        R = TitleBarRect
        ' Vertical white gradient from alpha 230 at the top to 180 at the bottom, spanning exactly
        ' the title bar.
        SelectTitleBarBrush = New LinearGradientBrush(R, Color.FromArgb(230, Color.White), Color.FromArgb(180, Color.White), Drawing2D.LinearGradientMode.Vertical)
    End Sub

#End Region

    Sub New()
        Name = "AudioChannelController"
        ' Turns on DPI scaling, which DpiX and DpiY check.
        ManageDPI = True

    End Sub

    ''' <summary>
    ''' Scales through DPI.ScaleY only while ManageDPI is set; otherwise the value passes through
    ''' unchanged.
    ''' </summary>
    Private Function DpiY(ByVal value As Integer) As Integer
        If Me.ManageDPI Then
            Return DPI.ScaleY(value)
        Else
            Return value
        End If
    End Function

    Private Function DpiX(ByVal value As Integer) As Integer
        If Me.ManageDPI Then
            Return DPI.ScaleX(value)
        Else
            Return value
        End If
    End Function

    Private Sub MidiChannel_Resize() Handles MidiChannel.Resize
        ' A model-side resize re-runs the panel layout for the new height.
        Me.ResizeVertical()
    End Sub

    ''' <summary>
    ''' For each automated parameter, draws a 4-pixel marker in the automation colour just left of
    ''' its control, with a dim gray outline. A volume bar at (60, 40, 100, 20) gets its marker at
    ''' (55, 41, 4, 18).
    ''' </summary>
    Public Overrides Sub Handler_PaintForeground(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim AutoInfo As iAutomation
        Dim AutoRect As Rectangle
        Dim OffsetX As Integer = -5
        Dim OffsetY As Integer = 1

        AutoInfo = MidiChannel.AutomationInfo

        If AutoInfo.HasVolumeAutomation Then
            AutoRect = VolumeBar.Rect
            AutoRect.Offset(OffsetX, OffsetY)
            AutoRect.Width = 4
            AutoRect.Height = AutoRect.Height - 2
            ' A brush is created and disposed on every paint because each colour comes from the
            ' automation info.
            Using AutoBrush As New SolidBrush(AutoInfo.VolumeColor)
                e.Graphics.FillRectangle(AutoBrush, AutoRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AutoRect)
        End If

        If AutoInfo.HasPanAutomation Then
            AutoRect = PanControl.Rect
            AutoRect.Offset(OffsetX, OffsetY)
            AutoRect.Width = 4
            AutoRect.Height = AutoRect.Height - 2
            Using AutoBrush As New SolidBrush(AutoInfo.PanColor)
                e.Graphics.FillRectangle(AutoBrush, AutoRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AutoRect)
        End If

        If AutoInfo.HasVelocityAutomation Then
            AutoRect = VelocityBar.Rect
            AutoRect.Offset(OffsetX, OffsetY)
            AutoRect.Width = 4
            AutoRect.Height = AutoRect.Height - 2
            Using AutoBrush As New SolidBrush(AutoInfo.VelocityColor)
                e.Graphics.FillRectangle(AutoBrush, AutoRect)
            End Using
            e.Graphics.DrawRectangle(Pens.DimGray, AutoRect)
        End If

        AutoInfo = Nothing

    End Sub


    ''' <summary>
    ''' Copies the model's state into the title bar, in/out and signal widgets. Each toggle button's
    ''' colour shows its state, with the default colour meaning off. Only the area from the title
    ''' bar top to the signal panel bottom is invalidated; instrument widgets are refreshed by
    ''' MidiChannel_UpdateInstrumentSettings.
    ''' </summary>
    Private Sub MidiChannel_UpdateProperties() Handles MidiChannel.UpdateProperties
        Dim r As Rectangle
        With MidiChannel

            ' A mode outside these three cases leaves the button text unchanged.
            Select Case .AutomationMode
                Case AutomationMode_Enum.Both : btnAutoMode.Text = "Both"
                Case AutomationMode_Enum.Read : btnAutoMode.Text = "Read"
                Case AutomationMode_Enum.Write : btnAutoMode.Text = "Write"
            End Select

            lblName.Text = .ChannelName
            btnIn.Text = .InputName
            btnOut.Text = .OutputName

            btnSolo.SetColor(IIf(.Solo, GFButton.GFButtonColor.Green, GFButton.GFButtonColor.Default))
            btnMute.SetColor(IIf(.Mute, GFButton.GFButtonColor.Yellow, GFButton.GFButtonColor.Default))
            btnRec.SetColor(IIf(.Record, GFButton.GFButtonColor.Red, GFButton.GFButtonColor.Default))
            btnMonitor.SetColor(IIf(.MonitorInput, GFButton.GFButtonColor.SkyBlue, GFButton.GFButtonColor.Default))

            PanControl.Value = .Pan
            VolumeBar.Value = .Volume
            VelocityBar.Value = .Velocity
        End With

        'invalidate the region only 
        r = Rect
        ' Height covers title bar, in/out row and signal panel, leaving the instrument panel out
        ' of the repaint.
        r.Height = SignalSettingsContainer.Rect.Bottom - TitleBarRect.Top

        FindContainer.Invalidate(r)
    End Sub

    Private Sub btnMonitor_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMonitor.Click
        ' Default colour means the feature is off, so the click asks for it on, and vice versa;
        ' the colour changes when UpdateProperties runs. Mute, solo and record below work the same
        ' way.
        MidiChannel.MonitorInput = btnMonitor.UsingDefaultColor
    End Sub

    Private Sub btnMute_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnMute.Click
        MidiChannel.Mute = btnMute.UsingDefaultColor
    End Sub

    Private Sub btnSolo_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnSolo.Click
        MidiChannel.Solo = btnSolo.UsingDefaultColor
    End Sub

    Private Sub btnRec_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnRec.Click
        MidiChannel.Record = btnRec.UsingDefaultColor
    End Sub

    ''' <summary>
    ''' Opens the input menu at the button's bottom-left corner in container coordinates; the text
    ''' changes only when the menu reports a choice. The output, bank, patch and MIDI channel
    ''' buttons below follow the same pattern.
    ''' </summary>
    Private Sub btnIn_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnIn.Click
        Dim CC As GFControlContainer
        Dim X As Integer
        Dim Y As Integer

        CC = Me.FindContainer
        X = btnIn.Rect.Left
        Y = btnIn.Rect.Bottom

        If MidiChannel.ShowInputDeviceMenu(CC, X, Y) Then
            btnIn.Text = MidiChannel.InputName
            btnIn.Redraw()
        End If
    End Sub

    Private Sub btnOut_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnOut.Click
        Dim CC As GFControlContainer
        Dim X As Integer
        Dim Y As Integer

        CC = Me.FindContainer
        X = btnOut.Rect.Left
        Y = btnOut.Rect.Bottom

        If MidiChannel.ShowOutputDeviceMenu(CC, X, Y) Then
            btnOut.Text = MidiChannel.OutputName
            btnOut.Redraw()
        End If
    End Sub

    Private Sub VolumeBar_ValueChanged(ByVal NewValue As Integer) Handles VolumeBar.ValueChanged
        ' An undo state is saved before the value changes, so undo restores the value from before
        ' the drag step; each slider passes its own number (volume 1, pan 2, velocity 3, transpose
        ' 4).
        MidiChannel.SaveUndoState("Volume change", UndoStateTypeENUM.SignalSettings, 1, 0, False)
        MidiChannel.Volume = NewValue
    End Sub


    Private Sub PanControl_ValueChanged(ByVal NewValue As Double) Handles PanControl.ValueChanged
        MidiChannel.SaveUndoState("Pan change", UndoStateTypeENUM.SignalSettings, 2, 0, False)
        MidiChannel.Pan = NewValue
    End Sub

    Private Sub btnAutoMode_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnAutoMode.Click
        Dim A As Integer

        ' Steps through three modes by (mode + 1) Mod 3, so mode 2 goes back to 0.
        A = (MidiChannel.AutomationMode + 1) Mod 3
        MidiChannel.AutomationMode = A
    End Sub

    Private Sub VelocityBar_ValueChanged(ByVal NewValue As Integer) Handles VelocityBar.ValueChanged
        MidiChannel.SaveUndoState("Velocity change", UndoStateTypeENUM.SignalSettings, 3, 0, False)
        MidiChannel.Velocity = NewValue
    End Sub

    Private Sub btnBank_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnBank.Click
        Dim CC As GFControlContainer
        Dim X As Integer
        Dim Y As Integer

        CC = Me.FindContainer
        X = Me.btnBank.Rect.Left
        Y = Me.btnBank.Rect.Bottom

        If MidiChannel.ShowBankMenu(CC, X, Y) Then
            btnBank.Text = MidiChannel.BankText
            btnBank.Redraw()
        End If
    End Sub

    Private Sub btnPatch_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnPatch.Click
        Dim CC As GFControlContainer
        Dim X As Integer
        Dim Y As Integer

        CC = Me.FindContainer
        X = Me.btnPatch.Rect.Left
        Y = Me.btnPatch.Rect.Bottom

        If MidiChannel.ShowPatchMenu(CC, X, Y) Then
            btnPatch.Text = MidiChannel.PatchText
            btnPatch.Redraw()
        End If
    End Sub

    Private Sub TransposeBar_ValueChanged(ByVal NewValue As Integer) Handles TransposeBar.ValueChanged
        MidiChannel.SaveUndoState("Transpose change", UndoStateTypeENUM.MidiInstrumentSettings, 4, 0, False)
        MidiChannel.Transpose = NewValue
    End Sub

    Private Sub AudioChannel_StartPlayback() Handles MidiChannel.StartPlayback
        'Disable all movers
        If MidiChannel.AutomationInfo.HasVolumeAutomation Then VolumeBar.Enabled = False
        ' Only sliders with automation are locked, so during playback they are moved by
        ' UpdateAutomatedProperties rather than by hand.
        If MidiChannel.AutomationInfo.HasPanAutomation Then PanControl.Enabled = False
        If MidiChannel.AutomationInfo.HasVelocityAutomation Then VelocityBar.Enabled = False
    End Sub

    Private Sub AudioChannel_StopPlayback() Handles MidiChannel.StopPlayback

        'Enabled all movers
        VolumeBar.Enabled = True
        ' All three are re-enabled whether or not they were locked at start.
        PanControl.Enabled = True
        VelocityBar.Enabled = True
    End Sub

    ''' <summary>
    ''' Refreshes and redraws only the automated controls, leaving manually set ones untouched.
    ''' </summary>
    Public Sub UpdateAutomatedProperties() Handles MidiChannel.UpdateAutomatedProperties
        If MidiChannel.AutomationInfo.HasVolumeAutomation Then
            VolumeBar.Value = MidiChannel.Volume
            VolumeBar.Redraw()
        End If
        If MidiChannel.AutomationInfo.HasPanAutomation Then
            PanControl.Value = MidiChannel.Pan
            PanControl.Redraw()
        End If
        If MidiChannel.AutomationInfo.HasVelocityAutomation Then
            VelocityBar.Value = MidiChannel.Velocity
            VelocityBar.Redraw()
        End If
    End Sub

    Private Sub MidiChannel_UpdateTitleBar() Handles MidiChannel.UpdateTitleBar
        lblName.Text = MidiChannel.ChannelName
    End Sub

    Private Sub btnOuputChannel_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles btnOuputChannel.Click
        Dim CC As GFControlContainer
        Dim X As Integer
        Dim Y As Integer

        CC = Me.FindContainer
        X = Me.btnOuputChannel.Rect.Left
        Y = Me.btnOuputChannel.Rect.Bottom

        If MidiChannel.ShowOutputMidiChannelMenu(CC, X, Y) Then
            Me.btnOuputChannel.Text = MidiChannel.OutputMidiChannel
            Me.btnOuputChannel.Redraw()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the instrument panel widgets: MIDI output channel, patch, bank and transpose.
    ''' </summary>
    Private Sub MidiChannel_UpdateInstrumentSettings(ByVal Sender As Object) Handles MidiChannel.UpdateInstrumentSettings
        Me.btnOuputChannel.Text = MidiChannel.OutputMidiChannel
        Me.btnOuputChannel.Redraw()

        Me.btnPatch.Text = MidiChannel.PatchText
        Me.btnPatch.Redraw()

        Me.btnBank.Text = MidiChannel.BankText
        Me.btnBank.Redraw()

        Me.TransposeBar.Value = MidiChannel.Transpose
        Me.TransposeBar.Redraw()
    End Sub

    Private Sub MidiChannel_UpdateALL(ByVal Sender As Object) Handles MidiChannel.UpdateALL
        ' A full refresh runs both partial updates: title bar, in/out and signal first, then
        ' instrument.
        MidiChannel_UpdateProperties()
        MidiChannel_UpdateInstrumentSettings(Sender)
    End Sub

    Public Event SelectChannel_ShiftModifier(ByVal ChnID As Long)

#Region "Resize Vertical Mode"

    Public Event BeginVerticalResize(ByVal sender As Object, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' True while the pointer is in the bottom resize band and the container shows the north-south
    ''' cursor.
    ''' </summary>
    Dim ResizeVerticalMode As Boolean

    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If ResizeVerticalMode = True Then
            ' Restores the cursor if the pointer leaves while in the resize band.
            Me.FindContainer.Cursor = Cursors.Default
            ResizeVerticalMode = False
        End If
        MyBase.Handler_MouseLeave(sender, e)
    End Sub

    Public Overrides Function Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal PrevHoverCtrl As GFControlClass) As Boolean

        ' The band is the last DpiY(4) pixels above and including Rect.Bottom: with Bottom = 200
        ' and no scaling, Y from 197 to 200. Inside it the base handling is skipped.
        If (e.Y > Rect.Bottom - DpiY(4)) And e.Y <= Rect.Bottom Then
            If ResizeVerticalMode = False Then
                Me.FindContainer.Cursor = Cursors.SizeNS
                ResizeVerticalMode = True
            End If
            Return True
        End If

        If ResizeVerticalMode = True Then
            Me.FindContainer.Cursor = Cursors.Default
            ResizeVerticalMode = False
        End If

        Return MyBase.Preview_MouseMove(sender, e, PrevHoverCtrl)
    End Function

    Public Overrides Function Preview_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean

        ' A left press in the band raises BeginVerticalResize and leaves resize mode; other
        ' presses fall through to the base handling.
        If ResizeVerticalMode = True Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                RaiseEvent BeginVerticalResize(Me, e)
                ResizeVerticalMode = False
                Return True
            End If
        End If

        Return MyBase.Preview_MouseDown(sender, e)

    End Function

#End Region

#Region "Move Vertical Mode"

    Public Event BeginVerticalMove(ByVal sender As Object, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Armed by a left press on the title bar and disarmed when a move starts or another press
    ''' begins.
    ''' </summary>
    Dim TestMoveChannel As Boolean = False
    Dim MoveChannel_StartX As Integer
    Dim MoveChannel_StartY As Integer

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        'Test if we can move this channel
        TestMoveChannel = False

        If TitleBarRect.Contains(e.X, e.Y) Then lblName_MouseDown(sender, e)

    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Moves are forwarded only while a title-bar press is pending.
        If TestMoveChannel Then lblName_MouseMove(sender, e)
    End Sub

    Private Sub lblName_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseDown

        'Test if we can move this channel
        If e.Button = Windows.Forms.MouseButtons.Left Then
            TestMoveChannel = True
            MoveChannel_StartX = e.X
            MoveChannel_StartY = e.Y
        Else
            TestMoveChannel = False
        End If
    End Sub

    Private Sub lblName_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblName.MouseMove
        ' Drag threshold in pixels, scaled per axis. From a start of (50, 10), a move to (59, 10)
        ' gives |9| > 8 and starts the move.
        Dim Delta As Integer = 8

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If TestMoveChannel Then
                'Test if mouse has moved enough to move the channel
                If Math.Abs(e.X - MoveChannel_StartX) > DpiX(Delta) OrElse _
                        Math.Abs(e.Y - MoveChannel_StartY) > DpiY(Delta) Then
                    RaiseEvent BeginVerticalMove(Me, e)
                    ' Disarmed after raising, so BeginVerticalMove fires once per press.
                    TestMoveChannel = False
                End If
            End If
        End If
    End Sub
#End Region

#Region " iChannelController implementation "

    Public Property ControllerRect() As System.Drawing.Rectangle Implements iChannelController.ControllerRect
        Get
            ' Exposes the strip's Rect directly, so setting it moves the strip without moving
            ' TitleBarRect.
            Return Rect
        End Get
        Set(ByVal value As System.Drawing.Rectangle)
            Rect = value
        End Set
    End Property

    Public ReadOnly Property MinimumHeight() As Integer Implements iChannelController.MinimumHeight
        Get
            ' The smallest preset height is also the minimum the owner may use.
            Return HeightSmall
        End Get
    End Property

#End Region

End Class
