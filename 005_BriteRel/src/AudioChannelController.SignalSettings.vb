Partial Public Class AudioChannelController

    ''' <summary>
    ''' The signal panel below the in/out row, 50 pixels high (so HeightMedium is the channels'
    ''' default 100). First row: trim button, phase and automation mode; second row: volume bar and
    ''' pan. Each control keeps 5 pixels free at its left for its automation marker.
    ''' </summary>
    Private Sub Create_SignalSettingsContainer()
        Dim LabelsFont As New Font("Segoe UI", 11, FontStyle.Regular, GraphicsUnit.Pixel)

        With Me.SignalSettingsContainer
            .Rect.X = 1
            ' The panel's Rect is stored relative to this controller, because AddControl later
            ' adds the controller's corner back. Subtracting Rect.Top turns the in/out row's
            ' container-space bottom into that local offset.
            .Rect.Y = InOutSettingsContainer.Rect.Bottom - Rect.Top
            ' With the in/out row hidden, the panel moves up under the title bar. The same local
            ' conversion applies.
            If Not Settings.ShowInOutSettings Then .Rect.Y = TitleBarRect.Bottom - Rect.Top
            .Rect.Width = PanelsWidth
            .Rect.Height = 50
        End With

        If Settings.LightColors Then
            Me.SignalSettingsContainer.BackBrush = LightColor_Background
        End If

        ' The panel must be added before its children, since each child's AddControl offsets it by
        ' the panel's corner as it stands then. True keeps the computed offset unscaled under DPI;
        ' only the size is scaled.
        AddControl(Me.SignalSettingsContainer, True)

        Me.lblTrim = New GFLabel("Trim")
        Me.lblTrim.Font = LabelsFont
        Me.lblTrim.Rect = New Rectangle(4, 4, 28, 18)

        ' Format(0, "#0.0 dB") starts the caption at "0.0 dB".
        Me.btnTrim = New GFButton(Format(0, "#0.0 dB"), "Trim (drag; right click: 0 dB)")
        Me.btnTrim.Rect = New Rectangle(38, 4, 62, 18)
        Me.btnTrim.Font = LabelsFont

        Me.btnPhase = New GFButton(ChrW(&HD8), "Invert phase")
        Me.btnPhase.Rect = New Rectangle(106, 4, 24, 18)
        Me.btnPhase.Font = LabelsFont
        Me.btnPhase.Visible = AudioChannel.ShowPhaseButton

        Me.btnAutoMode = New GFButton("Read", "Automation mode")
        Me.btnAutoMode.Rect = New Rectangle(136, 4, 74, 18)
        Me.btnAutoMode.Font = LabelsFont
        Me.btnAutoMode.Visible = AudioChannel.ShowAutomationButton

        Me.lblVol = New GFLabel("Vol")
        Me.lblVol.Font = LabelsFont
        Me.lblVol.Rect = New Rectangle(4, 27, 28, 18)

        Me.VolumeBar = New GFHVolumeBar
        Me.VolumeBar.Rect = New Rectangle(38, 27, 122, 18)
        Me.VolumeBar.ToolTip = "Volume (right click: 0 dB)"

        Me.PanControl = New GFPanControl
        Me.PanControl.Rect = New Rectangle(166, 27, 44, 18)
        Me.PanControl.ToolTip = "Pan (right click: centre)"

        ' These rectangles are local to the panel: both rows end at x 210 with 6-pixel gaps, and
        ' the second row ends at y 45 inside the 50-pixel height. False lets DPI scaling scale
        ' their positions too.
        For Each Ctrl As GFControlClass In New GFControlClass() {lblTrim, btnTrim, btnPhase, btnAutoMode, lblVol, VolumeBar, PanControl}
            Me.SignalSettingsContainer.AddControl(Ctrl, False)
        Next
    End Sub

End Class
