' Lets the user view, show or hide, recolour, add and remove the automations of one project
' channel, and records an undo entry before each change. The caller sets Project and ChannelID
' before the form loads. Load treats the channel as audio or MIDI, keeps its automation list in
' AutoList, and registers the form in LoadedForms until it closes. UpdateAutomationList refills
' the ListView from AutoList after edits and whenever the project raises UpdateUndoRedoList.
' AllowItemChecked_Event mutes ItemCheck while rows are filled. The Add button builds a context
' menu of the automations the channel lacks, and its click handler adds the chosen one.
Imports AudioEngine
Imports AudioEngine.AutomationClass
Imports System.Drawing.Drawing2D

Public Class frmChnAutomationSetup

    ''' <summary>
    ''' Shared by all instances: a form is added at the end of a successful Load and removed on
    ''' FormClosed.
    ''' </summary>
    Public Shared LoadedForms As New List(Of frmChnAutomationSetup)
    ''' <summary>
    ''' WithEvents so that UpdateUndoRedoList reaches Project_UpdateUndoRedoList; it must be set
    ''' before the form loads, or Load throws.
    ''' </summary>
    Public WithEvents Project As Project.ProjectClass
    ''' <summary>
    ''' Load rejects 0, because comparing a Long to Nothing compares it to 0.
    ''' </summary>
    Public ChannelID As Long
    Private IsAudioChannel As Boolean
    ''' <summary>
    ''' The channel's Automation list as read in Load; both the list rebuild and the duplicate check
    ''' walk it.
    ''' </summary>
    Private AutoList As List(Of AudioEngine.AutomationClass)
    Private AudChannel As Project.AudioChannel
    ''' <summary>
    ''' False while rows are being filled or an undo entry is being added, so ItemCheck ignores
    ''' check changes made by code and the undo event skips its rebuild.
    ''' </summary>
    Private AllowItemChecked_Event As Boolean

    Private Add_ContextMenu As New ContextMenu

    Private Sub frmChnAutomationSetup_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        LoadedForms.Remove(Me)
        ' Clearing the WithEvents field detaches the handler, so a closed form no longer rebuilds
        ' its list on project events.
        Project = Nothing
    End Sub

    Private Sub frmChnAutomationSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Project Is Nothing Or ChannelID = Nothing Then Throw New Exception("Project/ChannelID empty")
        ' Any channel that is not an AudioChannel is cast to MidiChannel, and CType throws
        ' InvalidCastException for any other type.
        Dim wChn As Object = Project.Channel(ChannelID)
        If TypeOf (wChn) Is Project.AudioChannel Then
            IsAudioChannel = True
            AudChannel = wChn
            AutoList = AudChannel.Automation
            Me.Text = "Automation [" & AudChannel.ChannelName & "]"
        Else
            AutoList = CType(wChn, Project.MidiChannel).Automation
            Me.Text = "Automation [" & CType(wChn, Project.MidiChannel).ChannelName & "]"
        End If

        UpdateAutomationList()

        LoadedForms.Add(Me)
    End Sub

    Private Sub ListView1_DrawColumnHeader(ByVal sender As Object, ByVal e As DrawListViewColumnHeaderEventArgs) Handles ListView1.DrawColumnHeader
        ' The header keeps its default look; only column 1 of the rows is custom drawn.
        e.DrawDefault = True

    End Sub

    Private Sub ListView1_DrawSubItem(ByVal sender As Object, ByVal e As DrawListViewSubItemEventArgs) Handles ListView1.DrawSubItem
        ' Column 1 holds the automation colour as ARGB integer text written by
        ' UpdateAutomationList; all other columns draw normally.
        If e.ColumnIndex <> 1 Then
            e.DrawDefault = True
            Exit Sub
        End If
        'draw color
        If e.Item.Selected Then
            e.Graphics.FillRectangle(Brushes.DarkGray, e.Bounds)
        End If

        ' The swatch is inset 4 px on the left and right and 2 px on the top and bottom, e.g.
        ' bounds (10,5) 100x20 become (14,7) 92x16.
        Dim rect As Rectangle = e.Bounds
        rect.X += 4
        rect.Width -= 8
        rect.Y += 2
        rect.Height -= 4
        ' The text is parsed back into a colour, e.g. opaque red is stored as "-65536".
        Using swatchBrush As New SolidBrush(Color.FromArgb(CInt(e.SubItem.Text)))
            e.Graphics.FillRectangle(swatchBrush, rect)
        End Using

    End Sub

    ''' <summary>
    ''' Rows are numbered from 1 in AutoList order. Handlers find an automation by the ID kept in
    ''' Tag, not by row position, so the rebuild order does not matter to them.
    ''' </summary>
    Private Sub UpdateAutomationList()

        ' Setting Item.Checked below raises ItemCheck, which must not create undo entries while
        ' the list is being filled.
        AllowItemChecked_Event = False

        ListView1.Items.Clear()
        Dim cntr As Integer = 1
        For Each Aut As AutomationClass In AutoList
            Dim Item As ListViewItem = ListView1.Items.Add(CStr(cntr))
            cntr += 1
            Item.Checked = Aut.Visible
            Item.Tag = New TagClass(Aut.Color, Aut.ID)
            Item.SubItems.Add(CStr(Aut.Color.ToArgb))
            Item.SubItems.Add(Me.Project.Util.GetAutomationTitle(Aut))
        Next

        AllowItemChecked_Event = True
    End Sub
    ''' <summary>
    ''' A per-row snapshot of the colour, used to seed the colour dialog, and of the automation ID
    ''' used for lookups.
    ''' </summary>
    Private Class TagClass
        Public Color As Color
        Public AutomationID As Long

        Public Sub New(ByVal wColor As Color, ByVal ID As Long)
            Color = wColor
            AutomationID = ID
        End Sub
    End Class

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so e.NewValue carries the coming state.
    ''' </summary>
    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles ListView1.ItemCheck
        If AllowItemChecked_Event = False Then Exit Sub
        Dim Item As ListViewItem = ListView1.Items(e.Index)
        If Item.Tag Is Nothing Then Exit Sub

        Dim Aut As AutomationClass = Project.Util.GetAutomationObj(ChannelID, CType(Item.Tag, TagClass).AutomationID)

        ' The automation object's state is saved before Visible changes, so undo restores the
        ' earlier visibility.
        Dim undo As New Project.UndoClass("change automation visibility", ChannelID, BriteRel.UndoStateTypeENUM.Automation, Global.Project.UndoClass.InternalType.None)
        Dim undoState As New Project.UndoState.AutomationObjCopy
        undoState.AutomationID = Aut.ID
        undoState.UndoType = BriteRel.UndoStateTypeENUM.Automation
        undoState.SaveState(Project, ChannelID)
        undo.States.Add(undoState)
        ' The list is not rebuilt for this undo entry (Project_UpdateUndoRedoList): the item being
        ' checked must stay in it until ItemCheck returns.
        AllowItemChecked_Event = False
        Project.Undo.AddUndo(undo)
        AllowItemChecked_Event = True

        ' CheckState.Unchecked (0) gives False and Checked (1) gives True.
        Aut.Visible = CBool(e.NewValue)
        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
    End Sub

    Private Sub ListView1_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListView1.MouseMove

    End Sub

    Private Sub ListView1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles ListView1.MouseUp
        Dim Item As ListViewItem = ListView1.GetItemAt(e.X, e.Y)

    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    Private Sub btnChangeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangeColor.Click
        If ListView1.SelectedItems.Count = 0 Then
            MsgBox("No automation selected (click on an item inside the list)", , "Easy audio mixer")
            Exit Sub
        End If

        Dim Item As ListViewItem = ListView1.SelectedItems(0)

        Dim ColorDialog As New ColorDialog
        ColorDialog.AllowFullOpen = True
        ColorDialog.ShowHelp = False
        ' The dialog opens on the colour cached in Tag, which matches the automation as of the
        ' last list rebuild.
        ColorDialog.Color = CType(Item.Tag, TagClass).Color
        ' Cancelling returns before any undo entry is made, so nothing changes.
        If ColorDialog.ShowDialog() <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim Aut As AutomationClass = Project.Util.GetAutomationObj(ChannelID, CType(Item.Tag, TagClass).AutomationID)

        ' Undo is recorded before the colour is assigned, so it captures the old colour.
        Dim undo As New Project.UndoClass("change automation color", ChannelID, BriteRel.UndoStateTypeENUM.Automation, Global.Project.UndoClass.InternalType.None)
        Dim undoState As New Project.UndoState.AutomationObjCopy
        undoState.AutomationID = Aut.ID
        undoState.UndoType = BriteRel.UndoStateTypeENUM.Automation
        undoState.SaveState(Project, ChannelID)
        undo.States.Add(undoState)
        Project.Undo.AddUndo(undo)

        Aut.Color = ColorDialog.Color

        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
        Project.RaiseEvent_RedrawTrackController(Me, ChannelID)
        ' The rebuild refreshes both the swatch text and the colour cached in Tag.
        UpdateAutomationList()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If ListView1.SelectedItems.Count = 0 Then
            MsgBox("No automation selected (click on a number inside the list)", , "Easy audio mixer")
            Exit Sub
        End If

        Dim Item As ListViewItem = ListView1.SelectedItems(0)
        Dim undo As New Project.UndoClass("remove automation", ChannelID, BriteRel.UndoStateTypeENUM.Automation, Global.Project.UndoClass.InternalType.None)
        ' A whole-list copy is taken instead of a single-object copy, because removal changes the
        ' list itself.
        Dim undoState As New Project.UndoState.AutomationListCopy
        undoState.UndoType = BriteRel.UndoStateTypeENUM.Automation
        undoState.SaveState(Project, ChannelID)
        undo.States.Add(undoState)
        Project.Undo.AddUndo(undo)

        ' Removal goes by the ID in Tag. Item stays usable here even if AddUndo caused the rows to
        ' be rebuilt.
        Project.Edit.Automation.RemoveAutomationFromChannel(ChannelID, CType(Item.Tag, TagClass).AutomationID)
        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
        UpdateAutomationList()
    End Sub

    Private Sub Generate_AddContextMenu()
        ' The menu is rebuilt on every Add click, so it reflects the automations present at that
        ' moment.
        Add_ContextMenu.MenuItems.Clear()
        Dim MI1, MI2 As MenuItem

        With Add_ContextMenu.MenuItems
            ' Walks every enum value from Volume to Category. Only volume, mute, pan (audio
            ' only) and program change (MIDI only) pass the filter.
            For cntr As AutomationType_ENUM = AutomationType_ENUM.Volume To AutomationType_ENUM.Category
                Select Case cntr
                    Case AutomationType_ENUM.Volume, AutomationType_ENUM.MuteOnOff
                    Case AutomationType_ENUM.Pan
                        If IsAudioChannel = False Then Continue For
                    Case AutomationType_ENUM.MidiProgramChange
                        If IsAudioChannel = True Then Continue For
                    Case Else
                        Continue For
                End Select
                ' A single-instance type already on the channel is left out of the menu entirely.
                If util_AutomationListContains(cntr) = True Then Continue For
                ' The menu text is the enum name with underscores turned into spaces. The Tag
                ' holds the enum value, which CStr in the click handler turns into its numeric
                ' text.
                MI1 = .Add(Replace(cntr.ToString, "_", " "), AddressOf Add_ContextMenu_Click)
                MI1.Tag = cntr
            Next

            'aux sends
            If IsAudioChannel = True Then
                ' Each send gets a submenu named after its aux channel, whose two entries carry
                ' Tags of the form "type;AuxID". An entry already present stays visible but is
                ' disabled.
                For Each send As Project.SendClass In AudChannel.Sends
                    MI1 = .Add(Me.Project.AudioChannel(send.AuxID).ChannelName)
                    MI2 = MI1.MenuItems.Add("Send level", AddressOf Add_ContextMenu_Click)
                    MI2.Tag = AutomationType_ENUM.Sendlevel & ";" & send.AuxID
                    If util_AutomationListContains(AutomationType_ENUM.Sendlevel, send.AuxID) = True Then
                        MI2.Enabled = False
                    End If

                    MI2 = MI1.MenuItems.Add("Send Pan", AddressOf Add_ContextMenu_Click)
                    MI2.Tag = AutomationType_ENUM.SendPan & ";" & send.AuxID
                    If util_AutomationListContains(AutomationType_ENUM.SendPan, send.AuxID) = True Then
                        MI2.Enabled = False
                    End If
                Next
            End If
        End With

    End Sub

    ''' <summary>
    ''' The match rule follows the stored automation's type. Volume, pan, mute and program change
    ''' match by type alone, and sends also need the same DestinationID. A MIDI controller must
    ''' match the controller number passed as Extradata, and a plugin parameter needs both. The -1
    ''' defaults never match a real destination or index unless one is stored as -1.
    ''' </summary>
    Private Function util_AutomationListContains(ByVal AutomationType As AutomationType_ENUM, Optional ByVal DestinationID As Long = -1, Optional ByVal Extradata As Integer = -1) As Boolean
        For Each aut As AutomationClass In AutoList
            Select Case aut.AutomationType
                Case AutomationType_ENUM.Volume, AutomationType_ENUM.Pan, _
                        AutomationType_ENUM.MuteOnOff, AutomationType_ENUM.MidiProgramChange
                    If aut.AutomationType = AutomationType Then Return True
                Case AutomationType_ENUM.Sendlevel, AutomationType_ENUM.SendPan
                    If aut.AutomationType = AutomationType AndAlso aut.DestinationID = DestinationID Then Return True
                Case AutomationType_ENUM.Midi_Controller
                    If aut.AutomationType = AutomationType AndAlso aut.MidiControllerNumber = Extradata Then Return True
                Case AutomationType_ENUM.AudioPluginParameter
                    If aut.AutomationType = AutomationType And aut.ParameterIndex = Extradata And aut.DestinationID = DestinationID Then Return True
            End Select
        Next
        Return False
    End Function
    Private Sub Add_ContextMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim MI As MenuItem = CType(sender, MenuItem)
        ' The Tag is parsed as "type[;destination[;parameter index[;extra]]]", and missing fields
        ' stay 0. A plain type tag gives DestID 0, and "type;5" gives DestID 5 with PIndex and
        ' Extra 0.
        Dim Arr() As String = Split(CStr(MI.Tag), ";")
        Dim AutType As AutomationType_ENUM = CInt(Arr(0))
        Dim DestID As Long = 0
        Dim PIndex As Integer = 0
        Dim Extra As Integer = 0
        If Arr.Count >= 2 Then DestID = CLng(Arr(1))
        If Arr.Count >= 3 Then PIndex = CInt(Arr(2))
        If Arr.Count >= 4 Then Extra = CInt(Arr(3))

        Dim undo As New Project.UndoClass("add automation", ChannelID, BriteRel.UndoStateTypeENUM.Automation, Global.Project.UndoClass.InternalType.None)
        ' The whole list is copied before the add, so undo removes the new automation again.
        Dim undoState As New Project.UndoState.AutomationListCopy
        undoState.UndoType = BriteRel.UndoStateTypeENUM.Automation
        undoState.SaveState(Project, ChannelID)
        undo.States.Add(undoState)
        Project.Undo.AddUndo(undo)

        Project.Edit.Automation.AddAutomationToChannel(ChannelID, AutType, DestID, PIndex, Extra)
        UpdateAutomationList()
        Project.RaiseEvent_RedrawEventsCtrl(Me, ChannelID)
        Project.RaiseEvent_RedrawTrackController(Me, ChannelID)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Generate_AddContextMenu()
        ' The menu opens beside the button's top-right corner; that position is taken from the
        ' button's coordinates within its parent.
        Add_ContextMenu.Show(Me, New Point(btnAdd.Right, btnAdd.Top))
        Application.DoEvents()
    End Sub

    Private Sub Project_UpdateUndoRedoList() Handles Project.UpdateUndoRedoList
        ' The flag also blocks this rebuild while ItemCheck adds its undo entry.
        If AllowItemChecked_Event Then UpdateAutomationList()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
