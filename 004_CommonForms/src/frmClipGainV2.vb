' Shows a small trackbar popup for adjusting a clip's gain and reports each move to the owner
' through GainChanged as a dB value. Trackbar events are ignored until the form is shown. Only the
' first change asks the owner to save an undo step. The popup closes on Escape or Enter, after
' four seconds if the pointer never enters it, or once the pointer leaves its bounds after having
' entered.
Imports BriteRel

Public Class frmClipGainV2

    Public Event GainChanged(ByVal newGain_dB As Double, ByVal SaveUndo As Boolean)

    ''' <summary>
    ''' Starts True so the first GainChanged of this popup asks for an undo point. After that it
    ''' stays False, so one drag gives one undo step.
    ''' </summary>
    Private wSaveUndo As Boolean = True

    ''' <summary>
    ''' Used both as the pixel margin in tmrClose_Tick and as the steps-per-dB divisor in
    ''' TrackBar1_Scroll.
    ''' </summary>
    Private Const RectangleTolerance As Integer = 10
    Private MouseleaveCond1 As Boolean
    Private MouseleaveCond2 As Boolean

#Region " EVENTS "

    Private Sub frmClipGainV2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frmClipGainV2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = "+0.0 dB"
    End Sub

    Private Sub frmClipGainV2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim wDisplayRectangle As Rectangle

        wDisplayRectangle = Me.ClientRectangle
        e.Graphics.DrawRectangle(Pens.DimGray, 0, 0, wDisplayRectangle.Width - 1, wDisplayRectangle.Height - 1)
    End Sub

    Private Sub TrackBar1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TrackBar1.KeyUp
        If (e.KeyCode = Keys.Escape) OrElse (e.KeyCode = Keys.Enter) Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' True until frmClipGainV2_Shown, so setting up the trackbar before the form appears raises no
    ''' GainChanged.
    ''' </summary>
    Private SkipTrackBarEvents As Boolean = True
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.ValueChanged, TrackBar1.Scroll
        If SkipTrackBarEvents Then Exit Sub
        Dim WorkingZero As Integer = CInt(TrackBar1.Tag)
        ' The trackbar's Tag holds the position treated as 0 dB, and each step is a tenth of a dB.
        ' With Tag 0 and Value 35 this raises 3.5 dB.
        RaiseEvent GainChanged((TrackBar1.Value - TrackBar1.Tag) / RectangleTolerance, wSaveUndo)
        wSaveUndo = False
        UpdateTextCaption()


    End Sub

    Private Sub UpdateTextCaption()
        Dim wText As String
        ' The caption uses the raw Value in tenths. For example, 35 gives "+3.5 dB" and -12 gives
        ' "-1.2 dB".
        wText = Format(TrackBar1.Value / 10.0#, "0.0")
        If TrackBar1.Value >= 0 Then wText = "+" + wText
        Label1.Text = wText + " dB"
    End Sub

    Private Sub frmClipGainV2_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'NOTA: Events in Real Time cause problems in frmMain
        'For that reason, in Show Dialog Mode, we wont catch any events until we receive the "Show" one
        UpdateTextCaption()
        SkipTrackBarEvents = False
        ' If the pointer never enters the popup, tmrAutoClose closes it after 4000 ms.
        tmrAutoClose.Interval = 4000   'Autoclose
        tmrAutoClose.Enabled = True
    End Sub

    Private Sub frmClipGainV2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, TrackBar1.MouseEnter
        tmrClose.Enabled = True
    End Sub

    Private Sub tmrClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrClose.Tick
        Dim CloseCond As Boolean
        Dim DisplayRectangle As Rectangle

        ' The client rectangle is shifted up-left by the scaled margin and grown by the same
        ' amount. At 10 px on a 200x50 form, it covers x from -10 to 199 and y from -10 to 49
        ' relative to the form's Location.
        DisplayRectangle = Me.ClientRectangle
        DisplayRectangle.Offset(DPI.ScaleX(-RectangleTolerance), DPI.ScaleY(-RectangleTolerance))
        DisplayRectangle.Width += DPI.ScaleX(RectangleTolerance)
        DisplayRectangle.Height += DPI.ScaleY(RectangleTolerance)
        CloseCond = DisplayRectangle.Contains(MousePosition.X - Me.Location.X, MousePosition.Y - Me.Location.Y)
        If (CloseCond = False) Then
            Me.Close()
        End If
        ' Once the pointer has entered, closing depends only on this check, so the four-second
        ' auto-close is cancelled.
        tmrAutoClose.Enabled = False
    End Sub

    Private Sub tmrAutoClose_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrAutoClose.Tick
        Me.Close()
    End Sub

    Private Sub TrackBar1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrackBar1.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right-click resets the gain to 0. This sets Value, which raises ValueChanged, so
            ' GainChanged fires too.
            TrackBar1.Value = 0
        End If
    End Sub
#End Region

End Class
