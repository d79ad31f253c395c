' Partial form code for three areas: a noise-gate preset loader for channels, the bottom panel's
' show/hide button, and the clip tab with its EQ bars and per-clip effect list. UpdateClipTab
' reads the selection and sets SelectedClipID, where 0 means no single clip. It also rebuilds
' FXListHandler, the effect list and the EQ bars. The list handlers then look the clip up again
' through FindEvent(SelectedClipID, ...). Edits save an undo state before changing anything, and
' while the audio engine runs they lock the channel's event list around the change.
' FxCheckedListBox_SkipCheckHandler and FxCheckedListBox_DragDropInfo are shared by the list
' handlers: the flag separates code-driven check changes from user clicks, and the info object
' carries the press point and row from MouseDown to the drag, drop and double-click handlers.
Imports Project
Imports AudioEngine
Imports TrackEditor
Imports GlobalDefinitions
Imports GlobalDefinitions.Util
Imports VSTManager
Imports BriteRel


Imports AudioChannel = Project.AudioChannel

Partial Public Class frmMain
    Inherits Form
    Implements TrackEditor.iMainForm
    Implements iMainFormKC


    ''' <summary>
    ''' Saves an undo snapshot of the channel's FX list before either branch runs, so both removal
    ''' and preset loading can be undone. The preset folder is the quick-effect presets path plus
    ''' "\g.f. Noise Gate\" plus the name, so "Soft" gives "...\g.f. Noise Gate\Soft".
    ''' </summary>
    Private Sub LoadNoiseGatePreset(wChn As AudioChannel, PresetName As String)

        ' TypeOf on Nothing yields False, so this returns early when no channel is passed.
        If TypeOf wChn Is AudioChannel = False Then Exit Sub

        Dim ChannelID As Long = wChn.ID

        ' The undo entry is added before loading, so it exists whether or not the load succeeds.
        Dim Undo As New UndoClass("Change Noise gate settings", ChannelID, BriteRel.UndoStateTypeENUM.FxList, UndoClass.InternalType.None)
        Dim State As New Project.UndoState.FxListPlusVSTData
        State.ChannelID = ChannelID
        State.UndoFolder = ProjectOBJ.Paths.UndoPath
        State.UndoType = BriteRel.UndoStateTypeENUM.FxList
        State.SaveState(ProjectOBJ, ChannelID)
        Undo.States.Add(State)
        ProjectOBJ.Undo.AddUndo(Undo)

        ' An empty preset name means "no gate": any VST of type "gf:Noise Gate" is removed from
        ' the channel and nothing is loaded.
        If PresetName = "" Then
            wChn.Util_RemoveVSTofType("gf:Noise Gate")
            Exit Sub
        End If


        Dim IsCustomPresetFlag As Boolean = False
        ' ":custom:" only raises the custom flag; the name is still appended to the folder path
        ' unchanged.
        If PresetName = ":custom:" Then IsCustomPresetFlag = True
        Dim PresetsFolder As String = GlobalDefinitions.Util.GetAbsolutePath(GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH, False)
        PresetsFolder = PresetsFolder & "\g.f. Noise Gate\" & PresetName

        Dim LoadSuccess As Boolean = EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, ChannelID, "gf\Noise Gate", PresetsFolder, IsCustomPresetFlag, Me, VSTFx.VST_FX_Type.Misc_FX)
        If LoadSuccess = False Then MsgBox("Error loading effect", vbOKOnly, "Easy audio mixer")

    End Sub

#Region "Audio Event selected, VST list changed"
    ''' <summary>
    ''' VST list changes on other channels are ignored; only the channel shown in the tab is
    ''' refreshed.
    ''' </summary>
    Private Sub ProjectChannelEvents_ChannelVSTListChanged(ChannelID As Long) Handles ProjectChannelEvents.ChannelVSTListChanged
        If ChannelID = SelectedChannelID Then
            UpdateChannelTab(ChannelID)
        End If
    End Sub



#End Region

#Region "Bottom Panel visible/hide button"
    ''' <summary>
    ''' The picture box stands in for a button: white while pressed, blue while hovered, and its Tag
    ''' tells Paint which border to draw.
    ''' </summary>
    Private Sub picBottomPanelVisibleBTN_MouseDown(sender As Object, e As MouseEventArgs) Handles picBottomPanelVisibleBTN.MouseDown
        picBottomPanelVisibleBTN.BackColor = Color.White
    End Sub
    Private Sub picBottomPanelVisibleBTN_MouseEnter(sender As Object, e As EventArgs) Handles picBottomPanelVisibleBTN.MouseEnter
        picBottomPanelVisibleBTN.BackColor = Color.CornflowerBlue
        ' Paint reads this Tag to choose the blue border over the gray one.
        picBottomPanelVisibleBTN.Tag = "drawborder"
        picBottomPanelVisibleBTN.Invalidate()
    End Sub
    Private Sub picBottomPanelVisibleBTN_MouseLeave(sender As Object, e As EventArgs) Handles picBottomPanelVisibleBTN.MouseLeave
        picBottomPanelVisibleBTN.BackColor = SystemColors.ButtonFace
        picBottomPanelVisibleBTN.Tag = ""
        picBottomPanelVisibleBTN.Invalidate()
    End Sub
    ''' <summary>
    ''' The click fires only if the release point is still inside the control, so dragging off
    ''' before releasing cancels it.
    ''' </summary>
    Private Sub picBottomPanelVisibleBTN_MouseUp(sender As Object, e As MouseEventArgs) Handles picBottomPanelVisibleBTN.MouseUp
        picBottomPanelVisibleBTN.BackColor = Color.CornflowerBlue
        Dim Rect As New Rectangle(0, 0, picBottomPanelVisibleBTN.Width, picBottomPanelVisibleBTN.Height)
        If Rect.Contains(e.X, e.Y) Then btnBottonPanelVisible_CLICK()
    End Sub
    Private Sub picBottomPanelVisibleBTN_Paint(sender As Object, e As PaintEventArgs) Handles picBottomPanelVisibleBTN.Paint

        Dim Rect As Rectangle = picBottomPanelVisibleBTN.ClientRectangle
        ' DrawRectangle draws one pixel past width and height, so shrinking by one keeps the whole
        ' outline inside the client area.
        Rect.Width = Rect.Width - 1
        Rect.Height = Rect.Height - 1

        If picBottomPanelVisibleBTN.Tag = "drawborder" Then
            e.Graphics.DrawRectangle(Pens.DodgerBlue, Rect)
        Else
            e.Graphics.DrawRectangle(Pens.Gray, Rect)
        End If

        e.Graphics.ResetTransform()
        Dim TXT As String
        ' Icon and caption describe the action the click will take, not the current state.
        If Panel1IsHidden Then
            e.Graphics.DrawImage(My.Resources.bottompanel_Show, 1, 1, 16, 15)
            TXT = "Show panel"
        Else
            e.Graphics.DrawImage(My.Resources.bottompanel_Hide, 1, 1, 16, 15)
            TXT = "Hide panel"
        End If

        With e.Graphics
            .DrawString(TXT, Me.Font, Brushes.Black, 20, 2)
        End With
    End Sub
    ''' <summary>
    ''' Restores the height kept unscaled in Panel1.Tag, or collapses the panel to the button height
    ''' plus 4 scaled pixels. The choice is saved in the project settings.
    ''' </summary>
    Private Sub btnBottonPanelVisible_CLICK()

        If Panel1IsHidden Then
            Panel1.Height = DPI.ScaleY(CInt(Panel1.Tag))
            ProjectOBJ.Settings.ShowBottomPanel = True
        Else
            Panel1.Height = picBottomPanelVisibleBTN.Height + DPI.ScaleY(4)
            ProjectOBJ.Settings.ShowBottomPanel = False
        End If

    End Sub

    ''' <summary>
    ''' "Hidden" is worked out from the panel's height against the scaled Panel1_HidenHeightCheck
    ''' threshold, not from a stored flag. Any height below it counts as hidden. The setter applies
    ''' the same heights as the click handler and also repaints the button so its caption follows.
    ''' </summary>
    Private Property Panel1IsHidden As Boolean
        Get
            If Panel1.Height < DPI.ScaleY(Panel1_HidenHeightCheck) Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            If value = False Then
                Panel1.Height = DPI.ScaleY(CInt(Panel1.Tag))
                ProjectOBJ.Settings.ShowBottomPanel = True
            Else
                Panel1.Height = picBottomPanelVisibleBTN.Height + DPI.ScaleY(4)
                ProjectOBJ.Settings.ShowBottomPanel = False
            End If

            picBottomPanelVisibleBTN.Invalidate()

        End Set
    End Property

