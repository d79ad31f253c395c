''' <summary>
''' Picks an audio file from the music library (the files found in the library folders set in the
''' configuration), or any other file through "Other file...". SelectedFile holds the choice.
''' </summary>
Public Class frmAudioLibrary

    ''' <summary>
    ''' Lets the user pick one audio file, either from pvAudioLibrary's list or through a file
    ''' dialog, and hands it back in SelectedFile with DialogResult OK. UpdateFileListView rebuilds
    ''' the list from the library whenever the filter text changes or a scan finishes. Each row's
    ''' Tag carries the path that the OK and double-click handler reads back. pvAudioLibrary must be
    ''' set before the form is used; while it is Nothing the list stays empty and Scan does nothing.
    ''' </summary>
    Public pvAudioLibrary As MusicLibraryClass
    Public SelectedFile As String = ""

    ''' <summary>
    ''' Lists the library's files whose title, artist, album or path holds every word of Filter.
    ''' </summary>
    Public Sub UpdateFileListView(ByVal Filter As String)
        ListView1.BeginUpdate()
        ListView1.Items.Clear()
        If pvAudioLibrary IsNot Nothing Then
            For Each wFile As MusicLibraryFileHolder In pvAudioLibrary.AudioFilesList
                ' The fields are joined with spaces, so the filter words may match different
                ' fields. An empty filter matches every file.
                If filteredListBox.HoldsEveryWord(wFile.Title & " " & wFile.Artist & " " & wFile.Album & " " & wFile.FilePath, Filter) Then
                    Dim Item As New ListViewItem(New String() {wFile.Title, wFile.Artist, wFile.FilePath})
                    Item.Tag = wFile.FilePath
                    ListView1.Items.Add(Item)
                End If
            Next
        End If
        ListView1.EndUpdate()
        lblStatus.Text = ListView1.Items.Count & " file(s)"
    End Sub

    Private Sub txtFilter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFilter.TextChanged
        UpdateFileListView(txtFilter.Text)
    End Sub

    Private Sub btnScan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnScan.Click
        If pvAudioLibrary Is Nothing Then Exit Sub
        lblStatus.Text = "Scanning..."
        Me.Cursor = Cursors.WaitCursor
        pvAudioLibrary.ScanCompleted = False
        pvAudioLibrary.ScanNewFiles(True)
        Me.Cursor = Cursors.Default
        ' The current filter is applied again so that the newly scanned files show up.
        UpdateFileListView(txtFilter.Text)
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        OpenFileDialog1.Filter = "Audio files|*.wav;*.mp3;*.ogg;*.wma;*.m4a;*.flac|All files|*.*"
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            SelectedFile = OpenFileDialog1.FileName
            ' A cancelled file dialog leaves this form open with SelectedFile unchanged.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click, ListView1.DoubleClick
        ' With nothing selected, OK and double click do nothing and the form stays open.
        If ListView1.SelectedItems.Count = 0 Then Exit Sub
        SelectedFile = CStr(ListView1.SelectedItems(0).Tag)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
