Imports GlobalDefinitions
Imports GlobalDefinitions.Util
Imports VSTManager
Imports Project
Imports AudioEngine
Imports CommonForms
Imports BriteRel
Imports TrackEditor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits Form

    Implements iMainForm, iMainFormKC 'Interface iMainForm - with explicit implementation

#Region "NoiseGate"
    Private Sub EQButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'The RadioButton whose Checked state has changed is Sender
        If ProjectOBJ Is Nothing Then Return
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        ' The button's Tag names the EQ preset to load, and its Text is what gets reported.
        LoadEQSetting(wChn, CStr(CType(sender, RadioButton).Tag))
        RaiseEvent PostEQClicked(SelectedChannelID, CType(sender, RadioButton).Text)
    End Sub

    'Interface (explicit) iMainFormKC
    Private Sub SelectNoiseGateSetting(ByVal ChannelID As Long, ByVal RadioButtonName As String) Implements iMainFormKC.SelectNoiseGateSetting
        'find radiobutton whose Name matches 'RadioButtonName' (case insensitive)
        ' if Selected Channel is 'ChannelID' check radiobutton
        'else just load the preset on the corresponding channel without checking the radiobutton
        Dim rdb As RadioButton
        For Each ctrl In GroupBox1.Controls
            If TypeOf ctrl Is RadioButton Then
                rdb = CType(ctrl, RadioButton)
                If StrComp(rdb.Name, RadioButtonName, CompareMethod.Text) = 0 Then Exit For
            End If
            ' rdb is cleared at the end of every pass that did not exit, so after the loop it
            ' holds only the button whose Name matched.
            rdb = Nothing
        Next

        ' Only the selected channel's buttons show its state. Other channels get the preset loaded
        ' without any change to the buttons.
        If ChannelID = SelectedChannelID Then
            rdb.Checked = True
        Else
            LoadNoiseGatePreset(ProjectOBJ.AudioChannel(ChannelID), CStr(rdb.Tag))
        End If
    End Sub
    ''' <summary>
    ''' This returns the Text of the first checked button, or Nothing when none is checked.
    ''' </summary>
    Private Function GetNoiseGateSelectedSetting() As String Implements iMainFormKC.GetNoiseGateSelectedSetting
        'Returns the RadioButton.Text of the noise gate preset corresponding to the GroupBox
        ' or nothing if no button is checked

        For Each ctrl In GroupBox1.Controls
            If TypeOf ctrl Is RadioButton Then
                Dim rdb = CType(ctrl, RadioButton)
                If rdb.Checked Then 'we found it
                    Return rdb.Text

                End If
            End If
        Next
        Return Nothing 'nothing found.
    End Function
    Private Function GetEQSelectedSetting() As String Implements iMainFormKC.GetEQSelectedSetting
        'Returns the RadioButton.Text of the EQ preset corresponding to the panel
        ' or nothing if no button is checked

        For Each ctrl In PanelEQButtons.Controls
            If TypeOf ctrl Is RadioButton Then
                Dim rdb = CType(ctrl, RadioButton)
                If rdb.Checked Then 'we found it
                    Return rdb.Text

                End If
            End If
        Next
        Return Nothing 'nothing found.
    End Function
    Private Sub NoiseGateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If ProjectOBJ Is Nothing Then Return

        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        ' The Tag is the preset file name. An empty Tag removes the noise gate instead of loading
        ' one.
        Dim PresetName = CStr(CType(sender, RadioButton).Tag)
        LoadNoiseGatePreset(wChn, PresetName)
        RaiseEvent NoiseGateClicked(SelectedChannelID, CType(sender, RadioButton).Text)
    End Sub
    Private Sub LoadNoiseGatePreset(ByVal wChn As AudioChannel, ByVal PresetName As String)
        'PresetName in this scenery is FileName
        If TypeOf wChn Is AudioChannel Then
            'delete existing noise gate and load new if necessary
            Dim wChn_id = wChn.ID

            'Make undo
            Dim wUndo = New UndoClass("Change Noise gate settings", wChn_id, UndoState.UndoStateTypeENUM.Chn_VSTChangedAll, UndoClass.InternalType.Variant)
            ' The state is saved before the preset is applied, so undo restores the previous
            ' effect list. It is pushed even when the preset is empty or loading fails.
            Dim wUndoState = New UndoState.FxListPlusVSTData
            wUndoState.ChannelID = wChn_id
            wUndoState.UndoFolder = ProjectOBJ.Paths.UndoPath
            wUndoState.UndoType = UndoState.UndoStateTypeENUM.Chn_VSTChangedAll
            wUndoState.SaveState(ProjectOBJ, wChn_id)
            wUndo.States.Add(wUndoState)
            ProjectOBJ.Undo.AddUndo(wUndo)

            'Load the preset
            If PresetName = "" Then
                'remove any existing noise gate
                wChn.Util_RemoveVSTofType("gf:Noise Gate")
            Else
                Dim isCustomEffect As Boolean = False
                ' ":custom:" marks a custom effect for EAM_LoadSingleEffect, but it is still
                ' appended to the path as the file name.
                If PresetName = ":custom:" Then
                    isCustomEffect = True
                End If
                Dim fullPresetPAth = Util.GetAbsolutePath(GlobalSettings.EAM_QuickEffectPresetsPATH, False)
                ' The preset file is looked up in the "g.f. Noise Gate" subfolder of the quick
                ' effect presets path.
                fullPresetPAth &= "\g.f. Noise Gate\" & PresetName

                If Not EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, wChn_id, "gf\Noise Gate", fullPresetPAth, isCustomEffect, Me, VSTFx.VST_FX_Type.Undefined) Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")

                End If

            End If

        End If
    End Sub

    Private Sub ProjectChannelEvents_ChannelVSTListChanged(ByVal ChannelID As Long) Handles ProjectChannelEvents.ChannelVSTListChanged
        'Update radio buttons if necessary
        If ChannelID = SelectedChannelID Then
            ' The radio buttons show only the selected channel, so changes on other channels are
            ' ignored.
            UpdateChannelTab(ChannelID)
        End If
    End Sub
#End Region


#Region "BottomPanel show/hide"


    Private Sub picBottomPanelVisibleBTN_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBottomPanelVisibleBTN.MouseDown
        picBottomPanelVisibleBTN.BackColor = Color.White

    End Sub

    Private Sub picBottomPanelVisibleBTN_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBottomPanelVisibleBTN.MouseEnter
        picBottomPanelVisibleBTN.BackColor = Color.CornflowerBlue
        picBottomPanelVisibleBTN.Tag = "drawborder"
        picBottomPanelVisibleBTN.Invalidate()
    End Sub

    Private Sub picBottomPanelVisibleBTN_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picBottomPanelVisibleBTN.MouseLeave
        picBottomPanelVisibleBTN.BackColor = SystemColors.ButtonFace
        picBottomPanelVisibleBTN.Tag = ""
        picBottomPanelVisibleBTN.Invalidate()
    End Sub

    Private Sub picBottomPanelVisibleBTN_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBottomPanelVisibleBTN.MouseUp
        picBottomPanelVisibleBTN.BackColor = Color.CornflowerBlue

        Dim InButton As Boolean
        Dim tmprec As New Rectangle(0, 0, picBottomPanelVisibleBTN.Width, picBottomPanelVisibleBTN.Height)
        ' MouseUp reaches this control even when the button is released outside it. The click
        ' counts only if the release point, in client coordinates, is inside.
        InButton = tmprec.Contains(e.X, e.Y)
        If InButton Then btnBottonPanelVisible_CLICK()
    End Sub

    Private Sub picBottomPanelVisibleBTN_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picBottomPanelVisibleBTN.Paint
        Dim tmpRec As Rectangle = picBottomPanelVisibleBTN.ClientRectangle
        ' DrawRectangle covers width+1 by height+1 pixels. Shrinking by one keeps the right and
        ' bottom edges visible.
        tmpRec.Width -= 1
        tmpRec.Height -= 1

        ' Tag is set to "drawborder" by MouseEnter and cleared by MouseLeave, choosing the
        ' highlight border.
        If picBottomPanelVisibleBTN.Tag = "drawborder" Then
            e.Graphics.DrawRectangle(Pens.DodgerBlue, tmpRec)
        Else
            e.Graphics.DrawRectangle(Pens.Gray, tmpRec)
        End If

        e.Graphics.ResetTransform()

        Dim l As String


        If Panel1IsHidden Then
            ' The icon sits inside the 1-pixel border, and the caption starts at x=20, to the
            ' right of the 16-pixel icon.
            e.Graphics.DrawImage(My.Resources.bottompanel_Show, 1, 1, 16, 15)
            l = "Show panel"
        Else
            e.Graphics.DrawImage(My.Resources.bottompanel_Hide, 1, 1, 16, 15)
            l = "Hide panel"
        End If

        With e.Graphics
            .DrawString(l, Me.Font, Brushes.Black, 20.0F, 2.0F)
        End With


    End Sub

    Private Sub btnBottonPanelVisible_CLICK()
        If Panel1IsHidden Then
            ' Panel1.Tag holds the unscaled full height, and it is scaled for the current DPI. The
            ' collapsed height is the button height plus 4 scaled pixels.
            Panel1.Height = BriteRel.DPI.ScaleY(CInt(Panel1.Tag)) 'reset
            ProjectOBJ.Settings.ShowBottomPanel = True
        Else
            Panel1.Height = picBottomPanelVisibleBTN.Height + BriteRel.DPI.ScaleY(4)
            ProjectOBJ.Settings.ShowBottomPanel = False
        End If

    End Sub

    Private Property Panel1IsHidden() As Boolean
        Get
            ' The panel counts as hidden whenever its height is below the scaled threshold,
            ' whoever set that height.
            Return Panel1.Height < BriteRel.DPI.ScaleY(Panel1_HidenHeightCheck)
        End Get
        Set(ByVal value As Boolean)
            If value = False Then
                Panel1.Height = BriteRel.DPI.ScaleY(CInt(Panel1.Tag)) 'reset
                ProjectOBJ.Settings.ShowBottomPanel = True
            Else
                Panel1.Height = picBottomPanelVisibleBTN.Height + BriteRel.DPI.ScaleY(4)
                ProjectOBJ.Settings.ShowBottomPanel = False
            End If
            ' Unlike btnBottonPanelVisible_CLICK, the setter repaints the button so its icon and
            ' caption follow the new state.
            picBottomPanelVisibleBTN.Invalidate()
        End Set
    End Property

#End Region

#Region "Clip panel"
    Private Sub InitClipFreqPanel()
        'Associate each label to the corresponding scrollbar
        'add handlers for Scroll events
        Dim ctrl As Control
        ' The arrays hold indexes 0 to 5, addressed by the last character of each control's tag.
        ' That character must therefore be a digit from 0 to 5, and only bands 1 to 5 are paired
        ' below.
        Dim vscrollbars(5) As VScrollBar
        Dim gainlabels(5) As Label

        For Each ctrl In PanelClipEQ.Controls
            If ctrl.Tag IsNot Nothing AndAlso TypeOf ctrl.Tag Is String Then
                Dim tagstr = CStr(ctrl.Tag)
                Dim vs As VScrollBar
                If Microsoft.VisualBasic.Left(tagstr, 1) = "v" Then
                    'We found one vscrollbar
                    vs = CType(ctrl, VScrollBar)
                    ' 120 is the 0 dB position under the formula in VScrollEQBand_Scroll.
                    vs.Value = 120
                    vscrollbars(CInt(Microsoft.VisualBasic.Right(tagstr, 1))) = vs

                    AddHandler vs.Scroll, AddressOf VScrollEQBand_Scroll
                ElseIf Microsoft.VisualBasic.Left(tagstr, 1) = "f" Then
                    'Frequency label
                    Dim bandNo = CInt(Microsoft.VisualBasic.Right(tagstr, 1))
                    Dim freqstr = Util2.GetFreqCaption(AudioClipFX_Settings.BandFreq(bandNo))
                    CType(ctrl, Label).Text = freqstr
                ElseIf Microsoft.VisualBasic.Left(tagstr, 1) = "g" Then
                    'Gain label
                    gainlabels(CInt(Microsoft.VisualBasic.Right(tagstr, 1))) = CType(ctrl, Label)

                End If
            End If
        Next
        'Associate VScrollbar with corresponding dBlabel
        For idx = 1 To 5
            ' The gain label is kept in the scrollbar's Tag so that the Scroll handler can find
            ' it. A band with no gain label gets Nothing.
            If vscrollbars(idx) IsNot Nothing Then vscrollbars(idx).Tag = gainlabels(idx)
        Next
    End Sub




    Private Sub VScrollEQBand_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        Dim v As VScrollBar = DirectCast(sender, VScrollBar)
        ' The scrollbar runs 10 steps per dB and is inverted so the top means boost. For example,
        ' 0 gives +12, 120 gives 0 and 240 gives -12; 95 gives (9.5 - 12) * -1 = 2.5, shown as
        ' "02.5dB".
        Dim vdb = (v.Value / 10 - 12) * -1
        CType(v.Tag, Label).Text = Format(vdb, "00.0") & "dB"
    End Sub


    Private Function UpdateClipTab() As Boolean
        Dim multipleAudioClipsSelected As Boolean

        ' This returns Nothing both for no selection and for several, and the ByRef flag tells the
        ' two apart.
        Dim SelAudioClip = ProjectOBJ.Util.GetSingleSelectedAudioClip(multipleAudioClipsSelected)
        ClipsMultipleSelected = False
        ClipPanelGain_DoUndo = True
        ClipPanel_UpdateCalled = True
        '#Clip tab
        'frame 1


        If SelAudioClip Is Nothing Then
            'selected more than one or none
            If multipleAudioClipsSelected Then
                lblSelectedClip.Text = "Multiple selected"
                ClipsMultipleSelected = True
            Else
                lblSelectedClip.Text = "None"
            End If
            SelectedClipID = 0
            btnClipAddFX.Enabled = False
            FXListHandler = Nothing

            UpdateClipFXList(Nothing)
            UpdateClipGain()
            UpdateClipMuteCheckbox()
            UpdateClipFadeValues()

        Else
            'We have only a clip selected
            SelectedClipID = SelAudioClip.ID
            lblSelectedClip.Text = SelAudioClip.Title

            btnClipAddFX.Enabled = True
            ' Reassigning the WithEvents field detaches events from the previous clip's handler
            ' before the new clip is hooked.
            FXListHandler = Nothing
            FXListHandler = New FXList_HandlerClass(SelAudioClip)

            UpdateClipFXList(SelAudioClip)
            UpdateClipGain()
            UpdateClipMuteCheckbox()
            UpdateClipFadeValues()

        End If
        Return True
    End Function
    Private Sub UpdateClipFXList(ByVal wEvent As WaveEventClass)
        'Fills the clips listview with each effect on the clip plus bypass state

        Dim ChannelID As Long

        Dim FxCheckedListBox As ListViewEX = Me.FxCheckedListBox

        FxCheckedListBox.Items.Clear()

        If wEvent Is Nothing Then Exit Sub
        ' FindEvent fills ChannelID by reference, and it is stored in each item.
        ProjectOBJ.Util.FindEvent(wEvent.ID, ChannelID, True)


        ' Setting Checked on a new item raises ItemCheck. The flag stops that handler from writing
        ' each effect's Bypass back while the list is being filled.
        FxCheckedListBox_SkipCheckHandler = True
        For cnt As Integer = 0 To wEvent.FXSettings.FXCount - 1
            Dim wVstFX = wEvent.FXSettings.FXList(cnt)

            ' The item tag holds the ObjectID as a string. VstBypassChanged compares it as a
            ' string, and ItemCheck parses it back with CLng.
            Dim objStr As New StringWithTag_EX1(Of Long)(wVstFX.DisplayName, CStr(wVstFX.ObjectID), ChannelID)   'tag is ObjectID
            Dim newitem = FxCheckedListBox.Items.Add(objStr.Text)
            newitem.Checked = Not wVstFX.Bypass
            newitem.Tag = objStr
        Next
        FxCheckedListBox_SkipCheckHandler = False
        FxCheckedListBox = Nothing
    End Sub


    Private Sub btnClipAddFX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The VST menu is built on the first click only, and later clicks reuse it.
        Static ctxMnuVST_BuildTime As Boolean = False

        If ctxMnuVST_BuildTime = False Then
            Manager.CreateVSTMenu2(True, mnuClipFXNew, New EventHandler(AddressOf FXAddMenu_Handler))
            ctxMnuVST_BuildTime = True
        End If
        ' The menu opens at 80% of the button's width and height, near its lower right corner.
        ContextMnuAddClipFX.Show(CType(sender, Control), New Point(CInt(btnClipAddFX.Width * 0.8), CInt(btnClipAddFX.Height * 0.8)))
    End Sub

    Private Sub FXListHandler_VstBypassChanged(ByVal Sender As VSTFx) Handles FXListHandler.VstBypassChanged
        Dim objID As String = CStr(Sender.ObjectID)

        With FxCheckedListBox

            For idx = 0 To .Items.Count - 1
                Dim wItem = .Items(idx)
                Dim wObj As StringWithTag_EX1(Of Long) = CType(wItem.Tag, StringWithTag_EX1(Of Long))
                ' The skip flag keeps ItemCheck from writing this programmatic change back to the
                ' effect.
                If wObj.Tag = objID Then
                    FxCheckedListBox_SkipCheckHandler = True
                    .Items(idx).Checked = Not Sender.Bypass
                    FxCheckedListBox_SkipCheckHandler = False
                End If
            Next

        End With
    End Sub

    Private Sub FXAddMenu_Handler(ByVal sender As Object, ByVal e As EventArgs)
        If SelectedClipID = 0 Then Exit Sub

        'add VST to selected audioclip (only)

        Dim objPath As String = CStr(CType(sender, ToolStripDropDownItem).Tag)
        Dim ChannelID As Long
        Dim wEvent = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, ChannelID, True), WaveEventClass)

        Dim wChannel = CType(ProjectOBJ.Channel(ChannelID), AudioChannel)

        'Make undo
        Dim wUndo = New UndoClass("add clip fx", ChannelID, UndoState.UndoStateTypeENUM.ClipFxAdd, UndoClass.InternalType.Variant)
        Dim wUndoState = New UndoState.ClipFxAdded
        wUndoState.EventID = SelectedClipID
        wUndoState.SaveState(ProjectOBJ, ChannelID)
        wUndo.States.Add(wUndoState)
        ProjectOBJ.Undo.AddUndo(wUndo)


        'add effect in clip
        Dim wasOn = ProjectOBJ.AudioEngineOBJ.IsRunning
        ' While the engine runs, the channel's event list is locked during the change. It is
        ' unlocked after both the success and the error branch.
        If wasOn Then wChannel.AudioEngineEvents.LockEventList()
        Dim wVSTFx = Manager.GetVSTObj(objPath, AE.SampleRate, ProjectOBJ.AudioEngineOBJ.MidiClock)
        If VSTUtil.LoadVstEX(wVSTFx, objPath, ProjectOBJ.GetHashCode) Then
            'NOTE: ADD the vstEffect to the event FXcollection
            wEvent.FXSettings.AddVST(wVSTFx)

            ' The work mode is set after the effect joins the clip's FX list and before Init.
            wVSTFx.workMode = VSTFx.workMode_Enum.HostBypassesProcess
            wVSTFx.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)

            If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            wVSTFx.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
            wEvent.FXSettings.ChangeFXPathOrderFLAG = True

            ' The handler is rebuilt on the event so that it covers the newly added effect.
            ' Reassigning the WithEvents field detaches the old one.
            FXListHandler = Nothing
            FXListHandler = New FXList_HandlerClass(wEvent)


            ProjectOBJ.RaiseEvent_UpdateEventsView(Me, ChannelID)
        Else
            MsgBox("Error loading effect", MsgBoxStyle.Exclamation, "Add effect")
        End If

        If wasOn Then wChannel.AudioEngineEvents.UnLockEventList()
    End Sub
    Private Sub FxCheckedListBox_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' DoubleClick carries no coordinates, so the point stored by the last MouseDown decides
        ' which item is opened.
        Dim Item = FxCheckedListBox.GetItemAt(FxCheckedListBox_DragDropInfo.X, FxCheckedListBox_DragDropInfo.Y)
        If Item Is Nothing Then Exit Sub

        Try

            Dim ChannelID As Long
            Dim wItem As StringWithTag_EX1(Of Long) = CType(Item.Tag, StringWithTag_EX1(Of Long))
            Dim wEvent = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, ChannelID, True), WaveEventClass)


            ' The editor is found in the clip FX pool by the ObjectID kept in the item tag. Any
            ' exception here is swallowed, so a failed lookup does nothing.
            Dim vstfx = AudioClipFX_Settings.ClipFXPool.VST(CType(wItem.Tag, Long))

            If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            vstfx.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub FxCheckedListBox_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim LV = CType(sender, ListView)

        Dim wItem As StringWithTag_EX1(Of Long)

        'Get dragged data
        Try
            ' A payload under this format that is not of the expected type makes the cast fail,
            ' and the drop is refused with a beep.
            wItem = DirectCast(e.Data.GetData("VSTItemIndex"), StringWithTag_EX1(Of Long))

        Catch ex As Exception
            Beep()
            Exit Sub
        End Try

        'Find out in which position was it dropped
        Dim dropLoc As Point = LV.PointToClient(New Point(e.X, e.Y))


        If SelectedClipID = 0 Then Exit Sub


        Dim ChannelID As Long
        Dim wEvent = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, ChannelID, True), WaveEventClass)


        'Make undo
        Dim wUndo = New UndoClass("change clip fx order", ChannelID, UndoState.UndoStateTypeENUM.ClipFxAdd, UndoClass.InternalType.Variant)
        Dim wUndoState = New UndoState.ClipFxShallowCopy
        wUndoState.EventID = SelectedClipID
        wUndoState.SaveState(ProjectOBJ, ChannelID)


        ' move effect


        Dim wDestItem As ListViewItem = LV.GetItemAt(BriteRel.DPI.ScaleX(26), dropLoc.Y)
        Dim wDestIndex As Integer = -1
        If wDestItem IsNot Nothing Then
            wDestIndex = LV.Items.IndexOf(wDestItem)
        End If

        ' The source index comes from the MouseDown position, not from the dragged data.
        Dim res = ProjectOBJ.Edit.Events.ClipFXMoveItem(wEvent, FxCheckedListBox_DragDropInfo.PrevPos, wDestIndex)

        ' The undo state was saved before the move, but it is pushed only when the move succeeded.
        If res = True Then
            UpdateClipFXList(wEvent)

            wUndo.States.Add(wUndoState)
            ProjectOBJ.Undo.AddUndo(wUndo)
        End If

    End Sub
    Private Sub FxCheckedListBox_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Until the pointer has moved past the drag threshold, Effect stays None and no drop is
        ' accepted.
        If FxCheckedListBox_DragDropInfo.Valid = False Then
            Return
        End If

        e.Effect = DragDropEffects.Move

        Dim LV = CType(sender, ListView)
        Dim ptClient = LV.PointToClient(New Point(e.X, e.Y))

    End Sub
    Private Sub FxCheckedListBox_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
        If SelectedClipID = 0 Then Exit Sub

        ' The flag also blocks re-entry while Bypass is being written.
        If FxCheckedListBox_SkipCheckHandler = False Then
            FxCheckedListBox_SkipCheckHandler = True
            Dim wEvent = CType(ProjectOBJ.Util.FindEvent(SelectedClipID, 0, True), WaveEventClass)
            Dim wListViewItem = FxCheckedListBox.Items(e.Index)
            Dim objectID = CLng(CType(wListViewItem.Tag, StringWithTag).Tag)
            For idx = 0 To wEvent.FXSettings.FXCount - 1
                Dim wVstFX = wEvent.FXSettings.FXList(idx)
                If wVstFX.ObjectID = objectID Then
                    ' NewValue is the pending state. Checked means the effect is active, so Bypass
                    ' is its inverse.
                    wVstFX.Bypass = Not CBool(IIf(e.NewValue = CheckState.Checked, True, False))
                End If
            Next
            FxCheckedListBox_SkipCheckHandler = False
        End If
    End Sub
    Private Sub FxCheckedListBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim FxCheckedListBox As ListView = Me.FxCheckedListBox

        Dim Item = FxCheckedListBox.GetItemAt(e.X, e.Y)
        If Item Is Nothing Then Exit Sub


        With FxCheckedListBox_DragDropInfo
            .Item = CType(Item.Tag, StringWithTag_EX1(Of Long))

            ' A press only arms the drag. The drag starts once the pointer moves more than 8
            ' DPI-scaled pixels on either axis.
            .Validating = True 'we check for movement
            .X = e.X
            .Y = e.Y

            .PrevPos = FxCheckedListBox.Items.IndexOf(Item)  'save item index
        End With
    End Sub
    Private Sub FxCheckedListBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim DRAGMOVE As Integer = BriteRel.DPI.ScaleX(8)
        Dim DRAGMOVEY As Integer = BriteRel.DPI.ScaleY(8)

        If e.Button = MouseButtons.Left Then
            With FxCheckedListBox_DragDropInfo
                If .Validating Then
                    If Math.Abs(e.X - .X) > DRAGMOVE OrElse Math.Abs(e.Y - .Y) > DRAGMOVEY Then
                        .Valid = True
                        .Validating = False
                    End If
                End If
                If .Valid AndAlso .Item IsNot Nothing Then
                    Dim dragdat As New DataObject
                    dragdat.SetData("VSTItemIndex", .Item)
                    ' DoDragDrop returns only when the drag ends, and clearing Item afterwards
                    ' stops the same press from starting a second drag.
                    FxCheckedListBox.DoDragDrop(dragdat, DragDropEffects.Move)
                    Beep()
                    .Item = Nothing
                End If
            End With
        End If

    End Sub
    Private Sub FxCheckedListBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Any release ends the pending or active drag state.
        FxCheckedListBox_DragDropInfo.Valid = False
        FxCheckedListBox_DragDropInfo.Validating = False
        FxCheckedListBox_DragDropInfo.Item = Nothing

        If e.Button = Windows.Forms.MouseButtons.Right Then
            'user clicked right button over list, get item under mouse and show menu
            Dim Item = FxCheckedListBox.GetItemAt(e.X, e.Y)
            ' Over empty space Item is Nothing, and IndexOf returns -1.
            Call FxCheckedListBox_ItemRClick(FxCheckedListBox.Items.IndexOf(Item))

        End If

    End Sub


#End Region

End Class