#End Region


#Region "Clip tab"
    ''' <summary>
    ''' Links the EQ controls by their string Tags: the first letter gives the kind and the last
    ''' character the band. "v3" is band 3's scroll bar, "f3" its frequency label, and "g3" its gain
    ''' label. The arrays hold indices 0 to 5 and the linking loop covers 1 to 5. Because each bar's
    ''' Tag is then replaced by a Label, a second call would skip the bars.
    ''' </summary>
    Private Sub InitClipFreqPanel()

        Dim VscrollEQ(5) As VScrollBar
        Dim LblEQ(5) As Label

        For Each C As Control In PanelClipEQ.Controls
            If C.Tag Is Nothing Then Continue For
            If TypeOf C.Tag Is String = False Then Continue For

            Dim TagText As String = CStr(C.Tag)

            If Microsoft.VisualBasic.Left(TagText, 1) = "v" Then
                Dim Bar As VScrollBar = DirectCast(C, VScrollBar)
                ' Position 120 is 0 dB under the mapping in VScrollEQBand_Scroll.
                Bar.Value = 120
                VscrollEQ(CInt(Microsoft.VisualBasic.Right(TagText, 1))) = Bar
                AddHandler Bar.Scroll, AddressOf VScrollEQBand_Scroll

            ElseIf Microsoft.VisualBasic.Left(TagText, 1) = "f" Then
                Dim Index As Integer = CInt(Microsoft.VisualBasic.Right(TagText, 1))
                Dim C1 As Label = DirectCast(C, Label)
                Dim Freq As String = Util2.GetFreqCaption(AudioEngine.AudioClipFX_Settings.BandFreq(Index))
                C1.Text = Freq

            ElseIf Microsoft.VisualBasic.Left(TagText, 1) = "g" Then
                Dim Index As Integer = CInt(Microsoft.VisualBasic.Right(TagText, 1))
                LblEQ(Index) = DirectCast(C, Label)

            End If

        Next

        ' After this, each bar's Tag is its gain label. Both the scroll handler and
        ' UpdateClipEQBars depend on that link.
        For t As Integer = 1 To 5
            If VscrollEQ(t) IsNot Nothing Then
                VscrollEQ(t).Tag = LblEQ(t)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Maps bar position to gain as -(Value/10 - 12): 120 gives 0 dB, 60 gives +6 dB and 240 gives
    ''' -12 dB, so moving the bar up raises the gain. The label shows the value with the "00.0"
    ''' format.
    ''' </summary>
    Private Sub VScrollEQBand_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs)

        Dim VScroll As VScrollBar = DirectCast(sender, VScrollBar)
        Dim Value As Double = ((VScroll.Value / 10) - 12) * -1

        Dim GLabel As Label = DirectCast(VScroll.Tag, Label)
        GLabel.Text = Format(Value, "00.0") & "dB"

        ' The gain goes to that band of every selected clip's EQ; the band is the gain label's digit.
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim Band As Integer = CInt(Microsoft.VisualBasic.Right(CStr(GLabel.Tag), 1))
        Dim SelectedIDs As List(Of Long) = Nothing
        ' SelectedIDs is filled through the by-reference argument; the returned value is ignored.
        TrackEditor.ProjectHasSelectedAudioClips(SelectedIDs)
        For Each ID As Long In SelectedIDs
            Dim ChnID As Long
            Dim wEvent = CType(ProjectOBJ.Util.FindEvent(ID, ChnID, True), AudioEngine.WaveEventClass)
            ' The property name is built at run time, so band 2 sets "Band2Gain". Renaming those
            ' properties would fail only when a bar is moved.
            CallByName(wEvent.FXSettings, "Band" & Band & "Gain", CallType.Let, Value)
        Next

    End Sub
    ''' <summary>
    ''' The bars and gain labels show the clip's EQ gains; with no single clip selected, 0 dB.
    ''' </summary>
    Private Sub UpdateClipEQBars(wEvent As AudioEngine.WaveEventClass)
        For Each C As Control In PanelClipEQ.Controls
            ' Only bars linked to their gain label by InitClipFreqPanel.
            If Not TypeOf C.Tag Is Label Then Continue For
            Dim GLabel As Label = DirectCast(C.Tag, Label)
            Dim Gain As Double = 0
            If wEvent IsNot Nothing Then Gain = wEvent.FXSettings.BandGain(CInt(Microsoft.VisualBasic.Right(CStr(GLabel.Tag), 1)))
            ' This inverts the scroll mapping: +6 dB gives position 60 and -12 dB gives 240. With
            ' no clip, every bar returns to 120 (0 dB).
            DirectCast(C, VScrollBar).Value = CInt(120 - Gain * 10)
            GLabel.Text = Format(Gain, "00.0") & "dB"
        Next
    End Sub
    ''' <summary>
    ''' Always returns True. A single selected clip fills the tab from that clip. None or several
    ''' selected clips set SelectedClipID to 0, which makes the effect handlers ignore the list.
    ''' Several selected clips also set ClipsMultipleSelected, which the remove button uses to clear
    ''' effects from all of them.
    ''' </summary>
    Private Function UpdateClipTab() As Boolean

        Dim MultipleSelected As Boolean = False
        Dim SingleSelectedClip As AudioEngine.WaveEventClass = ProjectOBJ.Util.GetSingleSelectedAudioClip(MultipleSelected)
        ' Reset first so a previous multi-selection does not survive a change to a single clip or
        ' to none.
        ClipsMultipleSelected = False

        ' Both flags are raised on every refresh, before the gain, mute and fade controls are
        ' updated.
        ClipPanelGain_DoUndo = True
        ClipPanel_UpdateCalled = True


        If SingleSelectedClip Is Nothing Then
            If MultipleSelected Then
                lblSelectedClip.Text = "Multiple selected"
                ClipsMultipleSelected = True
            Else
                lblSelectedClip.Text = "None"
            End If
            SelectedClipID = 0
            btnClipAddFX.Enabled = False
            FXListHandler = Nothing
            UpdateClipFXList(Nothing)
            UpdateClipEQBars(Nothing)
            UpdateClipGain()
            UpdateClipMuteCheckbox()
            UpdateClipFadeValues()
        Else

            SelectedClipID = SingleSelectedClip.ID
            lblSelectedClip.Text = SingleSelectedClip.Title

            btnClipAddFX.Enabled = True

            'Init FXListHandler
            FXListHandler = Nothing
            ' Setting the WithEvents field to a new handler ends the previous clip's event
            ' subscription, so only this clip's bypass changes reach
            ' FXListHandler_VstBypassChanged.
            FXListHandler = New FXList_HandlerClass(SingleSelectedClip)
            UpdateClipFXList(SingleSelectedClip)
            UpdateClipEQBars(SingleSelectedClip)
            UpdateClipGain()
            UpdateClipMuteCheckbox()
            UpdateClipFadeValues()
        End If

        Return True
    End Function

