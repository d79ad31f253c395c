' Editor form for a chorus effect with three knobs (frequency, delay and mix) bound to parameter
' indices 0, 1 and 2 of VSTChorus. On Load it adds the custom container, scales it for DPI and
' lays out the knobs using ranges taken from FxChorus. Knob changes are pushed to the effect in
' real units, and evUpdateControls pulls the current values back into the knobs.
Partial Public Class frmChorus
    Private Loaded As Boolean
    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke

        ' Each knob is 60×70 pixels, and offsetting by 82 places them at x = 16, 98 and 180.
        Dim R As New Rectangle(16, 4, 60, 70)
        FreqCtrl.Rect = R
        R.Offset(82, 0)
        DelayCtrl.Rect = R
        R.Offset(82, 0)
        MixCtrl.Rect = R

        Me.FreqCtrl.MinValue = DrateRix.FxChorus.MinValues(0)
        Me.FreqCtrl.MaxValue = DrateRix.FxChorus.MaxValues(0)
        Me.FreqCtrl.FormatString = "#0.0"
        Me.DelayCtrl.MinValue = DrateRix.FxChorus.MinValues(1)
        Me.DelayCtrl.MaxValue = DrateRix.FxChorus.MaxValues(1)
        Me.DelayCtrl.FormatString = "#0.0"
        Me.MixCtrl.MinValue = DrateRix.FxChorus.MinValues(2)
        Me.MixCtrl.MaxValue = DrateRix.FxChorus.MaxValues(2)
        Me.MixCtrl.FormatString = "#0%"

        Me.GfControlContainer1.AddControl(FreqCtrl)
        Me.GfControlContainer1.AddControl(DelayCtrl)
        Me.GfControlContainer1.AddControl(MixCtrl)

        ' Set last so that evUpdateControls ignores updates arriving before the knobs are ranged
        ' and placed.
        Loaded = True
    End Sub
    Private Sub frmChorus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub

    Private Sub VSTChorus_evUpdateControls() Handles VSTChorus.evUpdateControls
        If Loaded Then
            ' The values come back in real units, matching the Min/Max ranges the knobs were
            ' given.
            Me.FreqCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(0)
            Me.DelayCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(1)
            Me.MixCtrl.CurValue = VSTChorus.Program_GetDeNormalizedParamValue(2)

            Me.GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub Freq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FreqCtrl.ValueChanged
        VSTChorus.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub
    Private Sub Delay_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayCtrl.ValueChanged
        VSTChorus.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub Mix_RClick(ByVal Sender As Object) Handles MixCtrl.RClick
    End Sub
    Private Sub Mix_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MixCtrl.ValueChanged
        VSTChorus.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub
End Class
