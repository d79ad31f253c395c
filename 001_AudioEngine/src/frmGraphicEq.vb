''' <summary>
''' Editor form for the graphic EQ effect, drawing ten band faders, an output gain fader, and low
''' and high cut frequency boxes with on/off buttons inside GfControlContainer1. User changes are
''' sent to the effect as parameters: 0 low cut on, 1 low cut frequency, 2 to 11 band gains, 12 high
''' cut on, 13 high cut frequency, 14 gain. The effect's evUpdateControls event copies parameter
''' values back into the controls once Loaded is set.
''' </summary>
Public Class frmGraphicEq

    Public WithEvents VSTGraphicEq As AudioEngine.DrateRix.FxGraphicEq

    Private WithEvents LowCutButton As New BriteRel.GFButton("On", "Turn on low cut")
    Private WithEvents HiCutButton As New BriteRel.GFButton("On", "Turn on hi cut")
    Private WithEvents LowCutFreq As New BriteRel.GFTextParameterCtrl("Low cut freq", "Hz")
    Private WithEvents HiCutFreq As New BriteRel.GFTextParameterCtrl("Hi cut freq", "kHz")
    ''' <summary>
    ''' Eleven slots: 0 to 9 are the bands and 10 is the output gain.
    ''' </summary>
    Dim Faders(10) As BriteRel.GFCommonFader
    ''' <summary>
    ''' Set at the end of LoadBriteRel; updates that arrive earlier are ignored because the controls
    ''' do not exist yet.
    ''' </summary>
    Dim Loaded As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub LoadBriteRel()
        Me.GfControlContainer1.BackColor = Color.WhiteSmoke

        Dim ButtonRect As New Rectangle(150, 4, 32, 20)
        Dim FreqRect As New Rectangle(8, 4, 150, 16)
        LowCutButton.Rect = ButtonRect
        LowCutFreq.Rect = FreqRect
        LowCutFreq.ParameterBox_X = 80
        ' Ranges come from the effect's shared arrays so the box matches parameter 1; the high cut
        ' box below uses parameter 13.
        LowCutFreq.MinValue = DrateRix.FxGraphicEq.MinValues(1)
        LowCutFreq.MaxValue = DrateRix.FxGraphicEq.MaxValues(1)
        GfControlContainer1.AddControl(LowCutFreq)
        GfControlContainer1.AddControl(LowCutButton)


        ' The high cut pair sits 330 pixels to the right of the low cut pair.
        ButtonRect.Offset(330, 0) : FreqRect.Offset(330, 0)
        HiCutButton.Rect = ButtonRect
        HiCutFreq.Rect = FreqRect
        HiCutFreq.ParameterBox_X = 80
        HiCutFreq.MinValue = DrateRix.FxGraphicEq.MinValues(13)
        HiCutFreq.MaxValue = DrateRix.FxGraphicEq.MaxValues(13)
        GfControlContainer1.AddControl(HiCutFreq)
        GfControlContainer1.AddControl(HiCutButton)

        Dim FaderRect As New Rectangle(16, 40, 40, 150)
        For c As Integer = 0 To 9
            Faders(c) = New BriteRel.GFCommonFader
            Faders(c).Rect = FaderRect
            ' Name carries the band index used to pick the parameter when the fader moves.
            Faders(c).Name = c
            Faders(c).Title = CInt(DrateRix.FxGraphicEq.Freqs(c))
            If c = 9 Then Faders(c).Title &= " Hz" : Faders(c).Rect.X += 8 : Faders(c).Rect.Width = 50
            FaderRect.Offset(44, 0)
            Me.GfControlContainer1.AddControl(Faders(c))
            AddHandler Faders(c).ValueChanged, AddressOf FreqGain_ValueChanged
        Next

        ' Starting at X 16 and stepping 44 per band, the ten bands leave FaderRect at X 456, and
        ' this 20 pixel gap puts the gain fader at 476.
        FaderRect.Offset(20, 0)
        Faders(10) = New BriteRel.GFCommonFader : Faders(10).Name = "10" : Faders(10).Rect = FaderRect
        Faders(10).Title = "Gain"
        Faders(10).TitleBrush = Brushes.Crimson
        Faders(10).zOrder = 10
        FaderRect.Offset(44, 0)
        Me.GfControlContainer1.AddControl(Faders(10))
        AddHandler Faders(10).ValueChanged, AddressOf FreqGain_ValueChanged

        Dim dBlabel As New BriteRel.GFLabel("dB")
        ' After the last 44 step FaderRect.Left is 520, so the label lands at X 504 and Y 174,
        ' near the lower right of the gain fader, whose bottom is 190.
        dBlabel.Rect.X = FaderRect.Left - 16 : dBlabel.Rect.Width = 20 : dBlabel.Rect.Height = 20
        dBlabel.Rect.Y = FaderRect.Bottom - 16
        Me.GfControlContainer1.AddControl(dBlabel)
        Loaded = True


    End Sub

    Private Sub frmGraphicEQ_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The container is placed and scaled before the custom controls are built, and Loaded is
        ' set only once they exist.
        CtrlContainer1.Controls.Add(Me.GfControlContainer1)
        ScaleToDPI()
        LoadBriteRel()
    End Sub
    Private Sub VSTGraphicEQ_evUpdateControls() Handles VSTGraphicEq.evUpdateControls
        If Loaded = False Then Exit Sub
        With VSTGraphicEq
            For c As Integer = 0 To DrateRix.FxGraphicEq.Bands - 1
                Faders(c).CurValue = .Program_GetDeNormalizedParamValue(2 + c)
            Next
            ' Faders.Length - 1 is 10, the gain fader, which maps to parameter 14.
            Faders(Faders.Length - 1).CurValue = .Program_GetDeNormalizedParamValue(14)
            LowCutFreq.CurValue = .Program_GetDeNormalizedParamValue(1)
            HiCutFreq.CurValue = .Program_GetDeNormalizedParamValue(13)
            ' On/off flags are normalized values: above 0.5 shows green, otherwise red.
            If .Program_GetParamValue(0) > 0.5 Then LowCutButton.SetColor(BriteRel.GFButton.GFButtonColor.Green) Else LowCutButton.SetColor(BriteRel.GFButton.GFButtonColor.Red)
            If .Program_GetParamValue(12) > 0.5 Then HiCutButton.SetColor(BriteRel.GFButton.GFButtonColor.Green) Else HiCutButton.SetColor(BriteRel.GFButton.GFButtonColor.Red)
        End With
        GfControlContainer1.Refresh()
    End Sub
    Private Sub FreqGain_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)
        ' The fader's Name is turned back into its index: 10 goes to parameter 14, and a band 0 to
        ' 9 goes to parameter Index + 2.
        Dim Index As Integer = CInt(CType(Sender, BriteRel.GFCommonFader).Name)
        If Index <> 10 Then VSTGraphicEq.Program_SetDeNormalizedParameter(Index + 2, NewValue) Else VSTGraphicEq.Program_SetDeNormalizedParameter(14, NewValue)
    End Sub
    Private Sub LowCutFreq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles LowCutFreq.ValueChanged
        VSTGraphicEq.Program_SetDeNormalizedParameter(1, NewValue)
    End Sub
    Private Sub HiCutFreq_ValueChanged(ByVal Sender As Object, ByVal NewValue As Single) Handles HiCutFreq.ValueChanged
        VSTGraphicEq.Program_SetDeNormalizedParameter(13, NewValue)
    End Sub

    Private Sub LowCutButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LowCutButton.MouseUp
        ' Toggles with normalized values: a flag below 0.5 becomes 1, otherwise it becomes 0.
        If VSTGraphicEq.Program_GetParamValue(0) < 0.5 Then VSTGraphicEq.Program_SetParameter(0, 1) Else VSTGraphicEq.Program_SetParameter(0, 0)
    End Sub

    Private Sub HiCutButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HiCutButton.MouseUp
        If VSTGraphicEq.Program_GetParamValue(12) < 0.5 Then VSTGraphicEq.Program_SetParameter(12, 1) Else VSTGraphicEq.Program_SetParameter(12, 0)
    End Sub
End Class