#Region "Clip FX"
    ''' <summary>
    ''' One row per effect, in the clip's chain order. Each row's Tag holds the effect's ObjectID as
    ''' a string plus the channel ID, and a row is checked when its effect is not bypassed.
    ''' FindEvent is called here only to get the channel ID.
    ''' </summary>
    Private Sub UpdateClipFXList(wEvent As AudioEngine.WaveEventClass)
        Dim FxCheckedListView As ListView = FxCheckedListBox

        FxCheckedListView.Items.Clear()
        If wEvent Is Nothing Then Exit Sub

        Dim wChn As Long
        ProjectOBJ.Util.FindEvent(wEvent.ID, wChn, True)

        'Misusing checkbox to bypass fx
        FxCheckedListBox_SkipCheckHandler = True
        ' While the flag is set, ItemCheck ignores the Checked assignments below, so filling the
        ' list does not write Bypass back to the effects.
        For t As Integer = 0 To wEvent.FXSettings.FXCount - 1
            Dim FxItem As VSTFx = wEvent.FXSettings.FXList(t)
            Dim TagItem As New StringWithTag_EX1(Of Long)(FxItem.DisplayName, CStr(FxItem.ObjectID), wChn)

            Dim Item As ListViewItem = FxCheckedListView.Items.Add(TagItem.Text)
            Item.Checked = Not FxItem.Bypass
            Item.Tag = TagItem
        Next
        FxCheckedListBox_SkipCheckHandler = False

    End Sub
    Private Sub btnClipAddFX_Click(sender As Object, e As EventArgs)
        ' The VST menu is built into mnuClipFXNew on the first click only; its items route to
        ' FXAddMenu_Handler.
        Static IsInit As Boolean = False
        If IsInit = False Then
            'Setup context fx
            Manager.CreateVSTMenu2(True, mnuClipFXNew, AddressOf FXAddMenu_Handler)
            IsInit = True
        End If

        Dim P As New Point(CInt(btnClipAddFX.Width * 0.8), CInt(btnClipAddFX.Height * 0.8))
        ContextMnuAddClipFX.Show(DirectCast(sender, Control), P)

    End Sub

    ''' <summary>
    ''' Keeps the checkboxes in step when a clip effect's bypass changes outside the list. Rows are
    ''' matched by the ObjectID string, and the skip flag stops ItemCheck from writing the value
    ''' back.
    ''' </summary>
    Private Sub FXListHandler_VstBypassChanged(Sender As VSTFx) Handles FXListHandler.VstBypassChanged
        Dim VSTObjID As String = CStr(Sender.ObjectID)
        Dim LV As ListView = FxCheckedListBox

        For t As Integer = 0 To LV.Items.Count - 1
            Dim Item As ListViewItem = LV.Items(t)
            Dim stItem As StringWithTag_EX1(Of Long) = DirectCast(Item.Tag, StringWithTag_EX1(Of Long))
            If stItem.Tag = VSTObjID Then
                FxCheckedListBox_SkipCheckHandler = True
                LV.Items(t).Checked = Not Sender.Bypass
                FxCheckedListBox_SkipCheckHandler = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reassigning this field moves the Handles subscription to the new handler.
    ''' </summary>
    Private WithEvents FXListHandler As FXList_HandlerClass
    ''' <summary>
    ''' The clicked menu item's Tag holds the VST name. The undo state is saved before anything is
    ''' created. The new effect is created with the engine's sample rate and MIDI clock, added to
    ''' the clip, initialised with the ASIO buffer size, and its editor is opened.
    ''' ChangeFXPathOrderFLAG is set and the handler is rebuilt for the clip.
    ''' </summary>
    Private Sub FXAddMenu_Handler(sender As Object, e As EventArgs)

        If SelectedClipID = 0 Then Exit Sub
        Dim Hy As ToolStripDropDownItem = DirectCast(sender, ToolStripDropDownItem)
        Dim VSTName As String = CStr(Hy.Tag)

        Dim ChnID As Long
        Dim wEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, ChnID, True)
        Dim wChn As Project.AudioChannel = ProjectOBJ.Channel(ChnID)

        'Add undo
        Dim Undo As New Project.UndoClass("add clip fx", ChnID, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
        Dim State As New Project.UndoState.ClipFxAdded
        State.EventID = SelectedClipID
        State.SaveState(ProjectOBJ, ChnID)
        Undo.States.Add(State)
        ProjectOBJ.Undo.AddUndo(Undo)


        Dim IsRunning As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning
        ' The event list is locked only while the engine runs; the Finally block releases it even
        ' if loading or showing the editor throws.
        If IsRunning Then
            wChn.AudioEngineEvents.LockEventList()
        End If

        Try
            Dim CreatedVST As VSTFx = Manager.GetVSTObj(VSTName, AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock)
            Dim Loaded As Boolean = Project.VSTUtil.LoadVstEX(CreatedVST, VSTName, ProjectOBJ.GetHashCode)

            If Loaded Then
                wEvent.FXSettings.AddVST(CreatedVST)
                CreatedVST.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                CreatedVST.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)

                ' If this throws, the effect has already been added to the clip; the exception
                ' leaves after the Finally block unlocks.
                If RuntimeSettings.VSTOwnerForm Is Nothing Then
                    Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
                Else
                    CreatedVST.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
                End If

                wEvent.FXSettings.ChangeFXPathOrderFLAG = True

                FXListHandler = Nothing ' release
                FXListHandler = New FXList_HandlerClass(wEvent)
                ProjectOBJ.RaiseEvent_UpdateEventsView(Me, ChnID)
            Else
                MsgBox("Error loading effect", MsgBoxStyle.Exclamation, "Add effect")
            End If

        Finally
            If IsRunning Then
                wChn.AudioEngineEvents.UnLockEventList()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' DoubleClick carries no position, so the hit test uses the point MouseDown stored. The editor
    ''' is taken from the shared ClipFXPool by the row's ObjectID. Any exception, including a
    ''' missing owner form, is swallowed, so the double-click then does nothing.
    ''' </summary>
    Private Sub FxCheckedListBox_DoubleClick(sender As Object, e As EventArgs)
        'if empty space (clicked), do nothing
        Dim Item As ListViewItem

        With FxCheckedListBox_DragDropInfo
            Item = FxCheckedListBox.GetItemAt(.X, .Y)
        End With
        If Item Is Nothing Then Exit Sub

        Dim itemX As StringWithTag_EX1(Of Long)
        Dim wChn As Long
        Try
            itemX = DirectCast(Item.Tag, StringWithTag_EX1(Of Long))
            Dim wEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, wChn, True)

            Dim VSTFilter As VSTFx = AudioClipFX_Settings.ClipFXPool.VST(CLng(itemX.Tag))
            If RuntimeSettings.VSTOwnerForm Is Nothing Then
                Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            Else
                VSTFilter.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
            End If

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' X and Y are the mouse-down point and Item is the pressed row's Tag. Validating means the
    ''' button is down but has not yet moved far enough. Valid means a drag may start. PrevPos is
    ''' the pressed row's index and is used as the move source on drop.
    ''' </summary>
    Private Class FxCheckedListBox_DragDropInfoClass
        Property X As Integer
        Property Y As Integer
        Property Item As StringWithTag_EX1(Of Long)
        Property Validating As Boolean
        Property Valid As Boolean
        Property PrevPos As Integer

    End Class
    Dim FxCheckedListBox_DragDropInfo As New FxCheckedListBox_DragDropInfoClass

    Private Sub FxCheckedListBox_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs)

        ' The drag payload must be a StringWithTag_EX1 under "VSTItemIndex"; anything else beeps
        ' and is ignored. The source index comes from PrevPos, not from the payload.
        Dim ListBox As ListView = sender
        Dim itemInfo As StringWithTag_EX1(Of Long)
        Try
            itemInfo = DirectCast(e.Data.GetData("VSTItemIndex"), StringWithTag_EX1(Of Long))
        Catch ex As Exception
            Beep()
            Exit Sub
        End Try
        If itemInfo Is Nothing Then
            Beep()
            Exit Sub
        End If

        Dim p As Point = ListBox.PointToClient(New Point(e.X, e.Y))

        If SelectedClipID <> 0 Then

            Dim wChn As Long = 0
            Dim wAudioEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, wChn, True)

            Dim Undo As New Project.UndoClass("change clip fx order", wChn, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
            Dim State As New Project.UndoState.ClipFxShallowCopy
            State.EventID = SelectedClipID
            ' The state is captured before the move but added to the undo list only when
            ' ClipFXMoveItem reports a move.
            State.SaveState(ProjectOBJ, wChn)

            ' The hit test uses a fixed x of 26 scaled pixels, so only the drop's height picks the
            ' row. A drop below the last row gives index -1.
            Dim DropLocation As ListViewItem = ListBox.GetItemAt(DPI.ScaleX(26), p.Y)
            Dim DroppedItemIndex As Integer = -1
            If DropLocation Is Nothing = False Then
                DroppedItemIndex = ListBox.Items.IndexOf(DropLocation)
            End If
            Dim Moved As Boolean = ProjectOBJ.Edit.Events.ClipFXMoveItem(wAudioEvent, FxCheckedListBox_DragDropInfo.PrevPos, DroppedItemIndex)
            If Moved Then
                UpdateClipFXList(wAudioEvent)
                Undo.States.Add(State)
                ProjectOBJ.Undo.AddUndo(Undo)
            End If


        End If

    End Sub
    ''' <summary>
    ''' The Move effect is set only once MouseMove has marked the drag valid; otherwise the effect
    ''' stays unset and dropping is refused.
    ''' </summary>
    Private Sub FxCheckedListBox_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

        If FxCheckedListBox_DragDropInfo.Valid = False Then Exit Sub

        e.Effect = DragDropEffects.Move

        Dim ListBox As ListView = sender
        Dim p As Point = ListBox.PointToClient(New Point(e.X, e.Y))

    End Sub
    ''' <summary>
    ''' ItemCheck fires for both user clicks and code, so the skip flag keeps code-driven changes
    ''' from reaching the effects. e.NewValue is the state about to be applied. The effect whose
    ''' ObjectID matches the row gets Bypass set to the opposite of "checked".
    ''' </summary>
    Private Sub FxCheckedListBox_ItemCheck(sender As Object, e As ItemCheckEventArgs)

        If SelectedClipID = 0 Then Exit Sub

        'Misusing checkbox to bypass fx
        If FxCheckedListBox_SkipCheckHandler = False Then
            FxCheckedListBox_SkipCheckHandler = True
            Dim wChn As Long = 0
            Dim wEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, wChn, True)
            Dim ClipItem As ListViewItem = FxCheckedListBox.Items(e.Index)
            Dim strCLass As StringWithTag_EX1(Of Long) = DirectCast(ClipItem.Tag, StringWithTag_EX1(Of Long))
            Dim VSTID As Long = CLng(strCLass.Tag)

            For t As Integer = 0 To wEvent.FXSettings.FXCount - 1
                Dim FxItem As VSTFx = wEvent.FXSettings.FXList(t)
                If FxItem.ObjectID = VSTID Then
                    FxItem.Bypass = Not CBool(IIf(e.NewValue = CheckState.Checked, True, False))
                End If
            Next
            FxCheckedListBox_SkipCheckHandler = False
        End If
    End Sub
    ''' <summary>
    ''' Only the left button starts tracking. The row, press point and index are stored for a
    ''' possible drag or double-click.
    ''' </summary>
    Private Sub FxCheckedListBox_MouseDown(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim ListView As ListView = FxCheckedListBox
        Dim Item As ListViewItem = ListView.GetItemAt(e.X, e.Y)
        If Item Is Nothing Then Exit Sub

        With FxCheckedListBox_DragDropInfo
            .Item = DirectCast(Item.Tag, StringWithTag_EX1(Of Long))
            .Validating = True
            .X = e.X
            .Y = e.Y
            .PrevPos = ListView.Items.IndexOf(Item)
        End With
    End Sub
    ''' <summary>
    ''' A drag starts only after the pointer moves more than 8 scaled pixels on either axis, so
    ''' clicks and double-clicks do not start one. At 100% scale, pressing at (10,10) and moving to
    ''' (19,10) gives 9 &gt; 8 and the drag becomes valid.
    ''' </summary>
    Private Sub FxCheckedListBox_MouseMove(sender As Object, e As MouseEventArgs)
        Dim DragDropSizeX As Integer = DPI.ScaleX(8)
        Dim DragDropSizeY As Integer = DPI.ScaleY(8)

        If e.Button = MouseButtons.Left Then

            With FxCheckedListBox_DragDropInfo
                'dragdrop is possible (enough range) ?
                If .Validating Then
                    If Math.Abs(e.X - .X) > DragDropSizeX OrElse Math.Abs(e.Y - .Y) > DragDropSizeY Then
                        .Valid = True
                        .Validating = False
                    End If
                End If

                If .Valid AndAlso .Item IsNot Nothing Then

                    Dim data As New DataObject()
                    data.SetData("VSTItemIndex", .Item)
                    ' DoDragDrop returns only when the drag ends; clearing Item afterwards stops
                    ' further moves with the button still down from starting a second drag.
                    FxCheckedListBox.DoDragDrop(data, DragDropEffects.Move)
                    Beep()
                    .Item = Nothing

                End If

            End With
        End If
    End Sub
    ''' <summary>
    ''' Clears all drag state on release. A right click opens the context menu for the row under the
    ''' cursor; with no row there, ItemRClick receives a negative index.
    ''' </summary>
    Private Sub FxCheckedListBox_MouseUp(sender As Object, e As MouseEventArgs)
        FxCheckedListBox_DragDropInfo.Valid = False
        FxCheckedListBox_DragDropInfo.Validating = False
        FxCheckedListBox_DragDropInfo.Item = Nothing

        If e.Button = MouseButtons.Right Then
            Dim Item As ListViewItem = FxCheckedListBox.GetItemAt(e.X, e.Y)
            FxCheckedListBox_ItemRClick(FxCheckedListBox.Items.IndexOf(Item))
        End If

    End Sub

    ''' <summary>
    ''' The row index is kept in the menu's Tag for the menu handlers. With a row, the editor, copy
    ''' and remove items show; without one, only the add submenu shows. Paste is enabled only when
    ''' the clipboard holds a copied clip effect.
    ''' </summary>
    Private Sub FxCheckedListBox_ItemRClick(ItemIndex As Integer)

        ContextMenuClipFXRClick.Tag = ItemIndex

        Dim HasItemSelected As Boolean = False
        If ItemIndex < 0 Then
            'Nothing to do
        Else
            HasItemSelected = True
        End If

        'Setup context fx
        Static IsCreated As Boolean = False
        ' Builds the add submenu once; later right clicks reuse it.
        If IsCreated = False Then
            'Setup context fx
            Manager.CreateVSTMenu2(True, mnuClipFXAdd, AddressOf FXAddMenu_Handler)
            IsCreated = True
        End If

        mnuClipfxShowEditor.Visible = HasItemSelected
        mnuClipfxCopy.Visible = HasItemSelected

        mnuClipfxPaste.Enabled = ProjectClass.Clipboard.ClipFXCopy IsNot Nothing

        mnuClipfxRemove.Visible = HasItemSelected
        mnuClipFXAdd.Visible = Not HasItemSelected


        ContextMenuClipFXRClick.Show(Cursor.Position)
    End Sub

    ''' <summary>
    ''' Asks for confirmation, then clears every effect from every selected clip on every channel,
    ''' all under one undo entry with channel 0. Each clip that has effects gets its own
    ''' ClipFxRemoved state saved before clearing. Channels are locked only while the engine runs
    ''' and only if they have selected events. The undo entry is added only if at least one clip had
    ''' effects.
    ''' </summary>
    Private Sub pvClipFX_RemoveMultiple()

        Dim Answer As Integer = MsgBox("This will remove all effects from all " & vbCrLf & "selected clips" & vbCrLf & "Continue ?",
                       MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton1, "Remove effects")
        If Answer <> vbYes Then Exit Sub

        Dim Undo As New UndoClass("remove clip fx", 0, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)

        Dim IsRunning As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning

        For Each wChn As AudioChannel In ProjectOBJ.AudioChannels
            Dim selEventsIDs As List(Of Long) = wChn.AudioEngineEvents.GetSelectedEventsIDs
            If IsRunning AndAlso selEventsIDs.Count > 0 Then wChn.AudioEngineEvents.LockEventList()
            For Each EventID As Long In selEventsIDs
                Dim wEvent As AudioEngine.WaveEventClass = wChn.AudioEngineEvents.GetEvent(EventID)
                If wEvent.FXSettings.FXCount > 0 Then

                    Dim State As New UndoState.ClipFxRemoved
                    State.EventID = EventID
                    State.SaveState(ProjectOBJ, wChn.ID)
                    Undo.States.Add(State)

                    wEvent.FXSettings.RemoveAllFX(True, False)
                    wEvent.FXSettings.ChangeFXPathOrderFLAG = True
                End If
            Next
            If IsRunning AndAlso selEventsIDs.Count > 0 Then wChn.AudioEngineEvents.UnLockEventList()
        Next

        If Undo.States.Count > 0 Then ProjectOBJ.Undo.AddUndo(Undo)

    End Sub

    Private Sub btnRemoveClipFX_Click(sender As Object, e As EventArgs) Handles btnRemoveClipFX.Click

        ' No single clip but a multiple selection means the button clears all selected clips
        ' instead of the listed rows.
        If SelectedClipID = 0 And ClipsMultipleSelected = True Then
            pvClipFX_RemoveMultiple()
            Exit Sub
        End If

        ' With a single clip, only the rows selected in the list are removed, under one undo state
        ' saved before any removal.
        If FxCheckedListBox.SelectedItems.Count = 0 Then Exit Sub

        Dim wChn As Long = 0
        Dim wEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, wChn, True)
        Dim wChannel As Project.AudioChannel = ProjectOBJ.Channel(wChn)

        'Add undo
        Dim Undo As New UndoClass("remove clip fx", wChn, BriteRel.UndoStateTypeENUM.ClipFX, UndoClass.InternalType.None)
        Dim State As New UndoState.ClipFxRemoved
        State.EventID = SelectedClipID
        State.SaveState(ProjectOBJ, wChn)
        Undo.States.Add(State)
        ProjectOBJ.Undo.AddUndo(Undo)


        Dim IsRunning As Boolean = ProjectOBJ.AudioEngineOBJ.IsRunning
        ' While the engine runs, both the event list and the channel are locked for the whole
        ' removal loop.
        If IsRunning Then
            wChannel.AudioEngineEvents.LockEventList()
            wChannel.AudioEngineChannel.LockChannel()
        End If


        For Each item As ListViewItem In FxCheckedListBox.SelectedItems
            Dim ItemX As StringWithTag_EX1(Of Long) = DirectCast(item.Tag, StringWithTag_EX1(Of Long))
            Dim VSTID As Long = CLng(ItemX.Tag)
            With wEvent.FXSettings
                ' The effect is fetched from the pool before the clip drops it, so it can still be
                ' freed afterwards.
                Dim FxItem As VSTFx = AudioClipFX_Settings.ClipFXPool.VST(VSTID)
                .RemoveVSTbyID(CLng(ItemX.Tag))
                .ChangeFXPathOrderFLAG = True
                FxItem.Free(False)
            End With
        Next

        If IsRunning Then
            wChannel.AudioEngineEvents.UnLockEventList()
            wChannel.AudioEngineChannel.UnlockChannel()
        End If

        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, wChn)

    End Sub
    ''' <summary>
    ''' Reuses the button logic; that logic reads the list's selection and ignores sender.
    ''' </summary>
    Private Sub mnuClipfxRemove_Click(sender As Object, e As EventArgs) Handles mnuClipfxRemove.Click
        btnRemoveClipFX_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Opens the editor of the first selected row only, and throws when no owner form is set,
    ''' unlike the double-click path.
    ''' </summary>
    Private Sub mnuClipfxShowEditor_Click(sender As Object, e As EventArgs) Handles mnuClipfxShowEditor.Click
        If FxCheckedListBox.SelectedItems.Count > 0 Then
            'Show editor
            Dim item As ListViewItem = FxCheckedListBox.SelectedItems(0)
            Dim strCLass As StringWithTag_EX1(Of Long) = DirectCast(item.Tag, StringWithTag_EX1(Of Long))
            Dim VstID As Long = CLng(strCLass.Tag)

            Dim wChn As Long
            Dim wEvent As AudioEngine.WaveEventClass = ProjectOBJ.Util.FindEvent(SelectedClipID, wChn, True)
            Dim FX As VSTFx = AudioClipFX_Settings.ClipFXPool.VST(VstID)
            If RuntimeSettings.VSTOwnerForm Is Nothing Then
                Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            Else
                FX.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
            End If
        End If
    End Sub
#End Region

#End Region


End Class
