' Provides the editor form for FxParamEq. Three pots for frequency, Q and gain are laid out on
' Load and send their changes through Program_SetDeNormalizedParameter. The effect's
' evUpdateControls event pushes the stored values back into the pots, and the Loaded flag keeps
' those updates out until the pots exist.
Option Strict On
Imports System.Threading.Thread

Partial Public Class frmParamEq

    Public WithEvents VSTParamEq As DrateRix.FxParamEq

    Private WithEvents FreqCtrl As New BriteRel.GFPotParameter("Freq", "Hz", 32, 32)
    Private WithEvents QCtrl As New BriteRel.GFPotParameter("Q", "", 32, 32)
    Private WithEvents GainCtrl As New BriteRel.GFPotParameter("Gain", "dB", 32, 32)

    Private Loaded As Boolean


    Public Sub New()
        '
        ' Required for Windows Forms Object Designer support
        '
        InitializeComponent()

    End Sub

    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = System.Drawing.Color.WhiteSmoke
        ' Each pot is 60 by 70 and shifted 82 pixels to the right, giving left edges at 16, 98 and
        ' 180.
        Dim r As New Rectangle(16, 4, 60, 70)
        Me.FreqCtrl.Rect = r

        r.Offset(82, 0)
        Me.QCtrl.Rect = r

        r.Offset(82, 0)
        Me.GainCtrl.Rect = r

        ' Ranges come from the effect's shared MinValues/MaxValues, so knob limits match the
        ' effect's normalization range.
        Me.FreqCtrl.MinValue = DrateRix.FxParamEq.MinValues(0)
        Me.FreqCtrl.MaxValue = DrateRix.FxParamEq.MaxValues(0)
        Me.FreqCtrl.FormatString = "#0"

        Me.QCtrl.MinValue = DrateRix.FxParamEq.MinValues(1)
        Me.QCtrl.MaxValue = DrateRix.FxParamEq.MaxValues(1)
        Me.QCtrl.FormatString = "#0.0"

        Me.GainCtrl.MinValue = DrateRix.FxParamEq.MinValues(2)
        Me.GainCtrl.MaxValue = DrateRix.FxParamEq.MaxValues(2)
        Me.GainCtrl.FormatString = "#0.0"

        Me.GfControlContainer1.AddControl(Me.FreqCtrl)
        Me.GfControlContainer1.AddControl(Me.QCtrl)
        Me.GfControlContainer1.AddControl(Me.GainCtrl)

        Loaded = True

    End Sub

    Private Sub frmParamEQ_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()
        Me.LoadBriteRel()


    End Sub



    Private Sub VSTParamEQ_evUpdateControls() Handles VSTParamEQ.evUpdateControls

        ' Updates that arrive before Load has built the pots are ignored.
        If Loaded Then
            Me.FreqCtrl.CurValue = Me.VSTParamEQ.Program_GetDeNormalizedParamValue(0)
            Me.QCtrl.CurValue = Me.VSTParamEQ.Program_GetDeNormalizedParamValue(1)
            Me.GainCtrl.CurValue = Me.VSTParamEQ.Program_GetDeNormalizedParamValue(2)

            Me.GfControlContainer1.Refresh()
        End If


    End Sub

    Private Sub FreqCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FreqCtrl.ValueChanged
        ' Frequency is truncated to whole hertz before normalizing; for example, 1234.8 becomes
        ' 1234.
        Me.VSTParamEQ.Program_SetDeNormalizedParameter(0, Int(NewValue))
    End Sub
    Private Sub QCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles QCtrl.ValueChanged
        Me.VSTParamEQ.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        Me.VSTParamEQ.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub


End Class
