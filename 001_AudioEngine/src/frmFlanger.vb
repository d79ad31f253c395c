' Editor form for a flanger effect. On Load it adds a custom control container, scales for DPI and
' lays out three value controls whose ranges come from FxFlanger's shared MinValues and MaxValues.
' User changes go to the effect as real-world values by parameter index (0 frequency, 1 delay, 2
' mix). The effect's evUpdateControls event copies current values back into the controls and
' repaints them.
Imports System.Drawing

Partial Public Class frmFlanger
    Inherits AudioEngine.frmVSTHolder

    Public WithEvents VSTFlanger As AudioEngine.DrateRix.FxFlanger

    ''' <summary>
    ''' Set at the end of layout. Update events arriving before then are ignored because the
    ''' controls have no ranges or positions yet.
    ''' </summary>
    Private Loaded As Boolean

    Private Sub LoadBriteRel()

        Me.GfControlContainer1.BackColor = Color.WhiteSmoke
        ' Controls sit in 60x70 cells 82 px apart, at x = 16, 98 and 180. Rectangle is a value
        ' type, so each control keeps its own copy before the next Offset.
        Dim ctrlRect As New Rectangle(16, 4, 60, 70)
        FreqCtrl.Rect = ctrlRect
        ctrlRect.Offset(82, 0)

        DelayCtrl.Rect = ctrlRect
        ctrlRect.Offset(82, 0)

        MixCtrl.Rect = ctrlRect

        FreqCtrl.MinValue = DrateRix.FxFlanger.MinValues(0)
        FreqCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(0)
        FreqCtrl.FormatString = "#0.0"

        DelayCtrl.MinValue = DrateRix.FxFlanger.MinValues(1)
        DelayCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(1)
        DelayCtrl.FormatString = "#0.0"

        MixCtrl.MinValue = DrateRix.FxFlanger.MinValues(2)
        MixCtrl.MaxValue = DrateRix.FxFlanger.MaxValues(2)
        MixCtrl.FormatString = "#0%"

        GfControlContainer1.AddControl(FreqCtrl)
        GfControlContainer1.AddControl(DelayCtrl)
        GfControlContainer1.AddControl(MixCtrl)

        Loaded = True
    End Sub

    Private Sub frmFlanger_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load


        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()
        LoadBriteRel()

    End Sub


    Private Sub VSTFlanger_evUpdateControls() Handles VSTFlanger.evUpdateControls

        If Loaded Then

            ' Values are read back in real-world units, matching the ranges given to each control
            ' during layout.
            FreqCtrl.CurValue = VSTFlanger.Program_GetDeNormalizedParamValue(0)
            DelayCtrl.CurValue = VSTFlanger.Program_GetDeNormalizedParamValue(1)
            MixCtrl.CurValue = VSTFlanger.Program_GetDeNormalizedParamValue(2)

            Me.GfControlContainer1.Refresh()

        End If
    End Sub

    Private Sub Freq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FreqCtrl.ValueChanged

        VSTFlanger.Program_SetDeNormalizedParameter(0, NewValue)

    End Sub

    Private Sub Delay_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayCtrl.ValueChanged

        VSTFlanger.Program_SetDeNormalizedParameter(1, NewValue)

    End Sub

    Private Sub Mix_RClick(ByVal Sender As Object) Handles MixCtrl.RClick


    End Sub

    Private Sub Mix_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MixCtrl.ValueChanged

        VSTFlanger.Program_SetDeNormalizedParameter(2, NewValue)

    End Sub
End Class
