''' <summary>
''' Editor form for the compressor effect, laid out in code on load: three pots, two text fields and
''' two LED meters, whose ranges come from FxCompressor's MinValues and MaxValues. Control changes
''' are sent to VSTCompressor in denormalized units, and its evUpdateControls event copies the
''' values back into the controls. A timer polls the compressor's current compression and average
''' level to drive the meters.
''' </summary>
Public Class frmCompressor
    Inherits frmVSTHolder
    Public WithEvents VSTCompressor As DrateRix.FxCompressor
    Private WithEvents ThresholdCtrl As New BriteRel.GFPotParameter("Threshold", "dB", 32, 32)
    Private WithEvents RatioCtrl As New BriteRel.GFPotParameter("Ratio", "", 32, 32)
    Private WithEvents GainCtrl As New BriteRel.GFPotParameter("Gain", "dB", 32, 32)

    Private WithEvents AttackCtrl As New BriteRel.GFTextParameterCtrl("Attack", "ms")
    Private WithEvents ReleaseCtrl As New BriteRel.GFTextParameterCtrl("Release", "ms")

    Private LevelLedCtrl As New BriteRel.GFLedMeterCtrl
    Private ReductionLedCtrl As New BriteRel.GFLedMeterCtrl

    Private lblLevel As New BriteRel.GFLabel("Level", ContentAlignment.TopLeft)
    Private lblReduction As New BriteRel.GFLabel("Reduction", ContentAlignment.TopLeft)

    ''' <summary>
    ''' Set at the end of LoadBriteRel; until then evUpdateControls is ignored because the controls
    ''' have no layout or ranges yet.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub frmCompressor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)

        Me.ScaleToDPI()
        Me.LoadBriteRel()
    End Sub

    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke

        Dim Rect As Rectangle
        ' The three pots are 60 wide and step 68 apart, at x = 4, 72 and 140, so GainCtrl ends at
        ' x = 200.
        Rect = New Rectangle(4, 4, 60, 70)

        Me.ThresholdCtrl.Rect = Rect
        Rect.Offset(68, 0)
        Me.RatioCtrl.Rect = Rect
        Rect.Offset(68, 0)
        Me.GainCtrl.Rect = Rect

        ThresholdCtrl.MinValue = DrateRix.FxCompressor.MinValues(DrateRix.FxCompressor.ParamIndex.Threshold)
        ThresholdCtrl.MaxValue = DrateRix.FxCompressor.MaxValues(DrateRix.FxCompressor.ParamIndex.Threshold)
        ThresholdCtrl.FormatString = "#0.0"

        RatioCtrl.MinValue = DrateRix.FxCompressor.MinValues(DrateRix.FxCompressor.ParamIndex.Ratio)
        RatioCtrl.MaxValue = DrateRix.FxCompressor.MaxValues(DrateRix.FxCompressor.ParamIndex.Ratio)
        RatioCtrl.FormatString = "#0.#:1"

        GainCtrl.MinValue = DrateRix.FxCompressor.MinValues(DrateRix.FxCompressor.ParamIndex.Gain)
        GainCtrl.MaxValue = DrateRix.FxCompressor.MaxValues(DrateRix.FxCompressor.ParamIndex.Gain)
        GainCtrl.FormatString = "#0.0"


        Me.GfControlContainer1.AddControl(Me.ThresholdCtrl)
        Me.GfControlContainer1.AddControl(Me.RatioCtrl)
        Me.GfControlContainer1.AddControl(Me.GainCtrl)


        ' Attack and Release sit 16 px right of the last pot, at x = 216, in rows at y = 8 and y =
        ' 36.
        Rect = New Rectangle(Rect.Right + 16, 8, 100, 20)

        Me.AttackCtrl.Rect = Rect
        Me.AttackCtrl.MinValue = DrateRix.FxCompressor.MinValues(DrateRix.FxCompressor.ParamIndex.Attack)
        Me.AttackCtrl.MaxValue = DrateRix.FxCompressor.MaxValues(DrateRix.FxCompressor.ParamIndex.Attack)
        Rect.Offset(0, 28)
        Me.ReleaseCtrl.MinValue = DrateRix.FxCompressor.MinValues(DrateRix.FxCompressor.ParamIndex.Release)
        Me.ReleaseCtrl.MaxValue = DrateRix.FxCompressor.MaxValues(DrateRix.FxCompressor.ParamIndex.Release)
        Me.ReleaseCtrl.Rect = Rect

        Me.GfControlContainer1.AddControl(Me.AttackCtrl)
        Me.GfControlContainer1.AddControl(Me.ReleaseCtrl)

        ' Level meter covering -36 to 0 dB across 10 LEDs, starting at x = 70.
        Rect = New Rectangle(70, 100, 200, 14)
        Me.LevelLedCtrl.Rect = Rect
        Me.LevelLedCtrl.TotalLeds = 10
        Me.LevelLedCtrl.MinValue = -36
        Me.LevelLedCtrl.MaxValue = 0
        Me.LevelLedCtrl.CurValue = 0
        Me.LevelLedCtrl.LightedLedPen = Pens.DarkGreen
        Me.LevelLedCtrl.LightedLedBrush = Brushes.LightGreen

        ' The label takes a copy of the meter rectangle, is raised 4 px and spans from x = 4 up to
        ' the meter's left edge.
        lblLevel.Rect = Rect
        lblLevel.Rect.Y -= 4
        lblLevel.Rect.X = 4
        lblLevel.Rect.Width = Rect.X
        Me.GfControlContainer1.AddControl(Me.lblLevel)
        Me.GfControlContainer1.AddControl(Me.LevelLedCtrl)

        ' The reduction meter sits 20 px below, with MaxValue 10, and fills right to left.
        Rect.Offset(0, 20)
        Me.ReductionLedCtrl.Rect = Rect
        Me.ReductionLedCtrl.TotalLeds = 10
        Me.ReductionLedCtrl.MaxValue = 10
        Me.ReductionLedCtrl.CurValue = 0
        Me.ReductionLedCtrl.LeftToRight = False

        lblReduction.Rect = Rect
        lblReduction.Rect.Y -= 4
        lblReduction.Rect.X = 4
        lblReduction.Rect.Width = Rect.X
        Me.GfControlContainer1.AddControl(Me.lblReduction)
        Me.GfControlContainer1.AddControl(Me.ReductionLedCtrl)


        Me.Loaded = True

    End Sub

    ''' <summary>
    ''' Reads every parameter back in engineering units so the controls match the effect's stored
    ''' values.
    ''' </summary>
    Private Sub VSTCompressor_evUpdateControls() Handles VSTCompressor.evUpdateControls
        If Me.Loaded = False Then Exit Sub

        'Threshold
        ThresholdCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(DrateRix.FxCompressor.ParamIndex.Threshold)

        'Ratio
        RatioCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(DrateRix.FxCompressor.ParamIndex.Ratio)

        'Gain
        GainCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(DrateRix.FxCompressor.ParamIndex.Gain)

        'Attack
        AttackCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(DrateRix.FxCompressor.ParamIndex.Attack)

        'Release
        ReleaseCtrl.CurValue = VSTCompressor.Program_GetDeNormalizedParamValue(DrateRix.FxCompressor.ParamIndex.Release)


        Me.GfControlContainer1.Refresh()
    End Sub

