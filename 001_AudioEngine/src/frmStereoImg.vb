''' <summary>
''' Provides the editor window for the FxStereoImg effect, with a Width pot and a Gain pot laid out
''' 82 pixels apart. On Load the pots take their ranges from FxStereoImg.MinValues and MaxValues and
''' Loaded is set, after which each evUpdateControls raised by the effect reloads both pots from
''' Program_GetDeNormalizedParamValue. Moving a pot writes its value back through
''' Program_SetDeNormalizedParameter, with Width truncated to a whole number by Int, so 57.8 is
''' stored as 57. Right-clicking resets Width to 100 and Gain to 0 dB. VSTParamEq must be assigned
''' before any pot is moved.
''' </summary>
Public Class frmStereoImg
    Public WithEvents VSTParamEq As DrateRix.FxStereoImg
    Private WithEvents WidthCtrl As New BriteRel.GFPotParameter("Width", "%", 32, 32)
    Private WithEvents GainCtrl As New BriteRel.GFPotParameter("Gain", "dB", 32, 32)
    Private Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        Dim R As New Rectangle(16, 4, 60, 70)

        WidthCtrl.Rect = R
        R.Offset(82, 0)
        GainCtrl.Rect = R

        WidthCtrl.MinValue = DrateRix.FxStereoImg.MinValues(0)
        WidthCtrl.MaxValue = DrateRix.FxStereoImg.MaxValues(0)
        WidthCtrl.FormatString = "#0"

        GainCtrl.MinValue = DrateRix.FxStereoImg.MinValues(1)
        GainCtrl.MaxValue = DrateRix.FxStereoImg.MaxValues(1)
        GainCtrl.FormatString = "#0.0"

        GfControlContainer1.AddControl(WidthCtrl)
        GfControlContainer1.AddControl(GainCtrl)

        Loaded = True

    End Sub

    Private Sub frmParamEQ_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()

    End Sub
    Private Sub VSTParamEQ_evUpdateControls() Handles VSTParamEq.evUpdateControls
        If Loaded = False Then Exit Sub
        WidthCtrl.CurValue = VSTParamEq.Program_GetDeNormalizedParamValue(0)
        GainCtrl.CurValue = VSTParamEq.Program_GetDeNormalizedParamValue(1)
        GfControlContainer1.Refresh()
    End Sub
    Private Sub WidthCtrl_RClick(ByVal Sender As Object) Handles WidthCtrl.RClick
        VSTParamEq.Program_SetDeNormalizedParameter(0, 100)
    End Sub
    Private Sub FreqCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles WidthCtrl.ValueChanged
        VSTParamEq.Program_SetDeNormalizedParameter(0, Int(NewValue))
    End Sub
    Private Sub GainCtrl_RClick(ByVal Sender As Object) Handles GainCtrl.RClick
        VSTParamEq.Program_SetDeNormalizedParameter(1, 0)
    End Sub
    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        VSTParamEq.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

End Class
