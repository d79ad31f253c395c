' Provides the editor window for the saturation effect: three pots edit the effect's Saturation,
' Harmonics and Gain parameters in their denormalized ranges. Turning a pot calls
' Program_SetDeNormalizedParameter, which stores the value normalized to 0..1, recomputes the
' effect's processing factors and raises evUpdateControls, which this form handles by reloading
' all three pots from the effect. VSTSaturation must be assigned before any pot moves.
Imports AudioEngine.AE
Imports AudioEngine.FxUtil

Public Class frmSaturation
    Public WithEvents VSTSaturation As DrateRix.FxSaturation
    Private WithEvents FactorCtrl As New BriteRel.GFPotParameter("Saturation", "", 32, 32)
    Private WithEvents HarmonicsCtrl As New BriteRel.GFPotParameter("Harmonics", "", 32, 32)
    Private WithEvents GainCtrl As New BriteRel.GFPotParameter("Gain", "dB", 32, 32)
    Private Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' Pots are 60 by 70 and stepped 82 pixels apart, so they sit at x = 16, 98 and 180.
        Dim R As New Rectangle(16, 4, 60, 70)

        FactorCtrl.Rect = R
        R.Offset(82, 0)
        HarmonicsCtrl.Rect = R
        R.Offset(82, 0)
        GainCtrl.Rect = R

        FactorCtrl.MinValue = DrateRix.FxSaturation.MinValues(0)
        FactorCtrl.MaxValue = DrateRix.FxSaturation.MaxValues(0)
        FactorCtrl.FormatString = "#0 %"

        ' Ranges come from the effect's shared arrays so pot and effect share one scale; Harmonics
        ' spans 0 to 0.5, and at 0.5 the effect scales negative samples by 1 - 0.5 = 0.5.
        HarmonicsCtrl.MinValue = DrateRix.FxSaturation.MinValues(1)
        HarmonicsCtrl.MaxValue = DrateRix.FxSaturation.MaxValues(1)
        HarmonicsCtrl.FormatString = "#0 %"

        GainCtrl.MinValue = DrateRix.FxSaturation.MinValues(2)
        GainCtrl.MaxValue = DrateRix.FxSaturation.MaxValues(2)
        GainCtrl.FormatString = "#0.0"

        GfControlContainer1.AddControl(FactorCtrl)
        GfControlContainer1.AddControl(HarmonicsCtrl)
        GfControlContainer1.AddControl(GainCtrl)

        Loaded = True

    End Sub

    Private Sub frmSaturation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()

    End Sub
    Private Sub VSTSaturation_evUpdateControls() Handles VSTSaturation.evUpdateControls
        ' Events raised before LoadBriteRel has placed and ranged the pots are ignored.
        If Loaded = False Then Exit Sub
        FactorCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(0)
        HarmonicsCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(1)
        GainCtrl.CurValue = VSTSaturation.Program_GetDeNormalizedParamValue(2)
        GfControlContainer1.Refresh()
    End Sub
    Private Sub FactorCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FactorCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub
    Private Sub QCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles HarmonicsCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    ''' <summary>
    ''' Right-clicking the Gain pot resets it to 0 dB, a gain factor of 1.
    ''' </summary>
    Private Sub GainCtrl_RClick(ByVal Sender As Object) Handles GainCtrl.RClick
        VSTSaturation.Program_SetDeNormalizedParameter(2, 0)
    End Sub
    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTSaturation.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
End Class
