' Editor form for the auto duck input effect. A single button shows the current duck channel and,
' when clicked, asks for a new one and writes it back to the effect. The effect's update event
' refreshes the button text.
Imports BriteRel

Public Class frmAutoDuckInput
    Public WithEvents VSTAutoDuckInput As DrateRix.FxAutoDuckInput

    Private WithEvents SetChannelButton As New BriteRel.GFButton("Auto duck channel: X", "")

    Private Loaded As Boolean

    Private Sub LoadBriteRel()
        GfControlContainer1.BackColor = Color.WhiteSmoke

        SetChannelButton.Rect = New Rectangle(20, 20, 200, 20)
        Me.GfControlContainer1.AddControl(SetChannelButton)

        Loaded = True
    End Sub

    Private Sub frmParamEQ_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CtrlContainer1.Controls.Add(GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub

    Private Sub VSTParamEQ_evUpdateControls() Handles VSTAutoDuckInput.evUpdateControls
        ' Updates that arrive before Load has placed the button are dropped.
        If Loaded Then
            SetChannelButton.Text = "Auto duck channel: " & VSTAutoDuckInput.Program_GetDeNormalizedParamValue(0)
            GfControlContainer1.Refresh()
        End If
    End Sub

    Private Sub SetChannelButton_Click(ByVal Button As System.Windows.Forms.KeyEventArgs) Handles SetChannelButton.Click
        ' The current channel is offered as the default answer; an empty or non-numeric reply
        ' changes nothing.
        Dim Temp As String = InputBox("Please type the new auto duck channel" & vbNewLine & "(1-100)", "Auto duck config", VSTAutoDuckInput.Program_GetDeNormalizedParamValue(0))
        Temp = Trim(Temp)
        If Temp = "" Then Exit Sub

        If IsNumeric(Temp) = False Then
            Exit Sub
        End If

        ' Rounds to the nearest integer with halves to even: 2.5 becomes 2, 3.5 becomes 4.
        Dim D As Double = Math.Round(CDbl(Temp))

        ' After rounding, the value is checked against the effect's shared bounds, and values
        ' outside them are ignored.
        If Not (D >= DrateRix.FxAutoDuckInput.MinValues(0) AndAlso D <= DrateRix.FxAutoDuckInput.MaxValues(0)) Then
            Exit Sub
        End If

        Dim N As Integer = CInt(D)

        VSTAutoDuckInput.Program_SetDeNormalizedParameter(0, N)
    End Sub
End Class
