''' <summary>
''' A list with a filter box above it. AddRange stores the items; UpdateList shows those whose text
''' holds every word typed in the filter box (case ignored). Filter sets the filter text from code.
''' </summary>
Public Class filteredListBox
    Inherits UserControl

    Public WithEvents TextBox1 As New TextBox
    Public WithEvents ListBox1 As New ListBox
    Private AllItems As New List(Of Object)

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        TextBox1.Dock = DockStyle.Top
        ListBox1.Dock = DockStyle.Fill
        ListBox1.IntegralHeight = False
        Controls.Add(ListBox1)
        Controls.Add(TextBox1)
    End Sub

    Public Property Filter() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            TextBox1.Text = value
        End Set
    End Property

    Public Sub ClearItems()
        AllItems.Clear()
        ListBox1.Items.Clear()
    End Sub

    Public Sub AddRange(ByVal Items() As Object)
        AllItems.AddRange(Items)
    End Sub

    ''' <summary>
    ''' True when Text holds every word of Filter (words split at spaces, case ignored).
    ''' </summary>
    Public Shared Function HoldsEveryWord(ByVal Text As String, ByVal Filter As String) As Boolean
        Dim Words() As String = Split(Trim(LCase(Filter)), " ")
        Dim LowerText As String = LCase(Text)
        For Each Word As String In Words
            If Word <> "" AndAlso Not LowerText.Contains(Word) Then Return False
        Next
        Return True
    End Function

    Public Sub UpdateList()
        ListBox1.BeginUpdate()
        ListBox1.Items.Clear()
        For Each Item As Object In AllItems
            If HoldsEveryWord(CStr(Item.ToString), TextBox1.Text) Then ListBox1.Items.Add(Item)
        Next
        ListBox1.EndUpdate()
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.TextChanged
        UpdateList()
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged(Me, e)
    End Sub

End Class
