' A popup gain picker. Hovering over one of five panels maps the mouse's horizontal position to a
' gain within a 3 dB span that starts at that panel's Tag value. Hovering over one of six labels
' takes the gain from the label's own text. Panel and label hover exclude each other: entering one
' clears the other's selection and invalidates, so only the active control paints a highlight.
' Clicking any panel or label raises GainChanged with the current Gain and closes the form.
' BigFont is created on Load and disposed with the form.
Option Strict On
Imports TrackEditor
Imports System.Drawing.Drawing2D
Public Class frmGainSelect
    Public SelectedPanel As Panel
    Public LastMouseOverX As Integer
    Public SelectedLabel As Label
    Public BigFont As Font
    Private wGain As Double = 0
    Public Event GainChanged(ByVal newGain As Double)
    ''' <summary>
    ''' The setter also shows the value in Label7, rounded to one decimal, with an explicit "+" for
    ''' positive values. For example, 1.26 gives "+1.3 dB", 0 gives "0.0 dB", and negative values
    ''' show their own sign.
    ''' </summary>
    Public Property Gain() As Double
        Get
            Return wGain
        End Get
        Set(ByVal value As Double)
            wGain = value
            If wGain > 0 Then
                Label7.Text = "+" & Format(Math.Round(value, 1), "0.0") & " dB"
            Else
                Label7.Text = Format(Math.Round(value, 1), "0.0") & " dB"
            End If
        End Set
    End Property

    Private Sub Panel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel1.Click, Panel2.Click, Panel3.Click, Panel4.Click, Panel5.Click
        RaiseEvent GainChanged(Gain())
        Me.Close()
    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, Panel2.MouseMove, Panel3.MouseMove, Panel4.MouseMove, Panel5.MouseMove
        ' Compared before SelectedPanel is overwritten, so moving onto another panel at the same X
        ' still recomputes the gain and repaints.
        Dim panelChanged As Boolean = SelectedPanel IsNot sender
        SelectedPanel = DirectCast(sender, Panel)
        If SelectedLabel IsNot Nothing Then
            InvalidateLabels()
            SelectedLabel = Nothing
        End If
        If LastMouseOverX <> e.X OrElse panelChanged Then
            LastMouseOverX = e.X
            Label7.Text = CStr(LastMouseOverX)
            InvalidatePanels()
            ' Gain is Tag + 3 * X / Width. For example, a 200 px panel with Tag -6 and X = 100
            ' gives -6 + 1.5 = -4.5 dB. Tag must convert with CDbl or this throws.
            Gain = e.X / CDbl(SelectedPanel.Width) * 3.0 + CDbl(SelectedPanel.Tag)
        End If
    End Sub

    Private Sub InvalidatePanels()
        Panel1.Invalidate()
        Panel2.Invalidate()
        Panel3.Invalidate()
        Panel4.Invalidate()
        Panel5.Invalidate()
    End Sub

    Private Sub InvalidateLabels()
        Label1.Invalidate()
        Label2.Invalidate()
        Label3.Invalidate()
        Label4.Invalidate()
        Label5.Invalidate()
        Label6.Invalidate()
    End Sub

    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint, Panel2.Paint, Panel3.Paint, Panel4.Paint, Panel5.Paint
        Dim p As Panel = DirectCast(sender, Panel)

        ' Only the hovered panel draws the 2 px green marker and the frame. InvalidatePanels
        ' repaints every panel, so the previous panel's marker disappears.
        If SelectedPanel Is sender Then

            e.Graphics.DrawRectangle(Pens.Green, LastMouseOverX, 0, 2, p.ClientRectangle.Height)
            With p.ClientRectangle
                ' The rectangle starts at -1 and is Width + 2 wide, so its side edges fall outside
                ' the client area and only the top and bottom lines show.
                e.Graphics.DrawRectangle(Pens.Gray, -1, 0, .Width + 2, .Height - 1)
            End With

        End If
    End Sub

    Private Sub GainLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label6.Click, Label5.Click, Label4.Click, Label3.Click, Label2.Click, Label1.Click
        ' Panel state is reset, but Gain keeps the value set when this label was hovered.
        LastMouseOverX = 0
        SelectedPanel = Nothing
        RaiseEvent GainChanged(Gain())
        Me.Close()
    End Sub

    Private Sub GainLabel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label6.MouseMove, Label5.MouseMove, Label4.MouseMove, Label3.MouseMove, Label2.MouseMove, Label1.MouseMove
        If SelectedPanel IsNot Nothing Then
            LastMouseOverX = 0
            SelectedPanel = Nothing
            InvalidatePanels()
        End If
        If SelectedLabel IsNot sender Then
            SelectedLabel = DirectCast(sender, Label)
            InvalidateLabels()
            ' The label text must be numeric for CDbl, and parsing follows the current culture.
            Gain = CDbl(DirectCast(sender, Label).Text)
        End If
    End Sub

    Private Sub GainLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Label6.Paint, Label5.Paint, Label4.Paint, Label3.Paint, Label2.Paint, Label1.Paint
        Dim l As Label = DirectCast(sender, Label)
        With e.Graphics
            If SelectedLabel Is sender Then
                Dim r As Rectangle = l.ClientRectangle
                r.Width -= 1
                r.Height -= 1
                .SmoothingMode = SmoothingMode.AntiAlias
                e.Graphics.FillEllipse(Brushes.LightBlue, r)
                .DrawEllipse(Pens.DodgerBlue, r)

                ' The bold text is centred in the ellipse by half-differences. For example, an
                ' ellipse 40 px wide with text 20 px wide gives x = 10.
                Dim s As SizeF = e.Graphics.MeasureString(l.Text, BigFont)
                Dim x As Integer = CInt(r.Width / 2 - s.Width / 2)
                Dim y As Integer = CInt(r.Height / 2 - s.Height / 2)
                .DrawString(l.Text, BigFont, Brushes.Black, x, y)
            End If
        End With
    End Sub

    Private Sub frmGainSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BigFont = New Font(Label1.Font.FontFamily, Label1.Font.Size + 1, FontStyle.Bold)
    End Sub

    Private Sub frmGainSelect_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If BigFont IsNot Nothing Then
            BigFont.Dispose()
            BigFont = Nothing
        End If
    End Sub

    Private Sub frmGainSelect_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ' Losing focus dismisses the popup without raising GainChanged.
        Me.Close()
    End Sub

    Private Sub frmGainSelect_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Width - 1 and Height - 1 keep the one-pixel border inside the client area.
        e.Graphics.DrawRectangle(Pens.DarkGray, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
    End Sub
End Class
