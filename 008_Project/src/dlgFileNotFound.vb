''' <summary>
''' Lets the user resolve a missing audio file by browsing for a replacement, removing the audio, or
''' ignoring all. The caller sets MissingFile before showing the dialog modally, then reads
''' DialogResult: OK means ReplacementFile holds the chosen path, Cancel comes from the remove
''' button, and Ignore from ignore-all.
''' </summary>
Public Class dlgFileNotFound
    ''' <summary>
    ''' Set only after a successful browse, so it stays Nothing when the dialog closes with Cancel
    ''' or Ignore.
    ''' </summary>
    Private wReplacement As String

    Public ReadOnly Property ReplacementFile() As String
        Get
            Return wReplacement
        End Get
    End Property


    ''' <summary>
    ''' Kept in Label2's text, so the shown label and the browse title read one value.
    ''' </summary>
    Public Property MissingFile() As String
        Get
            Return Me.Label2.Text

        End Get
        Set(ByVal value As String)
            Me.Label2.Text = value
        End Set
    End Property

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Me.OpenFileDialog1.AddExtension = True
        Me.OpenFileDialog1.DefaultExt = "*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac"
        Me.OpenFileDialog1.Filter = "Music files|*.m4a;*.mp4;*.mp3;*.wma;*.wav;*.ogg;*.flac|All files|*.*"
        Me.OpenFileDialog1.RestoreDirectory = True
        Me.OpenFileDialog1.CheckFileExists = True
        Me.OpenFileDialog1.CheckPathExists = True
        Me.OpenFileDialog1.Multiselect = False
        Me.OpenFileDialog1.Title = "Load: " & System.IO.Path.GetFileName(Me.MissingFile)
  
        Dim res As DialogResult = Me.OpenFileDialog1.ShowDialog(Me)
        ' The empty-name check refuses an OK that has no selected path.
        If res = DialogResult.OK AndAlso OpenFileDialog1.FileName <> "" Then

            Me.DialogResult = DialogResult.OK
            wReplacement = OpenFileDialog1.FileName
            Me.Close()
        Else
            ' Setting DialogResult to None keeps a modal form open, so a cancelled browse returns to
            ' the dialog.
            Me.DialogResult = DialogResult.None
        End If



    End Sub

    Private Sub btnRemoveAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAudio.Click
        ' Cancel keeps removal apart from OK (replacement) and Ignore (ignore all).
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnIgnoreAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIgnoreAll.Click
        Me.DialogResult = DialogResult.Ignore
        Me.Close()
    End Sub
End Class
