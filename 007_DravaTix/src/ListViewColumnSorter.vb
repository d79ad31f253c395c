''' <summary>
''' Orders ListViewItems by the text of one subitem column, case-insensitively, as an IComparer for
''' a ListView sorter. SortColumn and Order choose the column and the direction.
''' </summary>
Public Class ListViewColumnSorter
  Implements IComparer

  Private ColumnToSort As Integer
  Private OrderOfSort As Windows.Forms.SortOrder
  Private ObjectCompare As CaseInsensitiveComparer

  Public Sub New()
    ColumnToSort = 0
    OrderOfSort = SortOrder.None
    ObjectCompare = New CaseInsensitiveComparer()
  End Sub

  Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

    Dim compareResult As Integer
    Dim listviewX As ListViewItem
    Dim listviewY As ListViewItem

    listviewX = CType(x, ListViewItem)
    listviewY = CType(y, ListViewItem)

    ' Comparison is by text, so "10" sorts before "9". An item with fewer subitems than SortColumn
    ' + 1 throws.
    compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

    If OrderOfSort = SortOrder.Ascending Then
      Return compareResult
    ElseIf OrderOfSort = SortOrder.Descending Then
      Return (-compareResult)
    Else
      ' With SortOrder.None every pair compares equal, so the sort leaves the order undefined.
      Return 0
    End If

  End Function

  Public Property SortColumn() As Integer

    Set(ByVal Value As Integer)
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
