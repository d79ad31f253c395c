Imports BriteRel

''' <summary>
''' The controls of the built-in effects' editors and of the main window's quick-effect panels.
''' </summary>
Public Class EditorControlsTests

    ''' <summary>
    ''' Samples each LED 5 pixels into its slot and 6 pixels down, and compares the exact colour
    ''' with LightGreen. For example, width 200 and 10 LEDs give 20-pixel slots sampled at x = 75,
    ''' 95, and so on up to 255.
    ''' </summary>
    Private Function LitLeds(ByVal Meter As GFLedMeterCtrl, ByVal Shot As Bitmap) As String
        Dim Lit As String = ""
        For i As Integer = 0 To Meter.TotalLeds - 1
            Dim Px As Color = Shot.GetPixel(Meter.Rect.X + i * Meter.Rect.Width \ Meter.TotalLeds + 5, Meter.Rect.Y + 6)
            Lit &= If(Px.ToArgb = Color.LightGreen.ToArgb, "x", ".")
        Next
        Return Lit
    End Function

    <Fact>
    Public Sub A_led_meter_lights_its_value_share_from_the_chosen_side()
        Dim C As New TestContainer
        Dim Meter As New GFLedMeterCtrl With {.Rect = New Rectangle(70, 100, 200, 14), .TotalLeds = 10, .MinValue = -36, .MaxValue = 0, .CurValue = -18, .LightedLedBrush = Brushes.LightGreen}
        C.AddControl(Meter)
        ' -18 lies halfway through -36..0, so 5 of the 10 LEDs light from the left.
        Assert.Equal("xxxxx.....", LitLeds(Meter, C.Shot()))

        Meter.LeftToRight = False
        Meter.CurValue = -40
        ' -40 is below MinValue, so nothing lights.
        Assert.Equal("..........", LitLeds(Meter, C.Shot()))
        Meter.CurValue = -7.2
        ' -7.2 is (36 - 7.2) / 36 = 0.8 of the range, so 8 LEDs light, counted from the right.
        Assert.Equal("..xxxxxxxx", LitLeds(Meter, C.Shot()))
    End Sub

    <Fact>
    Public Sub An_equalizer_fader_spans_minus_12_to_plus_12_dB()
        Dim C As New TestContainer
        Dim Fader As New GFCommonFader With {.Rect = New Rectangle(16, 40, 40, 150)}
        C.AddControl(Fader)
        Dim Values As New List(Of Single)
        AddHandler Fader.ValueChanged, Sub(s, v) Values.Add(v)

        ' A press on the top row gives +12 and a drag far below gives -12. The release adds no
        ' entry, and a right-click resets to 0, so exactly three values are reported.
        C.Press(36, 40)
        C.MoveTo(36, 400, MouseButtons.Left)
        C.Release(36, 400)
        C.ClickAt(36, 100, MouseButtons.Right)

        Assert.Equal(New Single() {12, -12, 0}, Values.ToArray())
    End Sub

    <Fact>
    Public Sub A_text_parameter_follows_a_vertical_drag_within_its_range()
        Dim C As New TestContainer
        Dim Attack As New GFTextParameterCtrl("Attack", "ms") With {.Rect = New Rectangle(216, 8, 100, 20), .MinValue = 1, .MaxValue = 201, .CurValue = 100}
        C.AddControl(Attack)
        C.Press(280, 15)
        ' With range 1..201, a 10-pixel move up raises the value from 100 to 110. The drag to -500
        ' must stop at MaxValue, 201.
        C.MoveTo(280, 5, MouseButtons.Left)
        Assert.Equal(110.0F, Attack.CurValue)
        C.MoveTo(280, -500, MouseButtons.Left)
        C.Release(280, -500)
        Assert.Equal(201.0F, Attack.CurValue)
    End Sub

    Private Class ClickablePanel
        Inherits GFEffectPanel
        ''' <summary>
        ''' Exposes the protected OnMouseUp so the test can click without a container: left button,
        ''' 1 click, wheel delta 0.
        ''' </summary>
        Public Sub ClickAt(ByVal X As Integer, ByVal Y As Integer)
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub A_quick_effect_panel_reports_the_button_and_lights_it()
        Dim Panel As New ClickablePanel With {.Size = New Size(200, 44)}
        Dim Clicked As New List(Of Integer)
        AddHandler Panel.ButtonClicked, Sub(s, i) Clicked.Add(i)
        ' With Close, Options and Save hidden, the click at (20, 30) is expected to report index 3
        ' and light it. The click at (180, 30) reports 4 and leaves no button lit (-1).
        Panel.SetButtonVisibility(GfEffectButtonEnum.Close, False)
        Panel.SetButtonVisibility(GfEffectButtonEnum.Options, False)
        Panel.SetButtonVisibility(GfEffectButtonEnum.Save, False)

        Panel.ClickAt(20, 30)
        Assert.Equal(3, Panel.SelectedButtonIndex)
        Panel.ClickAt(180, 30)

        Assert.Equal(New Integer() {3, 4}, Clicked.ToArray())
        Assert.Equal(-1, Panel.SelectedButtonIndex)
    End Sub

End Class
