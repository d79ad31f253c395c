' Draws a narrow settings panel for a track and turns clicks on its four child buttons into events
' for the editor that owns it. Created lays out the zoom-in, zoom-out, edit-mode and automation
' buttons in unscaled 96-DPI coordinates. ScaleByDPI later rescales the panel rectangle, the glyph
' pens, both background brushes and every child control. The edit mode is kept in wEditMode. Both
' the public SetEditMode and the mode button's click handler go through it, so the button's
' caption and tooltip match the value that EditMode reports.
Imports BriteRel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Public Class GFTrackEditSettingsCtrl
    Inherits GFControlClass
    ''' <summary>
    ''' Panel width in pixels at 96 DPI; the Width property and the horizontal extent of both
    ''' background gradients derive from it.
    ''' </summary>
    Public Const WidthDPI96 As Integer = 66

    Private WithEvents btnExpand As New GFButton("", "Zoom in")
    Private WithEvents btnCollapse As New GFButton("", "Zoom out")
    Private WithEvents btnEditMode As New GFButton("Both", "Edit mode")
    Private WithEvents btnAutomation As New GFButton("Set Auto", "Setup channel automation")

    ''' <summary>
    ''' Holds an EditModeENUM value as an Integer so the click handler can cycle it with Mod 4;
    ''' EditMode reads it back.
    ''' </summary>
    Private wEditMode As Integer
    Public ChannelID As Long
    ''' <summary>
    ''' Switches SetEditMode to MIDI wording (Notes) instead of audio wording (Clips); set it before
    ''' calling SetEditMode, because the caption is only rebuilt there.
    ''' </summary>
    Public MidiChannel As Boolean

    ''' <summary>
    ''' Declaration order matters: btnEditMode_Click steps through these values by their numbers 0
    ''' to 3.
    ''' </summary>
    Enum EditModeENUM
        All
        Events
        Auto
        Locked
    End Enum

    Enum NewSizeEnum
        Small
        Medium
        Large
        Huge
        Expand
        Collapse
    End Enum

    Event ChangeViewSize(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewSize As NewSizeEnum)
    Event Clicked(ByVal Sender As GFTrackEditSettingsCtrl, Button As KeyEventArgs)

    Private DefaultGradientBack As LinearGradientBrush
    Private SelectedGradientBack As LinearGradientBrush

    Private btnSizePen1 As New Pen(Color.DimGray, 1)
    Private btnSizePen2 As New Pen(Color.DimGray, 1)

    Public ReadOnly Property EditMode As EditModeENUM
        Get
            Return wEditMode
        End Get
    End Property

    ''' <summary>
    ''' Stores the mode and rewrites the mode button's caption and tooltip; no event is raised, so a
    ''' caller that syncs the mode from outside does not get ChangeEditMode echoed back.
    ''' </summary>
    Public Sub SetEditMode(ByVal NewMode As EditModeENUM)
        wEditMode = NewMode
        Select Case NewMode
            Case EditModeENUM.Auto
                btnEditMode.Text = "Auto"
                btnEditMode.ToolTip = "Edit mode (automation only)"
            Case EditModeENUM.All
                btnEditMode.Text = "All"
                If MidiChannel = False Then
                    btnEditMode.ToolTip = "Edit mode (automation and events)"
                Else
                    btnEditMode.ToolTip = "Edit mode (automation and notes)"
                End If
            Case EditModeENUM.Events
                If MidiChannel = False Then
                    btnEditMode.Text = "Clips"
                    btnEditMode.ToolTip = "Edit mode (clips only)"
                Else
                    btnEditMode.Text = "Notes"
                    btnEditMode.ToolTip = "Edit mode (notes only)"
                End If
            Case EditModeENUM.Locked
                btnEditMode.Text = "Locked"
                btnEditMode.ToolTip = "Edit mode (edit disabled)"
        End Select
    End Sub

    Event ChangeEditMode(ByVal Sender As GFTrackEditSettingsCtrl, ByVal NewMode As EditModeENUM)
    Event AutomationButton_Clicked(ByVal Sender As GFTrackEditSettingsCtrl)

    Public Selected As Boolean

    Protected Overrides Sub Created()
        ' Shared 14x14 template; Rectangle is a value type, so each button assigned from R gets
        ' its own copy to move or widen. Unscaled layout: zoom buttons at (2,2) and (18,2), mode
        ' button at (2,28) 44 wide, automation button at (2,50) 60 wide.
        Dim R As New Rectangle(2, 2, 14, 14)
        ' Both brushes span the unscaled panel width from left to right; ScaleByDPI rebuilds them
        ' for the scaled width.
        DefaultGradientBack = New LinearGradientBrush(New Point(0, 0), New Point(WidthDPI96, 0), Color.FromArgb(&HFFCDD5E9), Color.GhostWhite)
        SelectedGradientBack = New LinearGradientBrush(New Point(0, 0), New Point(WidthDPI96, 0), Color.Gainsboro, Color.GhostWhite)
        btnExpand.Rect = R
        btnCollapse.Rect = R
        btnCollapse.Rect.X = 18
        btnExpand.Style = GFButton.ButtonStyle.Invisible
        btnCollapse.Style = GFButton.ButtonStyle.Invisible
        btnExpand.Shape = GFButton.ButtonShape.Cross
        btnCollapse.Shape = GFButton.ButtonShape.Cross
        AddControl(btnExpand, False)
        AddControl(btnCollapse, False)
        btnExpand.BackColor1 = Color.White
        btnCollapse.BackColor1 = Color.White
        btnEditMode.BackColor1 = Color.White
        btnAutomation.BackColor1 = Color.White
        btnEditMode.FontColor = Color.FromArgb(255, 60, 60, 60)
        btnAutomation.FontColor = Color.FromArgb(255, 60, 60, 60)

        btnEditMode.Rect = R
        btnEditMode.Rect.Y = 28
        btnEditMode.Rect.Width = 44
        btnEditMode.Style = GFButton.ButtonStyle.Invisible
        AddControl(btnEditMode, False)

        btnAutomation.Rect = R
        btnAutomation.Rect.Y = 50
        btnAutomation.Rect.Width = 60
        btnAutomation.Style = GFButton.ButtonStyle.Invisible
        AddControl(btnAutomation, False)

    End Sub

    ''' <summary>
    ''' Scaled only while ManageDPI is True, which the constructor sets.
    ''' </summary>
    Public ReadOnly Property Width As Integer
        Get
            Return DpiX(WidthDPI96)
        End Get
    End Property

    Public Overrides Sub Handler_Click(sender As Object, X As Integer, Y As Integer, Button As System.Windows.Forms.KeyEventArgs)
        RaiseEvent Clicked(Me, Button)
    End Sub

    Public Overrides Sub Handler_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Sub Handler_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    End Sub

    Public Overrides Function Handler_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) As Boolean
        With e.Graphics
            If Selected = False Then
                .FillRectangle(SelectedGradientBack, Rect)
            Else
                .FillRectangle(DefaultGradientBack, Rect)
            End If
            .DrawRectangle(Pens.SlateGray, Rect)
        End With
        ' The automation button is shown only when its bottom lies above the panel's bottom, so it
        ' disappears on short track rows; with the unscaled layout its bottom is 64, so the panel
        ' needs Rect.Bottom above 64.
        If btnAutomation.Rect.Bottom < Rect.Bottom Then
            btnAutomation.Visible = True
        Else
            btnAutomation.Visible = False
        End If
    End Function

    Protected Overrides Sub ScaleByDPI(Optional KeepPosition As Boolean = False)
        ' The glyph pens are rescaled here because the glyph paint handlers draw with them
        ' directly.
        btnSizePen1.Width = DPI.ScaleX(1)
        btnSizePen2.Width = DPI.ScaleX(2)
        ' With KeepPosition True only the size is scaled, leaving the panel where its parent
        ' placed it.
        If KeepPosition = False Then
            Rect.X = DPI.ScaleX(Rect.X)
            Rect.Y = DPI.ScaleY(Rect.Y)
        End If
        Rect.Width = DPI.ScaleX(Rect.Width)
        Rect.Height = DPI.ScaleY(Rect.Height)

        Dim NewDRI As Integer = DPI.ScaleX(WidthDPI96)
        ' A LinearGradientBrush's endpoints cannot be moved, so a new brush is built over the
        ' scaled width with the old brush's two end colors; the old brush is disposed only after
        ' its LinearColors have been read.
        Dim DefaultGradientBack2 As New LinearGradientBrush(New Point(0, 0), New Point(NewDRI, 0), DefaultGradientBack.LinearColors(0), DefaultGradientBack.LinearColors(1))
        DefaultGradientBack.Dispose()
        DefaultGradientBack = DefaultGradientBack2

        Dim SelectedGradientBack2 As New LinearGradientBrush(New Point(0, 0), New Point(NewDRI, 0), SelectedGradientBack.LinearColors(0), SelectedGradientBack.LinearColors(1))
        SelectedGradientBack.Dispose()
        SelectedGradientBack = SelectedGradientBack2

        ' Children are scaled with KeepPosition False, so their offsets (such as btnAutomation's Y
        ' of 50) scale along with their sizes.
        Dim Subs As List(Of GFControlClass) = GetChildControls()
        Dim CTRL As GFControlClass
        For Each CTRL In Subs
            CTRL.addControl_ScaleByDPI(False)
        Next
    End Sub

    Private Function DpiY(value As Integer) As Integer
        If ManageDPI Then
            Return DPI.ScaleY(value)
        Else
            Return value
        End If
    End Function

    Private Function DpiX(value As Integer) As Integer
        If ManageDPI Then
            Return DPI.ScaleX(value)
        Else
            Return value
        End If
    End Function

    Private Sub btnSmall_Click(Button As KeyEventArgs) Handles btnExpand.Click
        RaiseEvent ChangeViewSize(Me, NewSizeEnum.Expand)
    End Sub

    Private Sub btnMedium_Click(Button As KeyEventArgs) Handles btnCollapse.Click
        RaiseEvent ChangeViewSize(Me, NewSizeEnum.Collapse)
    End Sub

    Private Sub btnEditMode_Click(Button As KeyEventArgs) Handles btnEditMode.Click
        ' Cycles All, Events, Auto, Locked, then back to All; from Locked (3), (3 + 1) Mod 4 = 0,
        ' which is All.
        wEditMode = (wEditMode + 1) Mod 4
        ' Raised before the caption is updated, but wEditMode already holds the new value, so
        ' handlers reading EditMode see the new mode.
        RaiseEvent ChangeEditMode(Me, wEditMode)
        SetEditMode(wEditMode)
        ' SetEditMode only changes button text, so an explicit Redraw is needed to show it.
        Redraw()
    End Sub

    Private Sub btnAutomation_Click(Button As KeyEventArgs) Handles btnAutomation.Click
        RaiseEvent AutomationButton_Clicked(Me)
    End Sub

    Public Sub New()
        ManageDPI = True
    End Sub

    ''' <summary>
    ''' Draws a window glyph: an outline rectangle with a thicker top line. For an unscaled 14x14
    ''' button at (2,2), W = 6, H = 7 and LeftPos = TopPos = 6 once the Double products are
    ''' converted to Integer.
    ''' </summary>
    Private Sub btnExpand_Paint(sender As Object, e As PaintEventArgs) Handles btnExpand.Paint
        With e.Graphics
            Dim H As Integer
            Dim W, LeftPos, TopPos As Integer
            With CType(sender, GFButton).Rect
                W = .Width * 0.4
                H = .Height * 0.5
                TopPos = .Top + .Height * 0.3
                LeftPos = .Left + .Width * 0.3
            End With
            .DrawRectangle(btnSizePen1, LeftPos, TopPos, W, H)
            .DrawLine(btnSizePen2, LeftPos, TopPos, LeftPos + W, TopPos)
        End With
    End Sub

    ''' <summary>
    ''' Flatter version of the same glyph: on the 14x14 button at X 18, W = 6, H = 4, TopPos = 8 and
    ''' LeftPos = 22. The outline uses the fixed Pens.DimGray; the top line uses the rescaled
    ''' btnSizePen2.
    ''' </summary>
    Private Sub btnCollapse_Paint(sender As Object, e As PaintEventArgs) Handles btnCollapse.Paint
        With e.Graphics
            Dim H As Integer
            Dim W, LeftPos, TopPos As Integer
            With CType(sender, GFButton).Rect
                W = .Width * 0.4
                H = .Height * 0.3
                TopPos = .Top + .Height * 0.4
                LeftPos = .Left + .Width * 0.3
            End With
            .DrawRectangle(Pens.DimGray, LeftPos, TopPos, W, H)
            .DrawLine(btnSizePen2, LeftPos, TopPos, LeftPos + W, TopPos)
        End With
    End Sub

End Class