#Region " BriteRel "
    ''' <summary>
    ''' Each control reports its value in the units of its configured range, so it is passed to the
    ''' denormalized setter with the matching ParamIndex.
    ''' </summary>
    Private Sub AttackCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles AttackCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(DrateRix.FxCompressor.ParamIndex.Attack, NewValue)
    End Sub

    Private Sub ReleaseCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ReleaseCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(DrateRix.FxCompressor.ParamIndex.Release, NewValue)
    End Sub

    Private Sub RatioCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles RatioCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(DrateRix.FxCompressor.ParamIndex.Ratio, NewValue)
    End Sub

    Private Sub ThresholdCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles ThresholdCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(DrateRix.FxCompressor.ParamIndex.Threshold, NewValue)
    End Sub

    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTCompressor.Program_SetDeNormalizedParameter(DrateRix.FxCompressor.ParamIndex.Gain, NewValue)
    End Sub
#End Region

    ''' <summary>
    ''' Polls the compressor while the timer runs: CurCompression is a factor and is converted to dB
    ''' for the reduction meter, while Avg_dB is used for the level meter as it is.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Not Me.VSTCompressor Is Nothing Then
            Dim Max_dBLevel As Double = dB_Functions.Get_dB_from_Factor(VSTCompressor.CurCompression)
            ReductionLedCtrl.CurValue = Max_dBLevel
            ReductionLedCtrl.Redraw()


            Dim Avg_dBLevel As Double = VSTCompressor.Avg_dB
            LevelLedCtrl.CurValue = Avg_dBLevel
            LevelLedCtrl.Redraw()
        End If
    End Sub
End Class
