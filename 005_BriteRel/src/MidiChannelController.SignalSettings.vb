Partial Public Class MidiChannelController

    ''' <summary>
    ''' The signal panel below the in/out row: volume and pan, then velocity and automation mode.
    ''' Each control keeps 5 pixels free at its left for its automation marker.
    ''' </summary>
    Private Sub Create_SignalSettingsContainer()
        With SignalSettingsContainer
            .Rect.X = 1
            .Rect.Y = InOutSettingsContainer.Rect.Bottom - Rect.Top
            .Rect.Width = PanelsWidth
            .Rect.Height = 50
        End With
        Me.AddControl(SignalSettingsContainer, True)

        VolumeBar = New GFHTrackBar
        VolumeBar.Title = "Vol"
        VolumeBar.Rect = New Rectangle(8, 4, 126, 18)

        PanControl = New GFPanControl
        PanControl.Rect = New Rectangle(140, 4, 70, 18)
        PanControl.ToolTip = "Pan (right click: centre)"

        VelocityBar = New GFHTrackBar
        VelocityBar.Title = "Vel"
        VelocityBar.Rect = New Rectangle(8, 27, 126, 18)

        btnAutoMode = New GFButton("Read", "Automation mode")
        btnAutoMode.Rect = New Rectangle(140, 27, 70, 18)

        For Each Ctrl As GFControlClass In New GFControlClass() {VolumeBar, PanControl, VelocityBar, btnAutoMode}
            SignalSettingsContainer.AddControl(Ctrl, False)
        Next
    End Sub

    ''' <summary>
    ''' The instrument panel below the signal panel: patch, bank and output MIDI channel menus and
    ''' the transpose bar (-24..+24 semitones).
    ''' </summary>
    Private Sub Create_InstrumentSettingsContainer()
        With InstrumentSettingsContainer
            .Rect.X = 1
            .Rect.Y = SignalSettingsContainer.Rect.Bottom - Rect.Top
            .Rect.Width = PanelsWidth
            .Rect.Height = 74
        End With
        Me.AddControl(InstrumentSettingsContainer, True)

        btnPatch = New GFButton(MidiChannel.PatchText, "Patch")
        btnPatch.Rect = New Rectangle(8, 4, 202, 18)
        btnPatch.TextAlignment = GFButton.Alignment.RightIfDoesntFit

        btnBank = New GFButton(MidiChannel.BankText, "Bank")
        btnBank.Rect = New Rectangle(8, 27, 126, 18)

        btnOuputChannel = New GFButton(MidiChannel.OutputMidiChannel, "Output MIDI channel")
        btnOuputChannel.Rect = New Rectangle(140, 27, 70, 18)

        TransposeBar.Title = "Transpose"
        TransposeBar.MinValue = -24
        TransposeBar.MaxValue = 24
        TransposeBar.Value = MidiChannel.Transpose
        TransposeBar.Rect = New Rectangle(8, 50, 202, 18)

        For Each Ctrl As GFControlClass In New GFControlClass() {btnPatch, btnBank, btnOuputChannel, TransposeBar}
            InstrumentSettingsContainer.AddControl(Ctrl, False)
        Next
    End Sub

End Class
