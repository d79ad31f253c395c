''' <summary>
''' Builds an amplifier-simulator panel with five knobs and two toggle buttons, and keeps them in
''' step with the VSTAmpSim parameters in both directions. On load, the container is added and
''' scaled. LoadBriteRel then positions the controls, copies each knob's range from
''' DrateRix.FxAmpSim by index, and sets Loaded. The evUpdateControls handler reads parameters 0 to
''' 6 back into the knobs and button colours, while the ValueChanged, RClick and Click handlers
''' write the user's changes out. Indexes 0 to 4 map to Gain, Bass, Middle, Treble and Master, 5 to
''' Boost, and 6 to Clean.
''' </summary>
Public Class frmAmpSim

    Private WithEvents GainCtrl As BriteRel.GFPotParameter
    Private WithEvents BassCtrl As BriteRel.GFPotParameter
    Private WithEvents MiddleCtrl As BriteRel.GFPotParameter
    Private WithEvents TrebleCtrl As BriteRel.GFPotParameter
    Private WithEvents MasterCtrl As BriteRel.GFPotParameter
    Private WithEvents CleanButton As BriteRel.GFButton
    Private WithEvents BoostButton As BriteRel.GFButton

    ''' <summary>
    ''' Set only at the end of LoadBriteRel; evUpdateControls checks it, so parameter updates that
    ''' arrive before layout do nothing.
    ''' </summary>
    Dim Loaded As Boolean

    Sub New()

        GainCtrl = New BriteRel.GFPotParameter("Gain", "", 32, 32)
        BassCtrl = New BriteRel.GFPotParameter("Bass", "", 32, 32)
        MiddleCtrl = New BriteRel.GFPotParameter("Middle", "", 32, 32)
        TrebleCtrl = New BriteRel.GFPotParameter("Treble", "", 32, 32)
        MasterCtrl = New BriteRel.GFPotParameter("Master", "dB", 32, 32)
        CleanButton = New BriteRel.GFButton("Clean", "Clean channel")
        BoostButton = New BriteRel.GFButton("Boost", "Solo boost")

        InitializeComponent()

    End Sub

    Private Sub LoadBriteRel()

        GfControlContainer1.BackColor = Color.WhiteSmoke

        ' One rectangle is moved along to lay out the row. The knobs land at x = 16, 86, 146, 206
        ' and 286, each 60 by 70, and after the last offset x is 356, where the buttons go.
        Dim R As New Rectangle(16, 4, 60, 70)

        GainCtrl.Rect = R : R.Offset(70, 0)
        BassCtrl.Rect = R : R.Offset(60, 0)
        MiddleCtrl.Rect = R : R.Offset(60, 0)
        TrebleCtrl.Rect = R : R.Offset(80, 0)
        MasterCtrl.Rect = R : R.Offset(70, 0)

        ' The buttons keep the 60-pixel width but are 24 high, stacked in one column at x = 356:
        ' Clean at y = 4 and Boost at y = 54.
        R.Height = 24
        CleanButton.Rect = R : R.Offset(0, 50)
        BoostButton.Rect = R

        ' Each knob takes its range from the FxAmpSim arrays at the same index it later uses for
        ' the VSTAmpSim parameter, so the array order and the parameter order must stay matched.
        GainCtrl.MinValue = DrateRix.FxAmpSim.MinValues(0)
        GainCtrl.MaxValue = DrateRix.FxAmpSim.MaxValues(0)
        GainCtrl.FormatString = "#0 %"

        BassCtrl.MinValue = DrateRix.FxAmpSim.MinValues(1)
        BassCtrl.MaxValue = DrateRix.FxAmpSim.MaxValues(1)
        BassCtrl.ValueDisplayMultiplier = 10
        BassCtrl.FormatString = "0.0"

        MiddleCtrl.MinValue = DrateRix.FxAmpSim.MinValues(2)
        MiddleCtrl.MaxValue = DrateRix.FxAmpSim.MaxValues(2)
        MiddleCtrl.ValueDisplayMultiplier = 10
        MiddleCtrl.FormatString = "0.0"

        TrebleCtrl.MinValue = DrateRix.FxAmpSim.MinValues(3)
        TrebleCtrl.MaxValue = DrateRix.FxAmpSim.MaxValues(3)
        TrebleCtrl.ValueDisplayMultiplier = 10
        TrebleCtrl.FormatString = "0.0"

        MasterCtrl.MinValue = DrateRix.FxAmpSim.MinValues(4)
        MasterCtrl.MaxValue = DrateRix.FxAmpSim.MaxValues(4)
        MasterCtrl.ValueDisplayMultiplier = 1
        MasterCtrl.FormatString = "0.0"

        GfControlContainer1.AddControl(GainCtrl)
        GfControlContainer1.AddControl(BassCtrl)
        GfControlContainer1.AddControl(MiddleCtrl)
        GfControlContainer1.AddControl(TrebleCtrl)
        GfControlContainer1.AddControl(MasterCtrl)
        GfControlContainer1.AddControl(CleanButton)
        GfControlContainer1.AddControl(BoostButton)

        Loaded = True

    End Sub

    Private Sub frmAmpSim_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The container is placed and scaled before LoadBriteRel lays out the controls in fixed
        ' pixel rectangles.
        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub

    Private Sub VSTAmpSim_evUpdateControls() Handles VSTAmpSim.evUpdateControls

        ' Until LoadBriteRel has run, the knobs have no ranges and are not in the container, so
        ' updates that arrive earlier are skipped.
        If Loaded Then

            ' Each knob is loaded with its parameter in denormalized form, so the value lies in
            ' the units of the range set in LoadBriteRel.
            GainCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(0)
            BassCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(1)
            MiddleCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(2)
            TrebleCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(3)
            MasterCtrl.CurValue = VSTAmpSim.Program_GetDeNormalizedParamValue(4)

            ' Any value above 0.5 counts as on; a value of exactly 0.5 shows as off.
            If VSTAmpSim(6) > 0.5 Then
                CleanButton.SetColor(BriteRel.GFButton.GFButtonColor.BUTTON_ON)
            Else
                CleanButton.SetColor(BriteRel.GFButton.GFButtonColor.BUTTON_OFF)
            End If

            If VSTAmpSim(5) > 0.5 Then
                BoostButton.SetColor(BriteRel.GFButton.GFButtonColor.BUTTON_ON)
            Else
                BoostButton.SetColor(BriteRel.GFButton.GFButtonColor.BUTTON_OFF)
            End If

            ' The panel is repainted once, after all seven controls are updated.
            Me.GfControlContainer1.Refresh()
        End If

    End Sub

    Private Sub GainCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles GainCtrl.ValueChanged
        ' Forwards the value in the knob's own units through the denormalized setter, the same
        ' path used by the other knobs.
        VSTAmpSim.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub

    Private Sub BassCtrl_RClick(ByVal Sender As Object) Handles BassCtrl.RClick
        ' Right-clicking a tone knob resets it to 0.5 in the knob's own units, sent through the
        ' same denormalized setter as a drag.
        VSTAmpSim.Program_SetDeNormalizedParameter(1, 0.5)
    End Sub

    Private Sub BassCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles BassCtrl.ValueChanged
        VSTAmpSim.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub

    Private Sub MiddleCtrl_RClick(ByVal Sender As Object) Handles MiddleCtrl.RClick
        VSTAmpSim.Program_SetDeNormalizedParameter(2, 0.5)
    End Sub

    Private Sub MiddleCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MiddleCtrl.ValueChanged
        VSTAmpSim.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

    Private Sub TrebleCtrl_RClick(ByVal Sender As Object) Handles TrebleCtrl.RClick
        VSTAmpSim.Program_SetDeNormalizedParameter(3, 0.5)
    End Sub

    Private Sub TrebleCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles TrebleCtrl.ValueChanged
        VSTAmpSim.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub

    Private Sub MasterCtrl_RClick(ByVal Sender As Object) Handles MasterCtrl.RClick
        ' Master resets to 0 rather than the 0.5 used by the tone knobs.
        VSTAmpSim.Program_SetDeNormalizedParameter(4, 0)
    End Sub

    Private Sub MasterCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles MasterCtrl.ValueChanged
        VSTAmpSim.Program_SetDeNormalizedParameter(4, NewValue)
    End Sub

    ''' <summary>
    ''' Toggles parameter 6 between raw values 0 and 1, without the denormalized setter. A stored
    ''' 0.5 is not below the threshold, so a click writes 0, which matches the off colour
    ''' evUpdateControls shows for it.
    ''' </summary>
    Private Sub CleanButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles CleanButton.Click

        If VSTAmpSim(6) < 0.5 Then
            VSTAmpSim.Program_SetParameter(6, 1)
        Else
            VSTAmpSim.Program_SetParameter(6, 0)
        End If

    End Sub

    ''' <summary>
    ''' Works the same way as the Clean toggle, but on parameter 5 for Boost.
    ''' </summary>
    Private Sub BoostButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles BoostButton.Click

        If VSTAmpSim(5) < 0.5 Then
            VSTAmpSim.Program_SetParameter(5, 1)
        Else
            VSTAmpSim.Program_SetParameter(5, 0)
        End If

    End Sub

End Class
