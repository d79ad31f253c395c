' Edits plugin settings in a dialog. On load it fills a folder list from
' GlobalSettings.Engine.VSTPaths and sets two checkboxes. It also builds one row per plugin from
' VSTManager.Manager.VSTList, tagging each row with its VstInfo. The nested sorter orders those
' rows by the text of the clicked column. OK writes the row checks back to compatible plugins,
' stores the checkbox values and replaces the saved path list, while Cancel discards everything.
' The flagSkipItemChecked field silences the ItemChecked handler whenever the code itself changes
' checks: during load, sorting and reverting an incompatible check.
Imports GlobalDefinitions
Public Class frmVSTSetup
    ''' <summary>
    ''' Orders ListView rows by the text of one sub-item column, ignoring case. It starts at column
    ''' 0 with no order, so it returns 0 for every pair until Order is set to Ascending or
    ''' Descending.
    ''' </summary>
    Class ListViewColumnSorter
        Implements IComparer
        Private ColumnToSort As Int32
        Private OrderOfSort As SortOrder
        Private ObjectCompare As CaseInsensitiveComparer

        Public Sub New()
            Me.ColumnToSort = 0
            Me.OrderOfSort = SortOrder.None
            Me.ObjectCompare = New CaseInsensitiveComparer()
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Int32 Implements IComparer.Compare
            Dim compareResult As Int32
            Dim listviewX As ListViewItem
            Dim listviewY As ListViewItem

            listviewX = CType(x, ListViewItem)
            listviewY = CType(y, ListViewItem)

            ' SubItems(0) is the item's own text, so column 0 sorts by display name. A SortColumn
            ' beyond an item's sub-item count would throw here.
            compareResult = Me.ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

            If Me.OrderOfSort = SortOrder.Ascending Then
                Return compareResult
            ElseIf Me.OrderOfSort = SortOrder.Descending Then
                ' Negating flips the direction: "alpha" against "Beta" is negative when ascending
                ' and positive when descending.
                Return (-compareResult)
            Else
                Return 0
            End If

        End Function
        Public Property SortColumn() As Int32
            Set(ByVal Value As Int32)
                ColumnToSort = Value
            End Set
            Get
                Return ColumnToSort
            End Get
        End Property
        Public Property Order() As SortOrder
            Set(ByVal Value As SortOrder)
                OrderOfSort = Value
            End Set
            Get
                Return OrderOfSort
            End Get
        End Property
    End Class

    ''' <summary>
    ''' New attaches this as the ListView's sorter, so every ListView1.Sort call uses its current
    ''' column and order.
    ''' </summary>
    Private lvwColumnSorter As New ListViewColumnSorter
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only compatible plugins take the row's check state; incompatible ones keep their Enabled
        ' value as it was.
        For Each l As ListViewItem In Me.ListView1.Items

            Dim v As Vsts.VstInfo = l.Tag
            If Not v.NonCompatible Then
                v.Enabled = l.Checked
            End If
        Next

        GlobalSettings.Engine.VSTsEnabled = chkAllowVsts.Checked
        GlobalSettings.ExitTasks.ResetVST = chkResetData.Checked

        With GlobalSettings.Engine
            ' The saved path list is rebuilt from the listbox contents, in listbox order.
            .VSTPaths.Clear()
            For Each o In ListBox1.Items
                .VSTPaths.Add(o)
            Next
        End With
        MsgBox("Changes will take change next time you start" & vbCrLf & _
               "Easy audio mixer", MsgBoxStyle.Exclamation, "Setup Plugins")

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btn_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Add.Click
        ' Clearing the path first means a cancelled browser leaves it empty, so the empty check
        ' below adds nothing.
        Me.FolderBrowserDialog1.SelectedPath = ""
        FolderBrowserDialog1.ShowDialog(Me)
        If FolderBrowserDialog1.SelectedPath <> "" Then
            For Each seeFolder As String In Me.ListBox1.Items
                ' This is a case-insensitive prefix match on whole folder names, so a folder inside a
                ' listed one is also rejected. For example, with C:\VST listed, choosing c:\vst\Synths
                ' reports C:\VST as already in the list.
                If Len(FolderBrowserDialog1.SelectedPath) >= Len(seeFolder) And _
                    Microsoft.VisualBasic.Left(LCase(seeFolder), Len(seeFolder)) = Microsoft.VisualBasic.Left(LCase(FolderBrowserDialog1.SelectedPath), Len(seeFolder)) AndAlso _
                    (Len(FolderBrowserDialog1.SelectedPath) = Len(seeFolder) OrElse InStr("\/", Microsoft.VisualBasic.Right(seeFolder, 1)) > 0 OrElse _
                     InStr("\/", Mid(FolderBrowserDialog1.SelectedPath, Len(seeFolder) + 1, 1)) > 0) Then
                    MsgBox("Folder already in list:" & vbCrLf & seeFolder)
                    Exit Sub
                End If
            Next
            Me.ListBox1.Items.Add(FolderBrowserDialog1.SelectedPath)
        End If
    End Sub

    Private Sub btn_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click
        If ListBox1.SelectedItem <> "" Then
            Me.ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)
        End If
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ListView1.ListViewItemSorter = lvwColumnSorter
    End Sub

    Private Sub frmVSTSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each s As String In GlobalSettings.Engine.VSTPaths
            ListBox1.Items.Add(s)
        Next
        chkAllowVsts.Checked = GlobalSettings.Engine.VSTsEnabled
        chkResetData.Checked = GlobalSettings.ExitTasks.ResetVST
        ' Raised before rows are added, so ItemChecked events from adding pre-checked rows do not
        ' reach the compatibility prompt.
        flagSkipItemChecked = True
        For Each v As Vsts.VstInfo In VSTManager.Manager.VSTList
            ' Entries flagged IsGFSoftwareEffect and entries without VstINFO get no row, so OK
            ' never touches their Enabled value.
            If v.IsGFSoftwareEffect Then
                Continue For
            End If
            If Not v.VstINFO Is Nothing Then
                Dim i As New ListViewItem()
                i.Text = v.DisplayName
                i.SubItems.Add(System.IO.Path.GetFileName(v.VstINFO.dllPath))

                ' The third column shows compatibility as "Yes" or "No". IIf returns Object, hence
                ' the CType.
                i.SubItems.Add(CType(IIf(v.NonCompatible, "No", "Yes"), String))
                i.SubItems.Add(v.VstINFO.effectWrittenForVstVersion)
                ' An incompatible plugin is always shown unchecked, even if its Enabled flag is
                ' set.
                i.Checked = v.Enabled And Not v.NonCompatible
                i.Tag = v
                Me.ListView1.Items.Add(i)
            End If
        Next
        ' Sort errors are swallowed so the form still opens and the flag below is still cleared.
        Try
            Me.lvwColumnSorter.SortColumn = 0
            Me.lvwColumnSorter.Order = SortOrder.Ascending
            Me.ListView1.Sort()
        Catch ex As Exception
        End Try
        flagSkipItemChecked = False
    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        flagSkipItemChecked = True
        ' Clicking the current sort column toggles its direction. Clicking another column switches
        ' to it in ascending order.
        If (e.Column = lvwColumnSorter.SortColumn) Then
            ' Reverse the current sort direction for this column.
            If (lvwColumnSorter.Order = SortOrder.Ascending) Then
                lvwColumnSorter.Order = SortOrder.Descending
            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If
        ' Perform the sort with these new sort options.
        Me.ListView1.Sort()
        flagSkipItemChecked = False
    End Sub
    ''' <summary>
    ''' Starts True so ItemChecked events before Load finishes are ignored; the end of Load clears
    ''' it.
    ''' </summary>
    Private flagSkipItemChecked As Boolean = True
    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        If flagSkipItemChecked Then
            Exit Sub
        End If

        If e.Item.Checked Then
            Dim vinfo As Vsts.VstInfo = e.Item.Tag
            ' Unchecking the item raises ItemChecked again, so the flag is set around the change
            ' to avoid a second pass through this handler.
            If vinfo.NonCompatible Then
                MsgBox("Plugin not compatible", MsgBoxStyle.Exclamation, "Enable plugin")
                flagSkipItemChecked = True
                e.Item.Checked = False
                flagSkipItemChecked = False
            End If
        End If

    End Sub
End Class
