' Editor form with a single knob bound to parameter 0 of a DrateRix.FxVoiceRemoval effect. Turning
' the knob sends its value to the effect through Program_SetParameter, and the effect's
' evUpdateControls event copies the stored value back onto the knob.
Imports AudioEngine.AE

Public Class frmVoiceRemoval

    'Form implementation for VSTVoiceRemoval
    '----------------------------------------------------

    Public WithEvents VSTParamEq As DrateRix.FxVoiceRemoval

    'Locally used Control Objects
    Private WithEvents RemovalCtrl As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Removal", "", 32, 32)
    ''' <summary>
    ''' Set only at the end of LoadBriteRel.
    ''' </summary>
    Private Loaded As Boolean

#Region "Form code"

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        Dim R As Rectangle
        R = New Rectangle(16, 4, 60, 70)
        RemovalCtrl.Rect = R

        R.Offset(82, 0)

        '-----------------
        '-----------------

        With RemovalCtrl
            ' The knob range 0 to 1 matches the normalized parameter range, so values pass between
            ' knob and effect without conversion. The percent format multiplies by 100, so 0.5
            ' shows as 50 %.
            .MinValue = 0
            .MaxValue = 1
            .FormatString = "#0 %"
        End With
        GfControlContainer1.AddControl(RemovalCtrl)

        '-----------------
        '-----------------

        Loaded = True
    End Sub

    ''' <summary>
    ''' The container is added and scaled before LoadBriteRel runs. Loaded is set last, so update
    ''' events that arrive earlier are ignored.
    ''' </summary>
    Private Sub frmVoiceRemoval_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub

#End Region

    Private Sub VSTVoiceRemoval_evUpdateControls() Handles VSTParamEq.evUpdateControls
        If Not Loaded Then Exit Sub
        RemovalCtrl.CurValue = VSTParamEq(0)
        GfControlContainer1.Refresh()
    End Sub

    Private Sub RemovalCtrl_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles RemovalCtrl.ValueChanged
        VSTParamEq.Program_SetParameter(0, NewValue)
    End Sub

End Class
