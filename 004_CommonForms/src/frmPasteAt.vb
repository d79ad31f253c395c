' Lets the user decide how the shared clipboard's groups and clips map onto this project's
' channels and automations, and which of them to paste or skip, before pasting at the cursor. On
' load, the form fills the first-channel combo and asks the clipboard to prepare a mapping from
' the start channel. It then builds the tree from ProjectClass.Clipboard.ClipGroups. Each tree
' node's Tag refers to a group or a clip object. Selecting a node fills the list box with
' candidate channels or automations, and picking one, or pressing Paste or Skip Selected, writes
' straight onto those clipboard objects and then rebuilds the tree.
Option Strict On
Option Explicit On

Imports Project
Imports AudioEngine

Public Class frmPasteAt
    ''' <summary>
    ''' Must be assigned before the form loads, because Load reads ChannelsOrder and Channel from it
    ''' straight away.
    ''' </summary>
    Public Project As ProjectClass
    ''' <summary>
    ''' Channel to preselect in the combo; if no audio or MIDI channel in the project has this ID,
    ''' Load passes -1 to PrepareToPaste instead.
    ''' </summary>
    Public StartChannelID As Long

    Private SettingsChanged As Boolean


    ''' <summary>
    ''' The combo shows Caption through ToString, while ID carries the channel ID that
    ''' PrepareToPaste receives.
    ''' </summary>
    Private Class ComboBoxItem
        Public Caption As String
        Public ID As Long
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal ID As Long)
            Me.Caption = Caption
            Me.ID = ID
        End Sub
    End Class
    ''' <summary>
    ''' Tag holds either a channel object or an AutomationClass; ListBox1_SelectedIndexChanged
    ''' decides what to do by testing the type of Tag.
    ''' </summary>
    Private Class ListBoxItem
        Public Caption As String
        Public Tag As Object
        Public Overrides Function ToString() As String
            Return Caption
        End Function
        Public Sub New(ByVal Caption As String, ByVal Tag As Object)
            Me.Caption = Caption
            Me.Tag = Tag
        End Sub
    End Class

    ''' <summary>
    ''' Changing the first channel asks the clipboard to prepare the paste again from the chosen
    ''' channel ID and then rebuilds the tree. Answering No to the confirmation returns before any
    ''' remapping happens.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If SettingsChanged Then
            If MsgBox("Modified settings will be restored to default." & vbCrLf & "Continue ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Change first channel") = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        If Me.ComboBox1.SelectedItem IsNot Nothing Then
            Dim Item As ComboBoxItem = CType(ComboBox1.SelectedItem, ComboBoxItem)
            ProjectClass.Clipboard.PrepareToPaste(Item.ID)
            UpdateView()
        End If
    End Sub

    ''' <summary>
    ''' Walks the channels in project order, so the combo lists them in that same order.
    ''' </summary>
    Private Sub frmPasteAt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim I As Integer
        Dim StartChannelIDFound As Boolean

        For I = 0 To Project.ChannelsOrder.Count - 1
            Dim ChannelRef = Project.Channel(Project.ChannelsOrder.Item(I))
            If TypeOf ChannelRef Is Project.AudioChannel Then
                Dim Channel As Project.AudioChannel = CType(ChannelRef, Project.AudioChannel)
                ' Only input-type audio channels are offered, while every MIDI channel is offered.
                If Channel.Type = Global.Project.AudioChannel.AudioChannelType.Input Then ComboBox1.Items.Add(New ComboBoxItem(Channel.ChannelName, Channel.ID))
                ' The match against StartChannelID is tested for every audio channel, not only
                ' input ones, so a non-input channel can set the found flag and the combo text
                ' without being an item.
                If Channel.ID = StartChannelID Then
                    StartChannelIDFound = True
                    ComboBox1.Text = Channel.ChannelName
                End If
            ElseIf TypeOf ChannelRef Is Project.MidiChannel Then
                Dim Channel As Project.MidiChannel = CType(ChannelRef, Project.MidiChannel)
                ComboBox1.Items.Add(New ComboBoxItem(Channel.ChannelName, Channel.ID))
                If Channel.ID = StartChannelID Then
                    StartChannelIDFound = True
                    ComboBox1.Text = Channel.ChannelName
                End If
            End If
        Next
        If Not StartChannelIDFound Then
            ProjectClass.Clipboard.PrepareToPaste(-1)
        Else
            ProjectClass.Clipboard.PrepareToPaste(StartChannelID)
        End If
        UpdateView()
    End Sub
    ''' <summary>
    ''' Discards and rebuilds the whole tree from the clipboard groups, and every edit calls it
    ''' again. Image 0 marks paste, 1 marks skip and 2 marks the Automation folder.
    ''' </summary>
    Private Sub UpdateView()
        TreeView1.Nodes.Clear()
        ' Redraw stays suspended until EndUpdate, so the many node additions paint only once.
        TreeView1.BeginUpdate()
        Dim ClipGroup As ClipboardManager.ClipGroup
        For Each ClipGroup In ProjectClass.Clipboard.ClipGroups
            Dim GroupNode As TreeNode = TreeView1.Nodes.Add(ClipGroup.SourceChannelName)
            Dim AutoNode As TreeNode = Nothing
            ' Children take their icons from this group-level flag ANDed with their own Paste. An
            ' unmapped group forces it to False, so its children show as skipped even when their
            ' own flag is True.
            Dim GroupCheck As Boolean = ClipGroup.Paste
            GroupNode.Tag = ClipGroup
            SetNodeImage(GroupNode, ClipGroup.Paste)
            ' Only a positive ID counts as mapped; util_UnMapChannel sets -1, which shows here as
            ' [unmapped].
            If ClipGroup.DestChannelID > 0 Then
                GroupNode.Text &= "... to ... " & Project.Util.GetChannelName(ClipGroup.DestChannelID)
            Else
                GroupNode.Text &= "... to ... [unmapped]"
                SetNodeImage(GroupNode, False)
                GroupCheck = False
            End If
            ' The loop exits at the first audio or MIDI event clip, so a group shows one Events
            ' node whose Tag is that first event clip.
            For Each ClipItem In ClipGroup.Data
                If ClipItem.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.AudioEvents Or _
                ClipItem.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.MidiEvents Then
                    Dim EventNode As TreeNode = GroupNode.Nodes.Add("Events")
                    ' For example, a pasting group whose event clip has Paste False shows a skip
                    ' icon, and an unmapped group shows skip whatever the clip says.
                    Dim Check As Boolean = GroupCheck And ClipItem.Paste
                    SetNodeImage(EventNode, Check)
                    EventNode.Tag = ClipItem
                    Exit For
                End If
            Next
            ' This list holds the destination automation IDs claimed so far in this group only, by
            ' clips set to paste. A second clip mapped to the same ID is disabled.
            Dim UsedAutomationList As New List(Of Long)
            UsedAutomationList.Clear()
            ' Fetched even for an unmapped group, but it is only read inside the DestChannelID > 0
            ' branch below.
            Dim DestAutomationList As List(Of AutomationClass) = Project.Util.GetChannelAutomationList(ClipGroup.DestChannelID)
            For Each ClipItem In ClipGroup.Data
                If ClipItem.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then
                    ' The folder is created on the first automation clip, so groups without
                    ' automation get no Automation node.
                    If AutoNode Is Nothing Then
                        AutoNode = GroupNode.Nodes.Add("Automation")
                        AutoNode.ImageIndex = 2
                        AutoNode.SelectedImageIndex = 2
                    End If
                    Dim ClipAuto As Clipboard_AutomationEvents = CType(ClipItem, Clipboard_AutomationEvents)
                    Dim AutoNodeItem As TreeNode = AutoNode.Nodes.Add(ClipAuto.Automation_Title)
                    ' This icon can still be overwritten with skip below if no destination
                    ' automation is found.
                    SetNodeImage(AutoNodeItem, GroupCheck And ClipAuto.Paste)
                    Dim AutoDestName As String
                    Dim MapFound As Boolean = False
                    If ClipGroup.DestChannelID > 0 Then
                        Dim DestAuto As AutomationClass
                        ' This loop does more than display: it can switch Paste off on the
                        ' clipboard object. Example: two pasting clips both mapped to ID 7; the
                        ' first claims 7 and shows its title, while the second finds 7 taken, gets
                        ' Paste False and shows [unmapped].
                        For Each DestAuto In DestAutomationList
                            If ClipAuto.Paste_Automation_ID = DestAuto.ID Then
                                If Not UsedAutomationList.Contains(DestAuto.ID) Then
                                    ' A skipped clip shows its mapping but leaves the automation free.
                                    If ClipAuto.Paste Then UsedAutomationList.Add(DestAuto.ID)
                                    AutoDestName = Project.Util.GetAutomationTitle(DestAuto)
                                    MapFound = True
                                    Exit For
                                Else
                                    'Disable cause AutomationID is already used
                                    ClipAuto.Paste = False
                                End If
                            End If
                        Next
                    Else
                        'Disable cause channel is not mapped
                        ClipAuto.Paste = False
                    End If
                    ' A clip whose ID matches nothing on the destination channel keeps its Paste
                    ' flag, but it still shows as skipped and [unmapped].
                    If MapFound Then
                        AutoNodeItem.Text &= " ...to... " & AutoDestName
                    Else
                        SetNodeImage(AutoNodeItem, False)
                        AutoNodeItem.Text &= " ...to... [unmapped]"
                    End If
                    ' The Tag lets AfterSelect and the Paste and Skip buttons reach the clip
                    ' behind this node.
                    AutoNodeItem.Tag = ClipItem
                End If
            Next
        Next
        TreeView1.EndUpdate()
        ' Expanding after EndUpdate leaves every group, Events node and automation clip visible.
        TreeView1.ExpandAll()
    End Sub
    ''' <summary>
    ''' The selected image is kept equal to the normal image, so a node's icon does not change when
    ''' it is selected.
    ''' </summary>
    Private Sub SetNodeImage(ByVal Node As TreeNode, ByVal [Checked] As Boolean)
        If [Checked] Then
            Node.ImageIndex = 0
        Else
            Node.ImageIndex = 1
        End If
        Node.SelectedImageIndex = Node.ImageIndex
    End Sub

    ''' <summary>
    ''' Refills ListBox1 with the choices that fit the selected node. A group node gets channels. An
    ''' automation clip node gets the automations of its group, found two levels up (clip, then
    ''' Automation folder, then group). Nodes without a Tag, such as the folder, leave the list
    ''' empty.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        ListBox1.Items.Clear()
        If e.Node.Tag Is Nothing Then
            Exit Sub
        End If
        If TypeOf e.Node.Tag Is ClipboardManager.ClipGroup Then
            pvUpdateAvailableChannels(CType(e.Node.Tag, ClipboardManager.ClipGroup))
        ElseIf TypeOf e.Node.Tag Is Clipboard_AutomationEvents Then
            Dim ParentNode As TreeNode = e.Node.Parent.Parent
            Dim ClipGroup As ClipboardManager.ClipGroup = CType(ParentNode.Tag, ClipboardManager.ClipGroup)
            pvUpdateAvailableAutomations(CType(e.Node.Tag, Clipboard_AutomationEvents), ClipGroup.DestChannelID)
        ElseIf TypeOf e.Node.Tag Is ClipboardStorage_ParentClass Then
        End If

    End Sub

    ''' <summary>
    ''' Lists every channel in project order and adds * to those that are already the destination of
    ''' a pasting group. Tag keeps the channel object for the selection handler.
    ''' </summary>
    Private Sub pvUpdateAvailableChannels(ByVal Group As ClipboardManager.ClipGroup)
        Dim ChannelRef As Object
        Dim ChannelID As Long
        For Each ChannelID In Project.ChannelsOrder
            ChannelRef = Project.Channel(ChannelID)
            Dim Postfix As String = ""
            If util_DestChannelIsAlreadyMapped(ChannelID) Then Postfix = "*"
            Dim Item As New ListBoxItem(Project.Util.GetChannelName(ChannelID) & Postfix, ChannelRef)
            ListBox1.Items.Add(Item)
        Next
    End Sub

    ''' <summary>
    ''' The type of the list item decides whether the selected tree node's Tag is cast to a group or
    ''' to an automation clip. This matches what AfterSelect put in the list for that node.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedItem Is Nothing Then Exit Sub
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        Dim ListItem As ListBoxItem = CType(ListBox1.SelectedItem, ListBoxItem)
        Dim Item As Object = ListItem.Tag
        If TypeOf Item Is Project.AudioChannel OrElse TypeOf Item Is Project.MidiChannel Then
            ChangeGroupDestChannel(CType(TreeView1.SelectedNode.Tag, ClipboardManager.ClipGroup), Item)
            UpdateView()
        ElseIf TypeOf Item Is AutomationClass Then
            ChangeAutomationDest(CType(TreeView1.SelectedNode.Tag, Clipboard_AutomationEvents), CType(Item, AutomationClass))
            UpdateView()
        End If
    End Sub
    ''' <summary>
    ''' Moves a destination automation to this clip. The lookup runs before Auto takes the new ID,
    ''' so it cannot find Auto itself. The first other pasting clip found on that ID, in any group,
    ''' loses its paste data and is skipped.
    ''' </summary>
    Private Sub ChangeAutomationDest(ByVal Auto As Clipboard_AutomationEvents, ByVal DestAuto As AutomationClass)
        Dim AlreadyUsed As Clipboard_AutomationEvents = util_IsAutoUsed(DestAuto.ID)
        If Not AlreadyUsed Is Nothing Then
            AlreadyUsed.ClearPasteData()
            AlreadyUsed.Paste = False
        End If

        Auto.Paste = True
        Auto.Paste_Automation_DestinationID = DestAuto.DestinationID
        Auto.Paste_Automation_MidiControllerNumber = DestAuto.MidiControllerNumber
        Auto.Paste_Automation_Title = Project.Util.GetAutomationTitle(DestAuto)
        Auto.Paste_Automation_Type = DestAuto.AutomationType
        Auto.Paste_Automation_ID = DestAuto.ID
    End Sub

    ''' <summary>
    ''' Points the group at a channel and then works out every clip's Paste flag again; Group.Paste
    ''' itself is not set here. If a pasting group already targets the channel, the user confirms
    ''' and that group is fully unmapped. This includes this group when the user picks its own
    ''' current channel, which leaves it with Paste False after remapping.
    ''' </summary>
    Private Sub ChangeGroupDestChannel(ByVal Group As ClipboardManager.ClipGroup, ByVal DestChannel As Object)
        Dim Channel_Audio As Project.AudioChannel = Nothing
        Dim Channel_Midi As Project.MidiChannel = Nothing
        Dim DestID As Long

        If TypeOf DestChannel Is Project.AudioChannel Then
            Channel_Audio = CType(DestChannel, Project.AudioChannel)
            If util_DestChannelIsAlreadyMapped(Channel_Audio.ID) Then
                If MsgBox("Channel already mapped. Change current settings ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Easy audio mixer") = MsgBoxResult.No Then
                    Exit Sub
                End If
                util_UnMapChannel(Channel_Audio.ID)
            End If
            DestID = Channel_Audio.ID
        Else
            Channel_Midi = CType(DestChannel, Project.MidiChannel)
            If util_DestChannelIsAlreadyMapped(Channel_Midi.ID) Then
                If MsgBox("Channel already mapped. Change current settings ?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Easy audio mixer") = MsgBoxResult.No Then
                    Exit Sub
                End If
                util_UnMapChannel(Channel_Midi.ID)
            End If
            DestID = Channel_Midi.ID
        End If

        ' The unmapping above must run before this assignment, otherwise util_UnMapChannel would
        ' also match this group under its new ID.
        Group.DestChannelID = DestID

        Dim UsedAutomationList As New List(Of Long)
        For Each ClipItem In Group.Data
            If TypeOf ClipItem Is Clipboard_AudioEvents Then
                ' Audio events paste only onto an audio channel, so mapping an audio group onto a
                ' MIDI channel leaves them skipped.
                ClipItem.Paste = Not Channel_Audio Is Nothing
            ElseIf TypeOf ClipItem Is Clipboard_MidiEvents Then
                ClipItem.Paste = Not Channel_Midi Is Nothing
            ElseIf TypeOf ClipItem Is Clipboard_AutomationEvents Then
                ' Starts as skipped, so an automation clip with no matching free destination stays
                ' skipped.
                ClipItem.Paste = False
                Dim AutomationList As List(Of AutomationClass)
                If Not Channel_Audio Is Nothing Then
                    AutomationList = Channel_Audio.Automation
                Else
                    AutomationList = Channel_Midi.Automation
                End If
                ' Each clip takes the first destination automation that util_MatchesAutomation
                ' accepts and no earlier clip in this group has claimed. Example: two volume clips
                ' against a channel with one volume automation leave the second clip skipped.
                For Each Auto In AutomationList
                    If Not UsedAutomationList.Contains(Auto.ID) Then
                        If ProjectClass.Clipboard.util_MatchesAutomation(CType(ClipItem, Clipboard_AutomationEvents), Auto, True) Then
                            Dim Clip As Clipboard_AutomationEvents = CType(ClipItem, Clipboard_AutomationEvents)
                            Clip.Paste_Automation_DestinationID = Auto.DestinationID
                            Clip.Paste_Automation_ID = Auto.ID
                            Clip.Paste_Automation_MidiControllerNumber = Auto.MidiControllerNumber
                            Clip.Paste_Automation_Title = Project.Util.GetAutomationTitle(Auto)
                            Clip.Paste_Automation_Type = Auto.AutomationType
                            UsedAutomationList.Add(Auto.ID)
                            ClipItem.Paste = True
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Detaches every pasting group that targets the channel: the group is skipped, its destination
    ''' becomes -1, every clip is skipped and automation clips lose their paste data. Skipped groups
    ''' that target the same channel are left as they are.
    ''' </summary>
    Private Sub util_UnMapChannel(ByVal ChannelID As Long)
        Dim ClipGroup As ClipboardManager.ClipGroup
        Dim ClipItem As ClipboardStorage_ParentClass
        For Each ClipGroup In ProjectClass.Clipboard.ClipGroups
            If ClipGroup.Paste AndAlso ClipGroup.DestChannelID = ChannelID Then
                ClipGroup.Paste = False
                ClipGroup.DestChannelID = -1
                For Each ClipItem In ClipGroup.Data
                    ClipItem.Paste = False
                    If TypeOf ClipItem Is Clipboard_AutomationEvents Then
                        Dim Clip As Clipboard_AutomationEvents = CType(ClipItem, Clipboard_AutomationEvents)
                        Clip.ClearPasteData()
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Only groups with Paste True count, so a skipped group's mapping neither shows * nor triggers
    ''' the confirmation.
    ''' </summary>
    Private Function util_DestChannelIsAlreadyMapped(ByVal ID As Long) As Boolean
        Dim ClipGroup As ClipboardManager.ClipGroup
        For Each ClipGroup In ProjectClass.Clipboard.ClipGroups
            If ClipGroup.Paste AndAlso ClipGroup.DestChannelID = ID Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Lists the destination channel's automations except the one the clip already maps to. An
    ''' asterisk marks those claimed by a pasting clip in any group. An unmapped group (-1), or a
    ''' channel that is neither audio nor MIDI, leaves the list empty.
    ''' </summary>
    Private Sub pvUpdateAvailableAutomations(ByVal Clip As Clipboard_AutomationEvents, ByVal DestChannelID As Long)
        Dim TargetChannelAutomationList As List(Of AutomationClass)
        If DestChannelID = -1 Then Exit Sub
        Dim ChannelRef As Object = Project.Channel(DestChannelID)
        If TypeOf ChannelRef Is Project.MidiChannel Then
            TargetChannelAutomationList = CType(ChannelRef, Project.MidiChannel).Automation
        ElseIf TypeOf ChannelRef Is Project.AudioChannel Then
            TargetChannelAutomationList = CType(ChannelRef, Project.AudioChannel).Automation
        Else
            Exit Sub
        End If
        For Each Auto In TargetChannelAutomationList
            If Auto.ID <> Clip.Paste_Automation_ID Then
                Dim Postfix As String = ""
                If Not util_IsAutoUsed(Auto.ID) Is Nothing Then Postfix = "*"
                Dim Item As New ListBoxItem(Project.Util.GetAutomationTitle(Auto) & Postfix, Auto)
                ListBox1.Items.Add(Item)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Searches every group and returns the first pasting automation clip mapped to the ID, or
    ''' Nothing if there is none.
    ''' </summary>
    Private Function util_IsAutoUsed(ByVal AutomationID As Long) As Clipboard_AutomationEvents
        Dim ClipGroup As ClipboardManager.ClipGroup
        Dim ClipItem As ClipboardStorage_ParentClass
        For Each ClipGroup In ProjectClass.Clipboard.ClipGroups
            For Each ClipItem In ClipGroup.Data
                If TypeOf ClipItem Is Clipboard_AutomationEvents Then
                    Dim Clip As Clipboard_AutomationEvents = CType(ClipItem, Clipboard_AutomationEvents)
                    If Clip.Paste_Automation_ID = AutomationID And Clip.Paste Then
                        Return Clip
                    End If
                End If
            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' When a clip is pasted from a skipped group, the group is switched on but all its siblings
    ''' are first skipped, so only the clip that the caller then enables is pasted. A group that is
    ''' already pasting keeps its siblings' flags.
    ''' </summary>
    Private Sub EnableGroupForSingleClip(ByVal Group As ClipboardManager.ClipGroup)
        If Not Group.Paste Then
            Dim ClipItem As ClipboardStorage_ParentClass
            For Each ClipItem In Group.Data
                ClipItem.Paste = False
            Next
            Group.Paste = True
        End If
    End Sub
    ''' <summary>
    ''' Enables whatever the selected node stands for. An Events node's parent is the group, while
    ''' an automation clip's group is two levels up, past the Automation folder.
    ''' </summary>
    Private Sub btnPasteSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPasteSelected.Click
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        Dim SelectedItem As Object = TreeView1.SelectedNode.Tag
        If SelectedItem Is Nothing Then
            Exit Sub
        ElseIf TypeOf SelectedItem Is Clipboard_AudioEvents Then
            Dim Group As ClipboardManager.ClipGroup = CType(TreeView1.SelectedNode.Parent.Tag, ClipboardManager.ClipGroup)
            Dim Item As ClipboardStorage_ParentClass = CType(SelectedItem, ClipboardStorage_ParentClass)
            ' Events need a mapped group whose channel is of the matching kind; on a mismatch the
            ' clip is forced to skip.
            If Group.DestChannelID > 0 Then
                If TypeOf Project.Channel(Group.DestChannelID) Is Project.AudioChannel Then
                    EnableGroupForSingleClip(Group)
                    Item.Paste = True
                Else
                    Item.Paste = False
                    MsgBox("Can't paste audio events to a Midi channel", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Invalid argument")
                End If
            Else
                MsgBox("Group not mapped", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf SelectedItem Is Clipboard_MidiEvents Then
            Dim Group As ClipboardManager.ClipGroup = CType(TreeView1.SelectedNode.Parent.Tag, ClipboardManager.ClipGroup)
            Dim Item As ClipboardStorage_ParentClass = CType(SelectedItem, ClipboardStorage_ParentClass)
            If Group.DestChannelID > 0 Then
                If TypeOf Project.Channel(Group.DestChannelID) Is Project.MidiChannel Then
                    EnableGroupForSingleClip(Group)
                    Item.Paste = True
                Else
                    Item.Paste = False
                    MsgBox("Can't paste midi events to an Audio channel", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Invalid argument")
                End If
            Else
                MsgBox("Group not mapped", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf SelectedItem Is Clipboard_AutomationEvents Then
            Dim Group As ClipboardManager.ClipGroup = CType(TreeView1.SelectedNode.Parent.Parent.Tag, ClipboardManager.ClipGroup)
            Dim Item As Clipboard_AutomationEvents = CType(SelectedItem, Clipboard_AutomationEvents)
            ' An automation clip only needs a positive destination automation ID; the group's
            ' mapping is not checked again here.
            If Item.Paste_Automation_ID > 0 Then
                EnableGroupForSingleClip(Group)
                Item.Paste = True
            Else
                MsgBox("Automation not mapped", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        ElseIf TypeOf SelectedItem Is ClipboardManager.ClipGroup Then
            Dim Item As ClipboardManager.ClipGroup = CType(SelectedItem, ClipboardManager.ClipGroup)
            If Item.DestChannelID > 0 Then
                ' Enabling a group changes only the group flag; each child keeps its own Paste
                ' flag.
                Item.Paste = True
            Else
                MsgBox("Group not mapped", MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Easy audio mixer")
            End If
        Else
            Stop
        End If
        ' Clearing the selection means that a following button click does nothing until a node is
        ' picked again in the rebuilt tree.
        TreeView1.SelectedNode = Nothing
        UpdateView()
    End Sub

    ''' <summary>
    ''' Skipping changes only the Paste flag. A skipped group keeps its DestChannelID but stops
    ''' counting as mapped for util_DestChannelIsAlreadyMapped.
    ''' </summary>
    Private Sub btnSkipSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSkipSelected.Click
        If TreeView1.SelectedNode Is Nothing Then Exit Sub
        Dim SelectedItem As Object = TreeView1.SelectedNode.Tag
        If SelectedItem Is Nothing Then
            Exit Sub
        ElseIf TypeOf SelectedItem Is ClipboardManager.ClipGroup Then
            Dim Item As ClipboardManager.ClipGroup = CType(SelectedItem, ClipboardManager.ClipGroup)
            Item.Paste = False
        Else
            Dim Item As ClipboardStorage_ParentClass = CType(SelectedItem, ClipboardStorage_ParentClass)
            Item.Paste = False
        End If
        UpdateView()
    End Sub

    ''' <summary>
    ''' Closing does not undo anything: the flags and mappings changed in this form stay on the
    ''' shared clipboard objects.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        ' The mappings and flags edited here were written onto the shared clipboard groups, so the
        ' call itself passes only the cursor position, the form and False.
        ProjectClass.Clipboard.PasteAt(Project.Cursor.Position, Me, False)
        Me.Close()
    End Sub
End Class
