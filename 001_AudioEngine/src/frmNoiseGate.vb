' Builds the editor window for the noise gate: two knobs for threshold and reduction, two text
' fields for attack and release, and two LED meters for level and current reduction. Control edits
' are sent to the effect in parameter units through Program_SetDeNormalizedParameter. The effect's
' evUpdateControls event copies its values back into the controls. A timer polls CurReduction_dB
' and Avg_dB to drive the meters, so metering is independent of parameter events.
Imports AudioEngine.Util, System.Drawing
Imports BriteRel
Imports BriteRel.GFTextParameterCtrl
Imports AudioEngine.DrateRix.FxNoiseGate
Public Class frmNoiseGate
    Inherits frmVSTHolder

    Public WithEvents VSTNoiseGate As AudioEngine.DrateRix.FxNoiseGate
    Private WithEvents ThresholdCtrl As GFPotParameter = New GFPotParameter("Threshold", "dB", 32, 32)
    Private WithEvents ReductionCtrl As GFPotParameter = New GFPotParameter("Reduction", "dB", 32, 32)
    Private WithEvents AttackCtrl As GFTextParameterCtrl = New GFTextParameterCtrl("Attack", "ms")
    Private WithEvents ReleaseCtrl As GFTextParameterCtrl = New GFTextParameterCtrl("Release", "ms")

    Private LevelLedCtrl As GFLedMeterCtrl = New GFLedMeterCtrl
    Private ReductionLedCtrl As GFLedMeterCtrl = New GFLedMeterCtrl

    Private lblLevel As New GFLabel("Level", ContentAlignment.TopLeft)
    Private lblReduction As New GFLabel("Reduction", ContentAlignment.TopLeft)

    ''' <summary>
    ''' Set once every control exists; evUpdateControls is ignored until then.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub frmNoiseGate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Controls are built at Load, after DPI scaling, so the layout rectangles below are
        ' applied in the scaled container.
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub
    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke
        ' Knobs are 60 by 70 and placed side by side 68 pixels apart; the text fields start 16
        ' pixels to the right of the second knob.
        Dim Rect As New Rectangle(4, 4, 60, 70)

        ThresholdCtrl.Rect = Rect
        Rect.Offset(68, 0)
        
        ReductionCtrl.Rect = Rect

        ' Control ranges come from the effect's shared arrays, so editing those arrays changes
        ' both the effect and the editor.
        ThresholdCtrl.MinValue = MinValues(2)
        ThresholdCtrl.MaxValue = MaxValues(2)
        ThresholdCtrl.FormatString = "#0.0"

        ReductionCtrl.MinValue = MinValues(3)
        ReductionCtrl.MaxValue = MaxValues(3)
        ReductionCtrl.FormatString = "#0.0"

        GfControlContainer1.AddControl(ThresholdCtrl)
        GfControlContainer1.AddControl(ReductionCtrl)
        
        Rect = New Rectangle(Rect.Right + 16, 8, 100, 20)
        AttackCtrl.Rect = Rect
        AttackCtrl.MinValue = MinValues(0)
        AttackCtrl.MaxValue = MaxValues(0)
        Rect.Offset(0, 28)
        ReleaseCtrl.FormatString = "#0"
        ReleaseCtrl.MinValue = MinValues(1)
        ReleaseCtrl.MaxValue = MaxValues(1)
        ReleaseCtrl.Rect = Rect

        GfControlContainer1.AddControl(AttackCtrl)
        GfControlContainer1.AddControl(ReleaseCtrl)

        ' Level meter spans -36 to 0 dB, matching the lowest selectable threshold.
        Rect = New Rectangle(70, 100, 200, 14)
        LevelLedCtrl.Rect = Rect
        LevelLedCtrl.TotalLeds = 10
        LevelLedCtrl.MinValue = -36
        LevelLedCtrl.MaxValue = 0
        LevelLedCtrl.CurValue = 0
        LevelLedCtrl.LightedLedPen = Pens.DarkGreen
        LevelLedCtrl.LightedLedBrush = Brushes.LightGreen
        lblLevel.Rect = Rect

        ' Each label reuses its meter's rectangle, then moves up 4 pixels and left to x=4 with
        ' width equal to the meter's left edge, so it sits beside the meter.
        lblLevel.Rect.Y -= 4
        lblLevel.Rect.X = 4
        lblLevel.Rect.Width = Rect.X
        GfControlContainer1.AddControl(lblLevel)

        GfControlContainer1.AddControl(LevelLedCtrl)

        Rect.Offset(0, 20)
        ReductionLedCtrl.Rect = Rect
        ReductionLedCtrl.TotalLeds = 10
        ' Reduction meter shows 0 to 16 dB filling right to left; larger reductions are clipped to
        ' the maximum by the timer.
        ReductionLedCtrl.MaxValue = 16
        ReductionLedCtrl.CurValue = 0
        ReductionLedCtrl.LeftToRight = False


        lblReduction.Rect = Rect
        lblReduction.Rect.Y -= 4
        lblReduction.Rect.X = 4
        lblReduction.Rect.Width = Rect.X
        GfControlContainer1.AddControl(lblReduction)

        GfControlContainer1.AddControl(ReductionLedCtrl)
        Loaded = True

    End Sub

    Private Sub VSTCompressor_evUpdateControls() Handles VSTNoiseGate.evUpdateControls
        ' The effect can raise this event before the form has loaded, for example when a parameter
        ' changes on a form that is not yet shown.
        If Loaded = False Then Exit Sub
        AttackCtrl.CurValue = VSTNoiseGate.Program_GetDeNormalizedParamValue(0)
        ReleaseCtrl.CurValue = VSTNoiseGate.Program_GetDeNormalizedParamValue(1)
        ThresholdCtrl.CurValue = VSTNoiseGate.Program_GetDeNormalizedParamValue(2)
        ReductionCtrl.CurValue = VSTNoiseGate.Program_GetDeNormalizedParamValue(3)
        GfControlContainer1.Refresh()
    End Sub

    Private Sub AttackCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles AttackCtrl.ValueChanged
        ' Each handler sends its control's value in parameter units to the matching parameter
        ' index.
        VSTNoiseGate.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub
    Private Sub ReleaseCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReleaseCtrl.ValueChanged
        VSTNoiseGate.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub


    Private Sub ThresholdCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ThresholdCtrl.ValueChanged
        VSTNoiseGate.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
    Private Sub ReductionCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReductionCtrl.ValueChanged
        VSTNoiseGate.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If VSTNoiseGate Is Nothing Then Exit Sub
        ' The reduction in dB is made positive and passed through FixBound with 0 and the meter
        ' maximum before display.
        Dim Reduction As Double = Math.Abs(VSTNoiseGate.CurReduction_dB)
        ReductionLedCtrl.CurValue = FixBound(Reduction, 0, ReductionLedCtrl.MaxValue)
        ReductionLedCtrl.Redraw()
        Dim avg As Double = VSTNoiseGate.Avg_dB
        ' The level goes to the meter unbounded; the meter's own -36 to 0 dB range applies.
        LevelLedCtrl.CurValue = avg
        LevelLedCtrl.Redraw()
    End Sub
End Class
