''' <summary>
''' The list of keyboard shortcuts that the main window passes on to the track editor.
''' </summary>
Public Class frmShortCuts

    ''' <summary>
    ''' Each row pairs a key in column 0 with its description in column 1, and the rows show in the
    ''' list in this order.
    ''' </summary>
    Private Shared ReadOnly ShortCuts(,) As String = {
        {"Space", "Play / pause or stop (Options > Keyboard)"},
        {"R", "Record"},
        {"Enter", "Rewind to the start"},
        {"Left / Right", "Move the cursor 5 seconds (Shift: 10, Ctrl: 1)"},
        {"Up / Down", "Scroll the channels"},
        {"Num 4 / Num 6", "Previous / next clip"},
        {"+ / -", "Zoom in / out"},
        {"Page Up / Page Down", "Channel height up / down"},
        {"S", "Split the selected clips"},
        {"Delete", "Delete the selected clips"},
        {"M", "Mute the selected clips"},
        {"G", "Clip gain"},
        {"C", "Align to clips on / off"},
        {"F", "Shuffle mode on / off"},
        {"F3", "Selection mode"},
        {"F4", "Brush mode"},
        {"Esc", "Cancel the current action"}}

    Private Sub frmShortCuts_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Clearing first keeps a repeated load from listing the rows twice.
        ListView1.Items.Clear()
        ' GetUpperBound(0) is the last row index, 16 for the 17 rows, so each row is added exactly
        ' once.
        For i As Integer = 0 To ShortCuts.GetUpperBound(0)
            ' The key becomes the item text and the description its first subitem.
            ListView1.Items.Add(New ListViewItem(New String() {ShortCuts(i, 0), ShortCuts(i, 1)}))
        Next
    End Sub

End Class
