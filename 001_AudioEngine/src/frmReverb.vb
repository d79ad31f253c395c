''' <summary>
''' Hosts the three knobs that edit the reverb's decay time, first reflection and mix. The owning
''' reverb sets VSTReverb after construction. Its update event copies denormalized values into the
''' knobs, and each knob change writes its value back by index, so indices 0, 1 and 2 must match the
''' reverb's parameter order. Updates arriving before the Load handler finishes are ignored through
''' Loaded.
''' </summary>
Public Class frmReverb
    Inherits AudioEngine.frmVSTHolder

    Public Sub New()
        SizeCtrl = New BriteRel.GFPotParameter("Reverb Size", "Secs", 32, 32)
        FirstReflexCtrl = New BriteRel.GFPotParameter("1st Reflection", "ms", 32, 32)
        MixCtrl = New BriteRel.GFPotParameter("Mix", "", 32, 32)

        InitializeComponent()

    End Sub

    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke

        '*** Setup the position and menu strips for each control
        Dim r As New Rectangle(16, 4, 60, 70)
        ' Each knob takes a 60 by 70 box, shifted 82 pixels right for the next, so they sit at x
        ' 16, 98 and 180.
        Me.SizeCtrl.Rect = r
        r.Offset(82, 0)
        Me.FirstReflexCtrl.Rect = r
        r.Offset(82, 0)
        Me.MixCtrl.Rect = r

        '*** Setup the control properties
        Me.SizeCtrl.MinValue = DrateRix.FxReverb.MinValues(0)
        Me.SizeCtrl.MaxValue = DrateRix.FxReverb.MaxValues(0)
        Me.SizeCtrl.FormatString = "#0.0"

        Me.FirstReflexCtrl.MinValue = DrateRix.FxReverb.MinValues(1)
        Me.FirstReflexCtrl.MaxValue = DrateRix.FxReverb.MaxValues(1)
        Me.FirstReflexCtrl.FormatString = "#0"

        Me.MixCtrl.MinValue = DrateRix.FxReverb.MinValues(2)
        Me.MixCtrl.MaxValue = DrateRix.FxReverb.MaxValues(2)
        ' Mix runs 0 to 1, so "#0%" shows 0.1 as 10%.
        Me.MixCtrl.FormatString = "#0%"


        '*** Add controls to the control array *IN ORDER*
        Me.GfControlContainer1.AddControl(SizeCtrl)
        Me.GfControlContainer1.AddControl(FirstReflexCtrl)
        Me.GfControlContainer1.AddControl(MixCtrl)

        ' Set last so the update handler touches the knobs only after their ranges are in place.
        Loaded = True
    End Sub


    Private Sub frmReverb_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)

        Me.ScaleToDPI()

        '*** Setup the Graphical Controls (only once when the Form is created)
        LoadBriteRel()
    End Sub

    Private Loaded As Boolean
    ''' <summary>
    ''' Raised on each parameter set, program change and first editor open.
    ''' </summary>
    Private Sub VSTReverb_evUpdateControls() Handles VSTReverb.evUpdateControls
        If Loaded = False Then Exit Sub

        Me.SizeCtrl.CurValue = Me.VSTReverb.Program_GetDeNormalizedParamValue(0)
        Me.FirstReflexCtrl.CurValue = Me.VSTReverb.Program_GetDeNormalizedParamValue(1)
        Me.MixCtrl.CurValue = Me.VSTReverb.Program_GetDeNormalizedParamValue(2)
        Me.GfControlContainer1.Refresh()
    End Sub

    Private Sub SizeCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles SizeCtrl.ValueChanged
        ' The reverb normalizes this value and recomputes its delay taps.
        Me.VSTReverb.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub FirstReflexCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles FirstReflexCtrl.ValueChanged
        Me.VSTReverb.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub MixCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MixCtrl.ValueChanged
        Me.VSTReverb.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

End Class
