''' <summary>
''' One aux send: the target's name with mute (M) and pre-fader (P) switches on the first row, the
''' send level (same scale as the volume bar) and pan on the second. Each change is written into
''' AuxData and reported with SettingsChanged; a right click on level or pan resets it.
''' </summary>
Public Class GFAuxPanel
    Inherits GFControlClass

    ''' <summary>
    ''' This can be Nothing. Paint then draws nothing, and a press does nothing beyond the base
    ''' handling.
    ''' </summary>
    Public AuxData As iAudioChannelDefinitions.AuxDataClass

    Private Enum PartEnum
        None
        Level
        Pan
        Mute
        PreFader
    End Enum

    ''' <summary>
    ''' This is the part that took the current press. Level and pan drags keep following it even
    ''' after the pointer leaves that part. It is cleared on release and after a right click.
    ''' </summary>
    Private PressPart As PartEnum = PartEnum.None
    Private Shared TextFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Private Shared BarBack As New SolidBrush(Color.FromArgb(255, 52, 56, 64))
    Private Shared LevelBrush As New SolidBrush(Color.FromArgb(255, 90, 150, 210))
    Private Shared PanBrush As New SolidBrush(Color.FromArgb(255, 240, 160, 60))

    Public Event SettingsChanged(ByVal AuxID As Object)

    Public Sub New()
        Rect.Width = 100
        ' The 15-pixel name row with the switches sits above an 18-pixel row. Level and pan occupy
        ' y+16 to y+32.
        Rect.Height = 18 + 15
    End Sub

    ''' <summary>
    ''' Shows AuxData again after it was changed or replaced.
    ''' </summary>
    Public Sub Update()
        Redraw()
    End Sub

    Private Function PartRect(ByVal Part As PartEnum) As Rectangle
        Select Case Part
            ' Parts are laid out from the right edge. With Width 100 the level bar spans x+1 to
            ' x+65 and pan spans x+66 to x+98. The switches and bars do not overlap.
            Case PartEnum.Mute : Return New Rectangle(Rect.Right - 31, Rect.Y + 1, 14, 13)
            Case PartEnum.PreFader : Return New Rectangle(Rect.Right - 16, Rect.Y + 1, 14, 13)
            Case PartEnum.Level : Return New Rectangle(Rect.X + 1, Rect.Y + 16, Rect.Width - 36, 16)
            Case PartEnum.Pan : Return New Rectangle(Rect.Right - 34, Rect.Y + 16, 32, 16)
        End Select
        Return Rectangle.Empty
    End Function

    Private Function PartAt(ByVal X As Integer, ByVal Y As Integer) As PartEnum
        For Each Part As PartEnum In New PartEnum() {PartEnum.Mute, PartEnum.PreFader, PartEnum.Level, PartEnum.Pan}
            If PartRect(Part).Contains(X, Y) Then Return Part
        Next
        ' A point in a gap between parts gives None, so a press there neither drags nor toggles.
        Return PartEnum.None
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        If AuxData Is Nothing Then Return True
        Dim g As Graphics = e.Graphics
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleLeft)
            g.DrawString(AuxData.Name, TextFont, Brushes.Black, New RectangleF(Rect.X + 1, Rect.Y, Rect.Width - 34, 15), Fmt)
        End Using
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            DrawSwitch(g, PartRect(PartEnum.Mute), "M", AuxData.Muted, Brushes.Gold, Fmt)
            DrawSwitch(g, PartRect(PartEnum.PreFader), "P", AuxData.isPreFader, Brushes.SkyBlue, Fmt)

            Dim Level As Rectangle = PartRect(PartEnum.Level)
            g.FillRectangle(BarBack, Level)
            ' The fill width is the bar width times the fraction of the level on the volume bar's
            ' scale.
            g.FillRectangle(LevelBrush, Level.X, Level.Y, CInt(Level.Width * GFHVolumeBar.DbToFraction(AuxData.Level)), Level.Height)
            g.DrawRectangle(Pens.DimGray, Level)
            g.DrawString(Format(AuxData.Level, "#0.0") & " dB", TextFont, Brushes.White, Level, Fmt)

            Dim Pan As Rectangle = PartRect(PartEnum.Pan)
            Dim CX As Integer = Pan.X + Pan.Width \ 2
            ' Pan is clamped to -1..1 and scaled by half the width. With width 32, a pan of 0.5
            ' gives VX = CX + 8, so 8 pixels are filled to the right of centre.
            Dim VX As Integer = CX + CInt(Math.Min(1, Math.Max(-1, AuxData.Pan)) * (Pan.Width \ 2))
            g.FillRectangle(BarBack, Pan)
            ' At centre the fill would be zero wide, so it is skipped.
            If VX <> CX Then g.FillRectangle(PanBrush, Math.Min(CX, VX), Pan.Y + 2, Math.Abs(VX - CX), Pan.Height - 4)
            g.DrawRectangle(Pens.DimGray, Pan)
            g.DrawString(GFPanControl.Caption(AuxData.Pan), TextFont, Brushes.White, Pan, Fmt)
        End Using
        Return True
    End Function

    Private Sub DrawSwitch(ByVal g As Graphics, ByVal R As Rectangle, ByVal Text As String, ByVal IsOn As Boolean, ByVal OnBrush As Brush, ByVal Fmt As StringFormat)
        g.FillRectangle(If(IsOn, OnBrush, Brushes.Gainsboro), R)
        g.DrawRectangle(Pens.DimGray, R)
        g.DrawString(Text, TextFont, Brushes.Black, R, Fmt)
    End Sub

    Private Sub Changed()
        Redraw()
        ' This reads AuxData.ID, so it is reached only from paths that have already checked
        ' AuxData.
        RaiseEvent SettingsChanged(AuxData.ID)
    End Sub

    Private Sub SetFromX(ByVal X As Integer)
        ' The rectangle comes from the pressed part, not from the point under the mouse, so a drag
        ' past the bar keeps adjusting it.
        Dim R As Rectangle = PartRect(PressPart)
        If PressPart = PartEnum.Level Then
            Dim NewLevel As Double = GFHVolumeBar.FractionToDb(CDbl(X - R.X) / R.Width)
            ' An unchanged value returns before Changed, so moves that land on the same value
            ' neither redraw nor raise SettingsChanged.
            If NewLevel = AuxData.Level Then Exit Sub
            AuxData.Level = NewLevel
        ElseIf PressPart = PartEnum.Pan Then
            ' The offset from the centre is divided by half the width, clamped, and rounded to 2
            ' decimals. With R.X 66 and width 32 the centre is 82: X 90 gives 0.5, and X 120
            ' clamps to 1.
            Dim NewPan As Double = Math.Round(Math.Min(1, Math.Max(-1, (X - (R.X + R.Width \ 2)) / (R.Width / 2))), 2)
            If NewPan = AuxData.Pan Then Exit Sub
            AuxData.Pan = NewPan
        Else
            Exit Sub
        End If
        Changed()
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseDown(sender, e)
        If AuxData Is Nothing Then Exit Sub
        ' A right click resets only level (to 0 dB) or pan (to centre). PressPart is then cleared
        ' so the following moves do not drag.
        PressPart = PartAt(e.X, e.Y)
        If e.Button = MouseButtons.Right Then
            Select Case PressPart
                Case PartEnum.Level : AuxData.Level = 0 : Changed()
                Case PartEnum.Pan : AuxData.Pan = 0 : Changed()
            End Select
            PressPart = PartEnum.None
        ElseIf e.Button = MouseButtons.Left Then
            ' A left press sets the value at once from the press point. On the switches SetFromX
            ' does nothing, and they toggle on release instead.
            SetFromX(e.X)
        End If
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The base sets HandlingMouseDown only for a left press, so only left drags move level or
        ' pan.
        If HandlingMouseDown AndAlso AuxData IsNot Nothing Then SetFromX(e.X)
        MyBase.Handler_MouseMove(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseUp(sender, e)
        ' PressPart is cleared before any early exit, so every release ends the drag. A switch
        ' toggles only if the release is over the same part the press began on.
        Dim Part As PartEnum = PressPart
        PressPart = PartEnum.None
        If e Is Nothing OrElse AuxData Is Nothing OrElse PartAt(e.X, e.Y) <> Part Then Exit Sub
        If Part = PartEnum.Mute Then
            AuxData.Muted = Not AuxData.Muted
            Changed()
        ElseIf Part = PartEnum.PreFader Then
            AuxData.isPreFader = Not AuxData.isPreFader
            Changed()
        End If
    End Sub

End Class
