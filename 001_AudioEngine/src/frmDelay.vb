' Editor form for FxDelay that lays out six pots for left and right delay time, feedback and mix,
' plus a link button, and keeps them in step with the effect's parameters. Each pot's ValueChanged
' handler writes its display-unit value to the matching FxDelay parameter index 0 to 5. The
' effect's evUpdateControls event reads all seven parameters back into the controls. VSTDelay must
' be assigned before the controls raise events, since every handler dereferences it.
Imports AudioEngine.DrateRix

Public Class frmDelay
    Inherits frmVSTHolder

    ''' <summary>
    ''' Pen for the caption separator lines, with its width scaled by BriteRel.DPI.
    ''' </summary>
    Private LinePen As Pen = New Pen(System.Drawing.Color.Gray, BriteRel.DPI.ScaleY(2))
    Private Loaded As Boolean


    Private Sub frmDelay_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        Me.ScaleToDPI()

        Me.LoadBriteRel()
    End Sub

    ''' <summary>
    ''' Left pots under the "Left" caption, right pots under "Right", the link switch between them;
    ''' the separator lines of Post_Paint frame the two captions.
    ''' </summary>
    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke
        ' Array order must match FxDelay parameter indexes 0 to 5, since i selects MinValues,
        ' MaxValues and the position.
        Dim Pots() As BriteRel.GFPotParameter = {DelayTimeL, DelayFeedBackL, DelayMixL, DelayTimeR, DelayFeedBackR, DelayMixR}
        For i As Integer = 0 To 5
            ' Left pots start at x 16 and right pots at 280, each 68 apart: left at 16, 84 and
            ' 152, right at 280, 348 and 416.
            Pots(i).Rect = New Rectangle(If(i < 3, 16, 280) + (i Mod 3) * 68, 30, 60, 70)
            Pots(i).MinValue = FxDelay.MinValues(i)
            Pots(i).MaxValue = FxDelay.MaxValues(i)
            ' Index 0 of each group is the time pot, shown as a whole number; feedback and mix
            ' show two decimals.
            Pots(i).FormatString = If(i Mod 3 = 0, "#0", "#0.00")
            Me.GfControlContainer1.AddControl(Pots(i))
        Next
        Dim LeftLabel As New BriteRel.GFLabel("Left", ContentAlignment.TopCenter)
        LeftLabel.Rect = New Rectangle(80, 8, 80, 16)
        Dim RightLabel As New BriteRel.GFLabel("Right", ContentAlignment.TopCenter)
        RightLabel.Rect = New Rectangle(344, 8, 86, 16)
        Me.GfControlContainer1.AddControl(LeftLabel)
        Me.GfControlContainer1.AddControl(RightLabel)
        LinkButton.Rect = New Rectangle(226, 54, 46, 20)
        Me.GfControlContainer1.AddControl(LinkButton)
        Loaded = True
    End Sub

#Region "Custom painting"

    Private Sub GfControlContainer1_Post_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles GfControlContainer1.Post_Paint

        ' Coordinates are given in unscaled units and passed through BriteRel.DPI; the gaps from
        ' 80 to 160 and from 344 to 430 are where the Left and Right labels sit.
        Dim cY As Integer = BriteRel.DPI.ScaleY(16)
        e.Graphics.DrawLine(LinePen, BriteRel.DPI.ScaleX(16), cY, BriteRel.DPI.ScaleX(80), cY)
        e.Graphics.DrawLine(LinePen, BriteRel.DPI.ScaleX(160), cY, BriteRel.DPI.ScaleX(216), cY)
        e.Graphics.DrawLine(LinePen, BriteRel.DPI.ScaleX(280), cY, BriteRel.DPI.ScaleX(344), cY)
        e.Graphics.DrawLine(LinePen, BriteRel.DPI.ScaleX(430), cY, BriteRel.DPI.ScaleX(480), cY)

    End Sub
#End Region

#Region "Access to VSTDelay object"

    Public WithEvents VSTDelay As AudioEngine.DrateRix.FxDelay

#End Region

#Region "Update VSTDelayGUI to VSTDelay params on postback from VSTDelay"
    Private WithEvents DelayTimeL As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Time", "ms", 32, 32)
    Private WithEvents DelayFeedBackL As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Feedback", "", 32, 32)
    Private WithEvents DelayMixL As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Mix", "", 32, 32)

    Private WithEvents DelayTimeR As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Time", "ms", 32, 32)
    Private WithEvents DelayFeedBackR As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Feedback", "", 32, 32)
    Private WithEvents DelayMixR As BriteRel.GFPotParameter = New BriteRel.GFPotParameter("Mix", "", 32, 32)

    Private WithEvents LinkButton As BriteRel.GFButton = New BriteRel.GFButton("Link", "Link both channels")

    ''' <summary>
    ''' Reads display-unit values back into the pots. Parameter 6 is the link state, treated as on
    ''' when above 0.5 and shown by the button colour. Refresh repaints so the pots show the new
    ''' values.
    ''' </summary>
    Private Sub VSTDelay_evUpdateControls() Handles VSTDelay.evUpdateControls

        With Me.VSTDelay
            Me.DelayTimeL.CurValue = .Program_GetDeNormalizedParamValue(0)
            Me.DelayFeedBackL.CurValue = .Program_GetDeNormalizedParamValue(1)
            Me.DelayMixL.CurValue = .Program_GetDeNormalizedParamValue(2)

            Me.DelayTimeR.CurValue = .Program_GetDeNormalizedParamValue(3)
            Me.DelayFeedBackR.CurValue = .Program_GetDeNormalizedParamValue(4)
            Me.DelayMixR.CurValue = .Program_GetDeNormalizedParamValue(5)

            If .Program_GetDeNormalizedParamValue(6) > 0.5 Then
                Me.LinkButton.SetColor(BriteRel.GFButton.GFButtonColor.Selected)
            Else
                Me.LinkButton.SetColor(BriteRel.GFButton.GFButtonColor.Color)
            End If

            Me.Refresh()
        End With
    End Sub

    Private Sub LinkButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LinkButton.MouseUp
        ' Toggles link using the normalized value of parameter 6. When turning it on, left-channel
        ' parameters 0 to 2 are written again with their own values after link is set, so FxDelay
        ' processes those writes in the linked state.
        If Me.VSTDelay.Program_GetParamValue(6) > 0.5 Then
            Me.VSTDelay.Program_SetParameter(6, 0)
        Else
            Me.VSTDelay.Program_SetParameter(6, 1)
            Me.VSTDelay.Program_SetParameter(0, VSTDelay.Program_GetParamValue(0))
            Me.VSTDelay.Program_SetParameter(1, VSTDelay.Program_GetParamValue(1))
            Me.VSTDelay.Program_SetParameter(2, VSTDelay.Program_GetParamValue(2))
        End If

    End Sub

    ''' <summary>
    ''' Each handler passes the pot's display-unit value to FxDelay, which normalizes it with its
    ''' own MinValues and MaxValues, the same ranges the pots were given in LoadBriteRel.
    ''' </summary>
    Private Sub DelayTimeL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayTimeL.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(0, NewValue)
    End Sub
    Private Sub DelayFeedBackL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayFeedBackL.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub DelayMixL_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayMixL.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(2, NewValue)
    End Sub

    Private Sub DelayTimeR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayTimeR.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(3, NewValue)
    End Sub
    Private Sub DelayFeedBackR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayFeedBackR.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(4, NewValue)
    End Sub
    Private Sub DelayMixR_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles DelayMixR.ValueChanged
        Me.VSTDelay.Program_SetDeNormalizedParameter(5, NewValue)
    End Sub

#End Region

End Class
