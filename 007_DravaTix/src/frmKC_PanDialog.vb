' Lets the user adjust a pan value between -1 and 1 from the keyboard and shows it in TextBox1 as
' text such as "Center" or "25 % Left". Every change, including assigning Pan, goes through
' ChangeTextBoxValue, which bounds the value and rewrites the text. The key handlers mark input
' handled, so the box is not typed into directly. F1, or showing the form with audio notifications
' on, reads the dialog's texts aloud.
Imports GlobalDefinitions
Public Class frmKC_PanDialog

    Private wPan As Double

    ''' <summary>
    ''' Setting Pan also shows the value in TextBox1.
    ''' </summary>
    Public Property Pan As Double
        Get
            Return wPan
        End Get
        Set(value As Double)
            wPan = value
            ChangeTextBoxValue(0)
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Down
                ChangeTextBoxValue(-0.01)

            Case Windows.Forms.Keys.Up
                ChangeTextBoxValue(0.01)

            Case Windows.Forms.Keys.PageDown
                ChangeTextBoxValue(-0.1)

            Case Windows.Forms.Keys.PageUp
                ChangeTextBoxValue(0.1)

            Case Windows.Forms.Keys.F1
                ReadText(500)

        End Select
        e.Handled = True
    End Sub

    Sub ChangeTextBoxValue(AddVal As Double)
        Me.wPan = Util.FixBound(AddVal + wPan, -1.0, 1.0)
        Dim TextResult As String = ""
        If wPan = 0 Then
            TextResult = "Center"
        ElseIf wPan < 0 Then
            ' Rounding to 6 decimals before Int absorbs floating-point error: -0.29 * 100 * -1 is
            ' 28.999999999999996, which Int alone would turn into 28, while the rounded value
            ' gives 29.
            TextResult = CInt(Int(Math.Round(Me.wPan * 100 * -1, 6))) & " % Left"
        Else
            TextResult = CInt(Int(Math.Round(Me.wPan * 100, 6))) & " % Right"
        End If
        TextBox1.Text = TextResult
    End Sub

    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Marking KeyPress handled keeps typed characters out of TextBox1.
        e.Handled = True
    End Sub

    Private Sub TextBox1_KeyUp(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyUp
        e.Handled = True
    End Sub

    Private Sub frmKC_PanDialog_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If frmKeyboardController.KCSettings.AudioNotifications Then
            Me.ReadText(500)
        End If
    End Sub

    Private Sub ReadText(DelayMS As Integer)
        ' Speaks the form title and both label texts, one per line, passing DelayMS on to
        ' TTS_Class.NotifyAsync.
        TTS_Class.NotifyAsync(Me.Text & vbCrLf & Label2.Text & vbCrLf & Label3.Text, DelayMS)
    End Sub
End Class
