' Edits a channel's title, color and visibility and reorders the channels, writing each change
' straight into the project so the other views update live. Before a channel is first edited,
' AddUndo saves a snapshot of its properties, and Shown saves the channel order and a copy of the
' order list. OK bundles these snapshots into one undo entry. Any other close restores the copied
' order and every snapshot, which reverts the live edits. Project must be assigned before the form
' is shown, because Shown reads its channel order.
Imports Project

Public Class frmChnProperties
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Wraps a channel so the list box shows its Title through ToString, while keeping the channel
    ''' for ID lookups and owner drawing.
    ''' </summary>
    Private Class ListBoxItem
        Public iChn As iChannelCommonProperties
        Public Overrides Function ToString() As String
            Return iChn.Title
        End Function
        Public Sub New(ByVal wChn As iChannelCommonProperties)
            iChn = wChn
        End Sub
    End Class

    ''' <summary>
    ''' Holds at most one snapshot per channel, taken before that channel's first edit in this
    ''' dialog.
    ''' </summary>
    Private UndoStates As New List(Of UndoState.ChannelPropertiesChange)
    Private OrderUndo As UndoState.ChannelOrder
    Private OrderChanged As Boolean
    ''' <summary>
    ''' Channel order as it was when the dialog opened; FormClosing puts it back on cancel.
    ''' </summary>
    Private OrderListCopy As New List(Of Long)
    Private SelectedIDs As New List(Of Long)

    Public Project As ProjectClass
    Public ChannelID As Long

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' The order snapshot is added even when no move was made, so every OK entry carries it.
        Dim undo = New UndoClass("change channel properties", 0, CType(102, BriteRel.UndoStateTypeENUM), CType(0, UndoClass.InternalType))
        For Each state In UndoStates
            undo.States.Add(state)
        Next
        undo.States.Add(OrderUndo)
        Project.Undo.AddUndo(undo)

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub

    Private Sub frmChnProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' On OK the undo entry already holds the changes, so the live edits are kept.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then Return
        If OrderChanged OrElse UndoStates.Count > 0 Then
            Project.ChannelsOrder = OrderListCopy
            For Each state As UndoState.UndoState_ParentClass In UndoStates
                ' Each snapshot brings back the properties its channel had before editing began.
                state.RestoreState(Project, -1)
            Next
            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, -1)
        End If
    End Sub

    Private Sub frmChnProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckBox1.Visible = False
    End Sub

    Private Sub frmChnProperties_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Taken before any move, because the move buttons replace Project.ChannelsOrder with new
        ' lists.
        OrderListCopy.AddRange(Project.ChannelsOrder)
        Dim undo = New UndoState.ChannelOrder()
        undo.SaveState(Project, 0)
        OrderUndo = undo

        UpdateOrderView()
        ' Setting SelectedItem raises SelectedIndexChanged, which loads this channel into the
        ' editors.
        If OrderListCopy.Contains(ChannelID) Then
            ListBox1.SelectedItem = utilGetListboxItem_byID(ChannelID)
        End If
    End Sub

    Private Function utilGetListboxItem_byID(ByVal ID As Long) As ListBoxItem
        For Each item As ListBoxItem In ListBox1.Items
            If item.iChn.iID = ID Then Return item
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Rebuilds the items from Project.ChannelsOrder, so list index i always matches
    ''' ChannelsOrder(i); the move buttons rely on this.
    ''' </summary>
    Private Sub UpdateOrderView()
        ListBox1.Items.Clear()
        For Each ID As Long In Project.ChannelsOrder
            ListBox1.Items.Add(New ListBoxItem(Project.Channel(ID)))
        Next
    End Sub

    Private Sub util_SetChannelColor(ByVal wColor As Color)
        Dim tmp = Project.Channel(ChannelID)
        CType(tmp, iChannelCommonProperties).EventsColorRGB = wColor.ToArgb
    End Sub

    Private Sub btnChangeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeColor.Click
        Dim dlg As New ColorDialog
        dlg.AllowFullOpen = True
        dlg.ShowHelp = False
        dlg.Color = Panel1.BackColor
        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The snapshot is taken before the color is written, so undo holds the old color.
            AddUndo(ChannelID)
            Panel1.BackColor = dlg.Color
            util_SetChannelColor(dlg.Color)
            Project.RaiseEvent_UpdateTracksView(Me)
            Project.RaiseEvent_UpdateEventsView(Me, -1)
            ListBox1.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Keeps IDs rather than indices, because UpdateOrderView recreates the items and drops the
    ''' selection.
    ''' </summary>
    Private Sub SaveSelectedItems()
        SelectedIDs.Clear()
        For Each item As ListBoxItem In ListBox1.SelectedItems
            SelectedIDs.Add(item.iChn.iID)
        Next
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        OrderChanged = True
        SaveSelectedItems()
        Dim tmp As New List(Of Long)
        For i = 0 To ListBox1.Items.Count - 1
            tmp.Add(Project.ChannelsOrder(i))
            ' In one forward pass, each selected item swaps with the item before it unless that
            ' item is also selected, so a selected block moves up together and stops at the top.
            ' With A,B,C and B,C selected: at i=1, B swaps with A giving B,A; at i=2, C swaps with
            ' A giving B,C,A.
            If ListBox1.SelectedIndices.Contains(i) AndAlso i > 0 AndAlso Not SelectedIDs.Contains(tmp(i - 1)) Then
                Dim tmp2 = tmp(i)
                tmp(i) = tmp(i - 1)
                tmp(i - 1) = tmp2
            End If
        Next

        Project.ChannelsOrder = tmp
        UpdateOrderView()
        RestoreSelectedItems()
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub RestoreSelectedItems()
        For i = 0 To ListBox1.Items.Count - 1
            Dim item As ListBoxItem = CType(ListBox1.Items(i), ListBoxItem)
            If SelectedIDs.Contains(item.iChn.iID) Then
                ListBox1.SetSelected(i, True)
            End If
        Next
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        OrderChanged = True
        SaveSelectedItems()
        Dim tmp As New List(Of Long)
        tmp.AddRange(Project.ChannelsOrder)
        ' Walks backward from the second-to-last item so a selected block moves down together.
        ' With A,B,C and A,B selected: at i=1, B swaps with C giving A,C,B; at i=0, A swaps with C
        ' giving C,A,B.
        For i = ListBox1.Items.Count - 2 To 0 Step -1
            If ListBox1.SelectedIndices.Contains(i) AndAlso Not SelectedIDs.Contains(tmp(i + 1)) Then
                Dim tmp2 = tmp(i)
                tmp(i) = tmp(i + 1)
                tmp(i + 1) = tmp2
            End If
        Next

        Project.ChannelsOrder = tmp
        UpdateOrderView()
        RestoreSelectedItems()
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    ''' <summary>
    ''' UpdateChannelView sets Checked, which raises this whenever the value changes; the handler
    ''' then records a snapshot for that channel and writes back the same visibility.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        AddUndo(ChannelID)
        Dim channel As iChannelCommonProperties = Project.Channel(ChannelID)
        channel.Visible = CheckBox1.Checked
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub ListBox1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        e.DrawBackground()
        With CType(ListBox1.Items(e.Index), ListBoxItem).iChn
            ' Hidden channels are drawn in gray; the text starts at x=24 to leave room for the
            ' 16-pixel color swatch at x=2.
            If .Visible Then
                'draw text
                e.Graphics.DrawString(.Title, Me.Font, Brushes.Black, 24, e.Bounds.Top)
            Else
                e.Graphics.DrawString(.Title, Me.Font, Brushes.Gray, 24, e.Bounds.Top)
            End If
            'draw color
            Using swatchBrush As New SolidBrush(Color.FromArgb(.EventsColorRGB Or &HFF000000))
                e.Graphics.FillRectangle(swatchBrush, New Rectangle(2, e.Bounds.Top + 1, 16, e.Bounds.Height - 2))
            End Using
        End With
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' SelectedItem is Nothing when the selection is cleared, for example while UpdateOrderView
        ' clears the items.
        If ListBox1.SelectedItem Is Nothing Then Return
        ChannelID = CType(ListBox1.SelectedItem, ListBoxItem).iChn.iID
        UpdateChannelView(ChannelID)
    End Sub

    Private Sub UpdateChannelView(ByVal ChannelID As Long)
        Dim channel As iChannelCommonProperties = Project.Channel(ChannelID)

        Dim val = channel.Title
        Dim chnColor = Color.FromArgb(channel.EventsColorRGB Or &HFF000000)

        CheckBox1.Checked = channel.Visible
        TextBox1.Text = val
        Panel1.BackColor = chnColor
    End Sub

    Private Sub TextBox1_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyUp
        ' Runs on every key release; only the first release saves a snapshot, so undo restores the
        ' title from before typing started.
        Dim channel As iChannelCommonProperties = Project.Channel(ChannelID)

        If channel Is Nothing Then Return
        AddUndo(ChannelID)
        channel.Title = TextBox1.Text
        Project.RaiseEvent_RedrawTrackController(Me, channel.iID)
        ListBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Searches the snapshots by channel ID, so only the first call per channel saves its state and
    ''' later calls do nothing.
    ''' </summary>
    Private Sub AddUndo(ByVal wChannelID As Long)
        For Each existing In UndoStates
            If existing.ChannelID = wChannelID Then Return
        Next
        Dim state As New UndoState.ChannelPropertiesChange
        state.SaveState(Project, wChannelID)
        UndoStates.Add(state)
    End Sub
End Class
