' Provides the editor form for an auto-duck effect, with five knobs, a duck-channel button and two
' LED meters. The Load handler adds the control container, scales to DPI, and then lays out the
' controls and sets their ranges from FxAutoDuck's MinValues and MaxValues. Knob changes are
' written straight to the effect by parameter index 0 to 4, and the channel goes to index 5. The
' effect's evUpdateControls event pushes values back into the controls, and a timer polls the
' effect's live reduction and average level for the meters.
Imports BriteRel
Imports AudioEngine.DrateRix

Public Class frmAutoDuck
    Inherits AudioEngine.frmVSTHolder

    ''' <summary>
    ''' Assigned from outside this form; only the timer tests it for Nothing, while the knob and
    ''' button handlers assume it is already set.
    ''' </summary>
    Public WithEvents VSTAutoDuck As FxAutoDuck

    ''' <summary>
    ''' Each knob maps to a fixed parameter index (Attack 0, Hold 1, Release 2, Threshold 3,
    ''' Reduction 4), used alike in LoadBriteRel, evUpdateControls and the ValueChanged handlers, so
    ''' changing an index means changing it in all three places.
    ''' </summary>
    Private WithEvents AttackCtrl As New GFPotParameter("Attack", "ms", 32, 32)
    Private WithEvents HoldCtrl As New GFPotParameter("Hold", "ms", 32, 32)
    Private WithEvents ReleaseCtrl As New GFPotParameter("Release", "ms", 32, 32)
    Private WithEvents ThresholdCtrl As New GFPotParameter("Threshold", "dB", 32, 32)
    Private WithEvents ReductionCtrl As New GFPotParameter("Reduction", "dB", 32, 32)

    ''' <summary>
    ''' The "X" caption stays until the first evUpdateControls writes the channel from parameter 5.
    ''' </summary>
    Private WithEvents SetChannelButton As New GFButton("Auto duck channel: X", "")
    Private LevelLedCtrl As New GFLedMeterCtrl
    Private ReductionLedCtrl As New GFLedMeterCtrl

    Private lblLevel As New GFLabel("Level", ContentAlignment.TopLeft)
    Private lblReduction As New GFLabel("Reduction", ContentAlignment.TopLeft)

    ''' <summary>
    ''' Set True only as the last step of LoadBriteRel.
    ''' </summary>
    Private Loaded As Boolean
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' LoadBriteRel runs last, so Loaded turns True only after every control has its rectangle and
    ''' range.
    ''' </summary>
    Private Sub frmCompressor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub

    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke
        Dim TopOffset As Integer = 40
        ' Knobs are 60 wide and stepped 68 right, giving 8 px gaps: x = 4, 72, 140, 208, 276, all
        ' at y = 44.
        Dim BasicRect As New Rectangle(4, 4 + TopOffset, 60, 70)
        AttackCtrl.Rect = BasicRect
        BasicRect.Offset(68, 0)
        HoldCtrl.Rect = BasicRect
        BasicRect.Offset(68, 0)
        ReleaseCtrl.Rect = BasicRect
        BasicRect.Offset(68, 0)
        ThresholdCtrl.Rect = BasicRect
        BasicRect.Offset(68, 0)
        ReductionCtrl.Rect = BasicRect

        With AttackCtrl
            .MinValue = FxAutoDuck.MinValues(0)
            .MaxValue = FxAutoDuck.MaxValues(0)
            .FormatString = "#0"
        End With
        With HoldCtrl
            .MinValue = FxAutoDuck.MinValues(1)
            .MaxValue = FxAutoDuck.MaxValues(1)
            .FormatString = "#0"
        End With
        With ReleaseCtrl
            .MinValue = FxAutoDuck.MinValues(2)
            .MaxValue = FxAutoDuck.MaxValues(2)
            .FormatString = "#0"
        End With
        With ThresholdCtrl
            .MinValue = FxAutoDuck.MinValues(3)
            .MaxValue = FxAutoDuck.MaxValues(3)
            .FormatString = "#0.0"
        End With
        With ReductionCtrl
            .MinValue = FxAutoDuck.MinValues(4)
            .MaxValue = FxAutoDuck.MaxValues(4)
            .FormatString = "#0.0"
        End With

        GfControlContainer1.AddControl(AttackCtrl)
        GfControlContainer1.AddControl(HoldCtrl)
        GfControlContainer1.AddControl(ReleaseCtrl)
        GfControlContainer1.AddControl(ThresholdCtrl)
        GfControlContainer1.AddControl(ReductionCtrl)

        ' The button sits in the strip above the knobs, y 8 to 28, which the 40 px TopOffset
        ' leaves free.
        SetChannelButton.Rect = New Rectangle(140, 8, 200, 20)
        GfControlContainer1.AddControl(SetChannelButton)

        ' The level meter sits at x 70, y 140, and its 10 LEDs span -36 to 0 dB, so each LED
        ' stands for 3.6 dB.
        Dim LevelRect As New Rectangle(70, 100 + TopOffset, 200, 14)
        LevelLedCtrl.Rect = LevelRect
        LevelLedCtrl.TotalLeds = 10
        LevelLedCtrl.MinValue = -36
        LevelLedCtrl.MaxValue = 0
        LevelLedCtrl.CurValue = 0
        LevelLedCtrl.LightedLedPen = Pens.DarkGreen
        LevelLedCtrl.LightedLedBrush = Brushes.LightGreen

        ' The label takes the meter's rectangle, moves 4 px up, and spans x 4 to 70, which fills
        ' the space left of the meter.
        lblLevel.Rect = LevelRect
        lblLevel.Rect.Y -= 4
        lblLevel.Rect.X = 4
        lblLevel.Rect.Width = LevelRect.X
        GfControlContainer1.AddControl(lblLevel)
        GfControlContainer1.AddControl(LevelLedCtrl)
        ' The reduction meter goes 20 px lower, at y 160, with its label placed the same way.
        LevelRect.Offset(0, 20)
        ReductionLedCtrl.Rect = LevelRect
        ReductionLedCtrl.TotalLeds = 10
        ' The meter's top is the magnitude of the largest reduction setting, and LeftToRight False
        ' makes it fill from the opposite side to the level meter.
        ReductionLedCtrl.MaxValue = Math.Abs(FxAutoDuck.MaxValues(4))
        ReductionLedCtrl.CurValue = 0
        ReductionLedCtrl.LeftToRight = False

        lblReduction.Rect = LevelRect
        lblReduction.Rect.Y -= 4
        lblReduction.Rect.X = 4
        lblReduction.Rect.Width = LevelRect.X

        GfControlContainer1.AddControl(lblReduction)
        GfControlContainer1.AddControl(ReductionLedCtrl)

        Loaded = True
    End Sub

    Private Sub VSTCompressor_evUpdateControls() Handles VSTAutoDuck.evUpdateControls
        ' Parameter pushes from the effect are ignored until LoadBriteRel has set each knob's
        ' range and layout.
        If Loaded = False Then Exit Sub
        AttackCtrl.CurValue = VSTAutoDuck.Program_GetDeNormalizedParamValue(0)
        HoldCtrl.CurValue = VSTAutoDuck.Program_GetDeNormalizedParamValue(1)
        ReleaseCtrl.CurValue = VSTAutoDuck.Program_GetDeNormalizedParamValue(2)
        ThresholdCtrl.CurValue = VSTAutoDuck.Program_GetDeNormalizedParamValue(3)
        ReductionCtrl.CurValue = VSTAutoDuck.Program_GetDeNormalizedParamValue(4)
        SetChannelButton.Text = "Auto duck channel: " & VSTAutoDuck.Program_GetDeNormalizedParamValue(5)

        ' One refresh repaints the container after all six values are set.
        GfControlContainer1.Refresh()
    End Sub

    Private Sub AttackCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles AttackCtrl.ValueChanged
        VSTAutoDuck.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub HoldCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles HoldCtrl.ValueChanged
        VSTAutoDuck.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub ReleaseCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReleaseCtrl.ValueChanged
        VSTAutoDuck.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
    Private Sub ThresholdCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ThresholdCtrl.ValueChanged
        VSTAutoDuck.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub
    Private Sub ReductionCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReductionCtrl.ValueChanged
        VSTAutoDuck.Program_SetDeNormalizedParameter(4, NewValue)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If VSTAutoDuck Is Nothing = False Then
            ' The absolute value puts a negative dB reduction on the meter's positive scale.
            ReductionLedCtrl.CurValue = Math.Abs(VSTAutoDuck.CurReduction_dB)
            ReductionLedCtrl.Redraw()

            ' The average is passed unchanged, so it lines up with the -36 to 0 range set in
            ' LoadBriteRel.
            LevelLedCtrl.CurValue = VSTAutoDuck.CurAvg_dB
            LevelLedCtrl.Redraw()
        End If
    End Sub

    Private Sub SetChannelButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles SetChannelButton.Click
        ' The prompt is prefilled with the current channel; Cancel returns an empty string, which
        ' the next checks discard.
        Dim res As String = InputBox("Please type the new auto duck channel" & vbNewLine & "(1-100)", "Auto duck config", VSTAutoDuck.Program_GetDeNormalizedParamValue(5))
        res = Trim(res)
        If res = "" Then Exit Sub
        If IsNumeric(res) = False Then Exit Sub
        ' Rounds to the nearest even integer on a tie, so "2.5" becomes 2 and "3.5" becomes
        ' 4.
        Dim D As Double = Math.Round(CDbl(res))
        ' The bounds come from FxAutoDuckInput's parameter 0, not from FxAutoDuck, and a value
        ' outside them is dropped with no message.
        If Not (D >= FxAutoDuckInput.MinValues(0) AndAlso D <= FxAutoDuckInput.MaxValues(0)) Then Exit Sub
        Dim NewVal As Integer = CInt(D)
        ' The button caption isn't touched here; it changes only when evUpdateControls next runs.
        VSTAutoDuck.Program_SetDeNormalizedParameter(5, NewVal)
    End Sub
End Class
