''' <summary>
''' Dialog for typing a number, nudging it with arrow and page keys, and optionally hearing its
''' labels read aloud. The text box is the only storage. Value parses it on demand, and
''' ChangeTextBoxValue parses it, adds a step, passes the result through FixBound with -60 and 6,
''' and writes it back. When the dialog is shown with audio notifications on, or when F1 is pressed,
''' the three labels are spoken through TTS_Class after 500 ms.
''' </summary>
Public Class frmKC_VolDialog

    Public Property Value() As Double
        Get
            Try
                Dim TheText As String = Trim(Me.TextBox1.Text)
                ' Val only accepts "." as a decimal point, so "1,5" would read as 1 without this
                ' step and reads as 1.5 with it.
                TheText = Replace(TheText, ",", ".",,, CompareMethod.Binary)
                Return Val(TheText)
            Catch ex As Exception
                Return 0
            End Try

        End Get
        Set(ByVal Value As Double)
            ' CStr follows the current culture and may write a comma, which the getter turns back
            ' into a point.
            Me.TextBox1.Text = CStr(Value)
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' A zero step sends the typed text through the same parse and FixBound call, so OK leaves
        ' the adjusted number in the box.
        ChangeTextBoxValue(0)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Select Case (e.KeyCode)
            Case Keys.Down
                ChangeTextBoxValue(-0.1)
                ' Marking the key as handled keeps the text box from acting on it itself.
                e.Handled = True
            Case Keys.Up
                ChangeTextBoxValue(0.1)
                e.Handled = True
            Case Keys.PageDown
                ChangeTextBoxValue(-3)
                e.Handled = True
            Case Keys.PageUp
                ChangeTextBoxValue(3)
                e.Handled = True
            Case Keys.F1
                ReadText(500)
                e.Handled = True
        End Select
    End Sub

    Private Sub ChangeTextBoxValue(ByVal AddValue As Double)
        Dim TheText As String = Trim(Me.TextBox1.Text)
        TheText = Replace(TheText, ",", ".",,, CompareMethod.Binary)
        Dim TheValue As Double = Val(TheText)

        TheValue += AddValue

        ' Example: 5.95 plus 0.1 gives 6.05, which goes to FixBound before it is shown.
        TheValue = GlobalDefinitions.Util.FixBound(TheValue, -60, 6)
        Me.TextBox1.Text = CStr(TheValue)

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Private Sub frmKC_VolDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If frmKeyboardController.KCSettings.AudioNotifications Then Call ReadText(500)

    End Sub
    Private Sub ReadText(ByVal DelayMS As Integer)
        Dim ReadString As String = _
            Me.Label1.Text & vbNewLine & _
            Me.Label2.Text & vbNewLine & _
            Me.Label3.Text
        Call TTS_Class.NotifyAsync(ReadString, DelayMS)

    End Sub

End Class
