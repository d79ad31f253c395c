' Drives a keyboard-oriented controller for one audio project. It mirrors the selected input
' channel's title, volume, pan, mute/solo, voice removal and effects template in its buttons, and
' turns key presses into channel selection, volume and pan steps, section jumps and button clicks.
' Project and MainFormOBJ must be set before the form is shown, because Shown, the menus and the
' undo/save handlers read wProject and MainFormCalls. On Shown the effects tree and the preset
' menus are filled, existing input channels are registered, and the first input channel is
' selected; SelectChannel then refreshes every control through UpdateChannelView. Spoken feedback
' goes through Notify, gated by the audio notifications check box, whose state is kept in
' KCSettings.
Imports GlobalDefinitions
Imports System.ComponentModel

Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Flags kept outside the form; of these, only AudioNotifications is read or written in this
    ''' file, through the check box on Shown, CheckedChanged and FormClosing.
    ''' </summary>
    Public Class KCSettingsClass
        Public ShowVolumeDialog As Boolean = True
        Public ShowPanDialog As Boolean = True
        Public AudioNotifications As Boolean = True
    End Class

    Public Property MainFormOBJ() As frmMain
        Get
            Return MainForm
        End Get
        Set(ByVal value As frmMain)
            ' MainFormCalls is only overwritten with a real form, so assigning Nothing clears
            ' MainForm but leaves MainFormCalls pointing at the previous form.
            MainForm = value
            If value Is Nothing = False Then
                MainFormCalls = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Project instance
    ''' </summary>
    Public Property Project() As Project.ProjectClass
        Get
            Return wProject
        End Get
        Set(ByVal value As Project.ProjectClass)
            wProject = value
            ' The events source is cleared first so that assigning Nothing leaves no stale handler
            ' from an earlier project; with a project, the cursor and channel events source are
            ' both taken from it.
            ProjectChannelEvents = Nothing
            If value Is Nothing = False Then
                PlaybackCursor = wProject.Cursor
                ProjectChannelEvents = wProject.ChannelEventsHandler
            End If
        End Set
    End Property

    Private Sub frmKeyboardController_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' CheckedChanged already stores the same value, so this repeats it for the closing state.
        KCSettings.AudioNotifications = chkAudioNotifications.Checked
    End Sub



    Private Sub frmKeyboardController_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' The check box is restored before anything can call Notify, so the announcement from
        ' SelectFirstChannel follows the saved setting.
        chkAudioNotifications.Checked = KCSettings.AudioNotifications


        FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView, "")

        ' Existing channels are registered before a channel is selected, so the selected channel
        ' already has its handlers when the view is drawn.
        AddHandlersForExistingChannels()

        ' Fill noise gate and E.Q. menus
        FillNoiseGateMenu()
        FillEQMenu()

        SelectFirstChannel()
    End Sub

    ''' <summary>
    ''' Asks the main form for the E.Q. presets, sorts them, and appends one item per preset to
    ''' mnuEQ, skipping "Custom" and showing "None" in italics; each item's Tag carries the preset's
    ''' tag for mnuEQ_Click.
    ''' </summary>
    Private Sub FillEQMenu()
        Dim lst As List(Of KC_Classes.TextAndTag_Class)
        MainFormCalls.GetEQOptions(lst)
        lst.Sort()

        For Each a As KC_Classes.TextAndTag_Class In lst
            Dim skip As Boolean = False
            If a.Text = "Custom" Then skip = True
            If skip = False Then
                Dim mnu As ToolStripMenuItem = mnuEQ.Items.Add(a.Text)
                If a.Text = "None" Then
                    mnu.Font = New Drawing.Font(mnu.Font, FontStyle.Italic)
                End If
                mnu.Tag = a.Tag
                AddHandler mnu.Click, AddressOf mnuEQ_Click
            End If
        Next


    End Sub

    ''' <summary>
    ''' Same construction as FillEQMenu, for the noise gate presets and mnuNoiseGate_Click.
    ''' </summary>
    Private Sub FillNoiseGateMenu()
        Dim lst As List(Of KC_Classes.TextAndTag_Class)
        MainFormCalls.GetNoiseGateOptions(lst)
        lst.Sort()
        Dim mnu As ToolStripMenuItem

        For Each a As KC_Classes.TextAndTag_Class In lst
            Dim skip As Boolean = False
            If a.Text = "Custom" Then skip = True
            If skip = False Then
                mnu = mnuNoiseGate.Items.Add(a.Text)
                If a.Text = "None" Then
                    mnu.Font = New Drawing.Font(mnu.Font, FontStyle.Italic)
                End If
                mnu.Tag = a.Tag
                AddHandler mnu.Click, AddressOf mnuNoiseGate_Click
            End If
        Next

    End Sub

    Private Sub AddHandlersForExistingChannels()
        ' Replays the channel-added handler for each Input channel already in the project, giving
        ' them the same handling as channels added later.
        For Each ch As Project.AudioChannel In wProject.AudioChannels
            If ch.Type = Global.Project.AudioChannel.AudioChannelType.Input Then
                ProjectChannelEvents_ChannelAdded(ch.ID)
            End If

        Next
    End Sub


    ''' <summary>
    ''' Walks ChannelsOrder, the project's display order, and selects the first entry that is an
    ''' audio channel of Input type; entries of other channel kinds are skipped.
    ''' </summary>
    Private Sub SelectFirstChannel()
        '-- Search music channels.
        If Me.Project.ChannelsOrder.Count > 0 Then
            For i As Integer = 0 To wProject.ChannelsOrder.Count - 1
                Dim Chn As Project.AudioChannel
                Dim ID As Long = wProject.ChannelsOrder(i)
                If TypeOf (wProject.Channel(ID)) Is Project.AudioChannel Then
                    Chn = wProject.AudioChannel(ID)
                    If Chn.Type = Global.Project.AudioChannel.AudioChannelType.Input Then
                        SelectChannel(Chn)
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Not found
        SelectedChannelID = 0
        ' When no input channel exists, SelectChannel is bypassed: there is no announcement, and
        ' passing Nothing makes each update helper disable or blank its control.
        UpdateChannelView(Nothing)
    End Sub

    Private Sub UpdateChannelView(ByVal Chn As Project.AudioChannel)
        UpdateBtn_Channel(Chn)
        UpdateBtn_Volume(Chn)
        UpdateBtn_Pan(Chn)

        UpdateBtn_RecAddMusic(Chn)
        Update_BtnsMuteSolo(Chn)

        Update_VoiceRemovalBar(Chn)
        Update_SelectedEffectTemplate(Chn)
    End Sub

    Private Sub Update_VoiceRemovalBar(ByVal Chn As Project.AudioChannel)
        ' Only music channels use the bar; for other channels it is disabled and keeps its last
        ' value.
        If (Chn Is Nothing) = False AndAlso Chn.IsMusicChannel Then
            Me.TrkBarVoiceRemoval.Enabled = True
            ' The channel stores voice removal as a fraction, so 0.35 shows as 35 on the bar.
            Me.TrkBarVoiceRemoval.Value = Chn.VoiceRemoval * 100
        Else
            Me.TrkBarVoiceRemoval.Enabled = False
        End If
    End Sub

    Private Sub Update_BtnsMuteSolo(ByVal Chn As Project.AudioChannel)
        Dim muteOn As Boolean
        ' Each button is enabled only when a channel exists, and its on state is read from that
        ' channel; with no channel both count as off.
        If AutoEnableChannelCtrl(btnMute, Chn) = False Then muteOn = False Else muteOn = Chn.Mute
        Dim soloOn As Boolean
        If AutoEnableChannelCtrl(btnSolo, Chn) = False Then soloOn = False Else soloOn = Chn.Solo
        '-- Mute

        Dim CountS As String = ""
        Dim ActiveS As String = ""

        ' A "+" marks that more channels than one are muted. Example: count 3 with the selected
        ' channel muted gives "Mute (Active+)" on yellow; count 2 with it unmuted gives "Mute +";
        ' count 1 unmuted gives "Mute " on a transparent background.
        If wProject.Util.MutedChannelsCount(False) > 1 Then
            CountS = "+"
        End If

        If muteOn Then
            ActiveS = "(Active" & CountS & ")"
            btnMute.BackColor = Color.Yellow
        Else
            ActiveS = CountS
            btnMute.BackColor = Color.Transparent
        End If

        btnMute.Text = "Mute " & ActiveS


        ' Same for solo
        CountS = ""
        ActiveS = ""

        If wProject.Util.SoloedChannelsCount(False) > 1 Then
            CountS = "+"
        End If

        If soloOn Then
            ActiveS = "(Active" & CountS & ")"
            btnSolo.BackColor = Color.LightGreen
        Else
            ActiveS = CountS
            btnSolo.BackColor = Color.Transparent
        End If

        btnSolo.Text = "Solo " & ActiveS


    End Sub

    Private Sub UpdateBtn_Channel(ByVal Chn As Project.AudioChannel)
        ' No AutoEnableChannelCtrl here, so the channel button stays usable when no channel is
        ' selected and one can still be picked.
        If Chn Is Nothing Then
            btnChannel.Text = "-"
        Else
            btnChannel.Text = Chn.Title
        End If

    End Sub

    Private Sub UpdateBtn_Volume(ByVal Chn As Project.AudioChannel)
        If AutoEnableChannelCtrl(btnVolume, Chn) = False Then Exit Sub
        ' "#0.0" keeps one decimal and at least one integer digit: -12 shows as "Volume: -12.0
        ' dB", 0.5 as "Volume: 0.5 dB".
        Dim s As String = Format(Chn.Volume, "#0.0") & " dB"
        btnVolume.Text = "Volume: " & s
    End Sub

    Private Sub UpdateBtn_RecAddMusic(ByVal Chn As Project.AudioChannel)
        '--  Add music or recording MIC
        If AutoEnableChannelCtrl(btnRec, Chn) = False Then Exit Sub
        ' Music channels show the add-music button; other channels show the pink record button in
        ' the same spot, which Load assigns to both.
        If Chn.IsMusicChannel Then
            btnAddMusic.Visible = True
            btnRec.Visible = False
            btnRec.BackColor = Color.Transparent
        Else
            btnAddMusic.Visible = False
            btnRec.Visible = True
            btnRec.BackColor = Color.LightPink
        End If


    End Sub

    Private Sub UpdateBtn_Pan(ByVal Chn As Project.AudioChannel)
        If AutoEnableChannelCtrl(btnPan, Chn) = False Then Exit Sub

        ' Pan is stored from -1 to 1 and shown as a clamped percentage: a pan of -0.25 becomes -25
        ' and the caption "Pan: 25 % Left".
        Dim ValIntMs As Integer = Util.FixBound(Chn.Pan * 100, -100, 100)
        Dim cap As String = util_GetPanningCaption(ValIntMs)

        btnPan.Text = "Pan: " & cap
    End Sub

    ''' <summary>
    ''' 0 gives "Center"; a negative value gives its magnitude with "% Left", e.g. -40 → "40 %
    ''' Left"; a positive value gives "% Right". It takes a Double, so ChangeChannelPan can pass its
    ''' scaled value without first rounding it.
    ''' </summary>
    Private Function util_GetPanningCaption(ByVal Value As Double) As String
        Dim cap As String
        If Value = 0 Then
            cap = "Center"
        ElseIf Value < 0 Then
            cap = Math.Abs(Value) & " % Left"
        Else
            cap = Value & " % Right"
        End If
        Return cap
    End Function

    Private Sub UpdateBtn_Mute(ByVal Chn As Project.AudioChannel)
        If AutoEnableChannelCtrl(btnVolume, Chn) = False Then Exit Sub
        If Chn.Mute = True Then
            btnMute.Text = "Mute*"
        Else
            btnMute.Text = "Mute*"
        End If
    End Sub


    ''' <summary>
    ''' Returns whether a channel exists and enables or disables Ctrl to match, so callers can exit
    ''' before they touch Chn.
    ''' </summary>
    Private Function AutoEnableChannelCtrl(ByVal Ctrl As Control, ByVal Chn As Project.AudioChannel) As Boolean
        If Chn Is Nothing Then
            Ctrl.Enabled = False
            Return False
        Else
            Ctrl.Enabled = True
            Return True
        End If
    End Function

    Private Sub btnChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChannel.Click
        ' The menu is rebuilt on every click so it lists the channels as they are now. It then
        ' opens relative to the button, at 80% of the button's width and height.
        UpdateChannelSelectionMenu()
        mnuParentChannelSelect.Show(sender, New Point(btnChannel.Width * 0.8, btnChannel.Height * 0.8))

    End Sub

    Private Sub UpdateChannelSelectionMenu()
        ' Removes every item whose name starts with "x", the items added on earlier openings. Each
        ' removal restarts the scan from the top, because removing an item while a For Each walks
        ' the same collection would break the enumeration; Exit Do runs once a full pass finds no
        ' such item.
        Do Until True = False
            For Each mnu_base In mnuParentChannelSelect.Items
                If TypeOf (mnu_base) Is ToolStripMenuItem Then
                    Dim mnu As ToolStripMenuItem = mnu_base
                    If Microsoft.VisualBasic.Left(mnu.Name, 1) = "x" Then
                        mnuParentChannelSelect.Items.Remove(mnu)
                        GoTo Loop1
                    End If

                End If
            Next
            Exit Do
Loop1:
        Loop

        Dim ChnNum As Integer = 1
        For i As Integer = 0 To wProject.ChannelsOrder.Count - 1
            Dim wID As Long = wProject.ChannelsOrder(i)
            If TypeOf (wProject.Channel(wID)) Is Project.AudioChannel Then
                Dim wChn As Project.AudioChannel = wProject.Channel(wID)
                If wChn.Type = Global.Project.AudioChannel.AudioChannelType.Input Then
                    Dim suffix As String = ""
                    ' Only the first ten channels get a number, (1) to (10), matching the digit
                    ' keys 1–9 and 0 that KeyDown maps to the same channels.
                    If ChnNum <= 10 Then
                        suffix = " (" & ChnNum & ")"
                    End If
                    Dim mnu As ToolStripMenuItem = New ToolStripMenuItem(wChn.Title & suffix)
                    AddHandler mnu.Click, AddressOf mnuChannelN_Click
                    mnu.Tag = wID
                    ' The name uses the ChannelsOrder index, so names stay unique, and the "x"
                    ' prefix is what the cleanup above looks for.
                    mnu.Name = "xxxx" & i
                    ' Inserting at ChnNum - 1 places the channels in order at the top, ahead of
                    ' the menu's fixed items.
                    mnuParentChannelSelect.Items.Insert(ChnNum - 1, mnu)
                    ChnNum += 1
                End If
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Enable channel, update buttons
    ''' </summary>
    Private Sub SelectChannel(ByVal chn As Project.AudioChannel)

        If chn Is Nothing Then
            SelectedChannelID = 0
        Else
            ' SelectedChannelID is set before SelectedClipID is reset, because the clip setter
            ' records SelectedChannelID as the clip's channel.
            SelectedChannelID = chn.ID
            Notify("Channel selected: " & chn.Title)
        End If

        SelectedClipID = 0
        ' The clip selection is cleared and then worked out again at the cursor position for the
        ' new channel, before the buttons are redrawn.
        UpdateCurrentClip(Project.Cursor.Position)

        UpdateChannelView(chn)

    End Sub

    Private ReadOnly Property SelectedChannelOBJ() As Project.AudioChannel
        Get
            ' Looked up by ID on every read, so it reflects the project's current channel object
            ' for SelectedChannelID.
            Return wProject.Channel(SelectedChannelID)
        End Get
    End Property


    Private Function GetNoiseGateBtnCaption(ByVal PresetName As String) As String
        ' Every "Med" in the name is expanded, so a preset named "Med" gives "Noise gate: Medium".
        Return "Noise gate: " & Replace(PresetName, "Med", "Medium")
    End Function
    Private Function GetEQBtnCaption(ByVal PresetName As String) As String
        Return "E.Q.: " & PresetName
    End Function

    Private Sub FxTreeView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles FxTreeView.DoubleClick

        If wProject Is Nothing Then Exit Sub
        ' Acts only on a node that has a Tag, and only when the selected channel is an audio
        ' channel; the tree, the main form's bottom panel and the announcement are updated only if
        ' the preset loads.
        If FxTreeView.SelectedNode Is Nothing = False Then
            If FxTreeView.SelectedNode.Tag Is Nothing = False Then
                Dim wChn As Object = wProject.Channel(SelectedChannelID)
                If (wChn Is Nothing) = False AndAlso TypeOf wChn Is Project.AudioChannel Then
                    If FXTreeviewUtil.LoadFXPreset(wProject, wChn, FxTreeView.SelectedNode.Tag) = True Then
                        Update_SelectedEffectTemplate(wChn)
                        MainFormCalls.UpdateBottomPanel_FXTemplateList(SelectedChannelID)
                        Notify("New F.X. setting: " & FxTreeView.SelectedNode.Text)
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Saves the selected channel's effects as a template, as the main window's Save button does.
    ''' </summary>
    Private Sub btnSaveFX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFX.Click
        ' Prompts for a path, prefilled with the tree's selected effect. An empty answer, which
        ' Cancel also returns, ends here.
        If wProject Is Nothing Then Exit Sub
        Dim wChn As Object = wProject.Channel(SelectedChannelID)
        If TypeOf wChn Is Project.AudioChannel Then
            Dim wpath As String = InputBox("Save path", "Save effects settings", FXTreeviewUtil.GetSelectedEffect(FxTreeView))
            If wpath <> "" Then
                If FXTreeviewUtil.SaveTemplate(wChn, wpath) Then
                    DirectCast(wChn, Project.AudioChannel).FxTemplate = wpath
                    ' After a successful save, the channel's template is set to the new path and
                    ' the tree is reloaded before the node is selected, so the new template
                    ' appears in the tree.
                    FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView, "")
                    Update_SelectedEffectTemplate(wChn)
                    MainFormCalls.UpdateBottomPanel_FXTemplateList(SelectedChannelID)
                    Notify("F.X. setting saved: " & wpath)
                Else
                    MsgBox("Error saving file", MsgBoxStyle.Exclamation, "Save Effects")
                End If
            End If
        End If
    End Sub

    Private Sub Update_SelectedEffectTemplate(ByVal wChn As Project.AudioChannel)
        ' Selects the tree node that matches the channel's effects template.
        FXTreeviewUtil.SelectChannelTemplateNode(FxTreeView, wProject, wChn)
    End Sub

    Private Sub frmKeyboardController_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A closed controller stops listening to the channels, as it does for a removed channel.
        For Each ch As Project.AudioChannel In wProject.AudioChannels
            ' Every audio channel is passed here, not only Input ones, and the channel object is
            ' passed rather than its ID.
            ProjectChannelEvents_ChannelRemoved(ch)
        Next
        ' After this the form holds no reference to the project, the main form, the channel events
        ' source or the cursor.
        MainFormCalls = Nothing
        wProject = Nothing

        ProjectChannelEvents = Nothing
        PlaybackCursor = Nothing
    End Sub

    ''' <summary>
    ''' Selected clip, loap point setting applies to this clip
    ''' </summary>
    Public Property SelectedClipID() As Long
        Get
            Return wSelectedClipID
        End Get
        Set(ByVal value As Long)
            ' A nonzero ID is looked up only in the selected channel, and the button caption
            ' changes only when the clip is found there; otherwise the caption keeps its previous
            ' text.
            wSelectedClipID = value

            If value = 0 Then
                wSelectedClipChannelID = 0
            Else
                Dim clp As AudioEngine.WaveEventClass
                clp = wProject.util.FindEvent(value, SelectedChannelID, True)
                If (clp Is Nothing) = False Then
                    btnSelectedClip.Text = btnSelectedClipCaption(clp.Title)
                End If
            End If

            wSelectedClipChannelID = SelectedChannelID
        End Set
    End Property

    Public Property TaggedClipID() As Long
        Get
            Return wTaggedClipID
        End Get
        Set(ByVal value As Long)
            wTaggedClipID = value
            ' The tagged clip is stored together with the channel that was selected when it was
            ' tagged.
            wTaggedClipChannelID = Me.SelectedChannelID
        End Set
    End Property

    ''' <summary>
    ''' Notify user with text to speech
    ''' </summary>
    Private Sub Notify(ByVal Text As String, Optional ByVal DelayMS As Integer = 0)
        ' Speech is asynchronous; the volume and pan changes pass a 450 ms delay.
        If chkAudioNotifications.Checked = True Then
            TTS_Class.NotifyAsync(Text, DelayMS)
        End If
    End Sub

    Private Sub chkAudioNotifications_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAudioNotifications.CheckedChanged
        KCSettings.AudioNotifications = chkAudioNotifications.Checked
    End Sub


    Private Sub frmKeyboardController_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode
            ' Keys 1–9 select the first to ninth input channel in project order, and 0 selects the
            ' tenth, e.g. pressing 3 picks the third input channel, matching the menu numbers.
            Case Keys.D0 To Keys.D9
                '-- Select channel
                Dim chnIndex As Integer = e.KeyCode - Keys.D0
                If chnIndex = 0 Then chnIndex = 10
                ' A digit beyond the number of input channels makes the index throw; the exception
                ' is swallowed, so the key does nothing.
                Try
                    ' Counted as the channel menu numbers them: only audio channels of the Input type.
                    Dim wID As Long = wProject.ChannelsOrder.FindAll(Function(ID) TypeOf wProject.Channel(ID) Is Project.AudioChannel AndAlso
                        DirectCast(wProject.Channel(ID), Project.AudioChannel).Type = Global.Project.AudioChannel.AudioChannelType.Input)(chnIndex - 1)
                    SelectChannel(wProject.Channel(wID))
                    ' The flag is raised only while the main form selects the same channel.
                    isUpdatingChannel = True
                    MainFormCalls.SelectChannel(wID)
                    isUpdatingChannel = False
                Catch ex As Exception
                End Try
                e.Handled = True
            ' F1 reports the focused button's shortcut. An "oem" prefix is dropped,
            ' case-insensitively, for readability, e.g. "OemPlus" is read as "Plus".
            Case Keys.F1
                If ActiveControl Is Nothing = False Then
                    If TypeOf ActiveControl Is CtrlButtonEx1 Then
                        Dim Btn As CtrlButtonEx1 = ActiveControl
                        If Btn.KeyShortcutInfo <> "" Then
                            Dim sc As String = Btn.KeyShortcutInfo
                            If LCase(Microsoft.VisualBasic.Left(sc, 3)) = "oem" Then
                                sc = Replace(sc, "oem", "", 1, -1, CompareMethod.Text)
                            End If
                            MsgBox("Shortcut: " & sc, MsgBoxStyle.Exclamation, Btn.Text)
                        ElseIf Btn.KeyShortCutSpecialText <> "" Then
                            MsgBox(Btn.KeyShortCutSpecialText, MsgBoxStyle.Exclamation, Btn.Text)
                        Else
                            MsgBox("No shortcut assigned", MsgBoxStyle.Exclamation, Btn.Text)
                        End If
                        e.Handled = True
                    End If
                End If
            Case Keys.F2 To Keys.F12
                Try
                    ' F2 to F12 map to sections 1 to 11; F2 focuses Play, and F12 gives 11, which
                    ' JumpToSection has no case for, so it does nothing.
                    JumpToSection(e.KeyCode - Keys.F1)
                Catch ex As Exception
                End Try
                e.Handled = True
            ' Numpad + and - step the volume by 1 dB, or by 0.1 dB with Ctrl.
            Case Keys.Add, Keys.Subtract
                '-- Volume
                Dim AddVal As Double = IIf(e.KeyCode = Keys.Subtract, -1, 1)
                If e.Control Then
                    ChangeChannelVolume(0.1 * AddVal)
                Else
                    ChangeChannelVolume(1 * AddVal)
                End If
                e.Handled = True
            ' Numpad * moves the pan right and / moves it left, by 10%, or by 1% with Ctrl.
            Case Keys.Multiply, Keys.Divide
                '-- Pan
                Dim AddVal As Double = IIf(e.KeyCode = Keys.Divide, -1, 1)
                If e.Control Then
                    ChangeChannelPan(0.01 * AddVal)
                Else
                    ChangeChannelPan(0.1 * AddVal)
                End If
                e.Handled = True
            ' Other keys are matched against the plain-key shortcuts gathered at Load. The first
            ' match wins, and its tab is brought to the front before the click.
            Case Else
                ' Check buttons shortcuts
                For Each a As KeyShortCutClass In ButtonsShortcuts
                    If a.KeyCode = e.KeyCode Then
                        Dim Btn As CtrlButtonEx1 = a.Tag
                        If TypeOf (Btn.Parent) Is TabPage Then
                            Me.TabControl1.SelectedTab = Btn.Parent
                        End If
                        Btn.PerformClick()
                        e.Handled = True
                        Exit Sub
                    End If
                Next

        End Select

    End Sub

    Private Sub JumpToSection(ByVal Section As Integer)
        ' Sections 5 to 10 first switch TabControl1 to tab index 0 to 5, because a button on a
        ' hidden tab page cannot take focus.
        Select Case Section
            Case 1
                btnPlay.Focus()
            Case 2
                btnChannel.Focus()
            Case 3
                btnVolume.Focus()
            Case 4
                btnSelectedClip.Focus()
            Case 5
                TabControl1.SelectedIndex = 0
                btnCut.Focus()
            Case 6
                TabControl1.SelectedIndex = 1
                btnTrimLeft.Focus()
            Case 7
                TabControl1.SelectedIndex = 2
                btnSplit.Focus()
            Case 8
                TabControl1.SelectedIndex = 3
                btnTagClip.Focus()
            Case 9
                TabControl1.SelectedIndex = 4
                btnSetFadeIn.Focus()
            Case 10
                TabControl1.SelectedIndex = 5
                btnIncClipGain.Focus()
        End Select
    End Sub



    ''' <summary>
    ''' Add submenu for visible, enabled buttons
    ''' </summary>
    Public Sub util_AddSubMenuItems(ByVal ParentMenu As ToolStripMenuItem, ByVal ParentControl As Control)
        ' Create sorted list of buttons
        Dim lst As New List(Of Button)

        ' Only direct children of ParentControl are taken, so buttons nested deeper are not
        ' listed.
        For Each cc As Control In ParentControl.Controls
            If TypeOf (cc) Is CtrlButtonEx1 Then lst.Add(cc)
        Next


        lst.Sort(New ButtonComparer)

        For Each cc As Control In lst
            Dim Btn As CtrlButtonEx1 = cc
            Dim mnu As ToolStripMenuItem = New ToolStripMenuItem(Btn.Text)
            Dim sc As New KeyShortCutClass(Btn.KeyShortcutInfo)
            ' Only Ctrl or Alt combinations become menu ShortcutKeys, e.g. Ctrl+T gives
            ' Keys.Control + Keys.T. Plain-key shortcuts are left to KeyDown through
            ' ButtonsShortcuts.
            If sc.Alt = True Or sc.Ctrl = True Then
                Dim Combo As Keys = sc.KeyCode

                If sc.Ctrl Then Combo = Keys.Control + Combo
                If sc.Alt Then Combo = Keys.Alt + Combo
                mnu.ShortcutKeys = Combo

            End If
            ' As for the Edit menu's own items, the Tag names the button that the click presses.
            mnu.Tag = Btn.Name
            AddHandler mnu.Click, AddressOf mnuBtnShortcut_Click
            ParentMenu.DropDownItems.Add(mnu)
        Next


    End Sub


    Private Sub frmKeyboardController_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Submenus and shortcuts are built at Load, before the user can type, from the buttons on
        ' each tab page.
        util_AddSubMenuItems(mnuTrim, TabPage2)
        util_AddSubMenuItems(mnuSplit, TabPage6)
        util_AddSubMenuItems(mnuMovement, TabPage3)
        util_AddSubMenuItems(mnuFadeInOut, TabPage4)
        util_AddSubMenuItems(mnuClipGain, TabPage5)

        CreateButtonsShortCuts()

        ' The add-music and record buttons take the same position, since UpdateBtn_RecAddMusic
        ' shows only one of them at a time.
        btnAddMusic.Left = btnRec.Left

    End Sub

    Private Sub mnuBtnShortcut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCut.Click, mnuCopy.Click, mnuPaste.Click, mnuDelete.Click
        Dim mnu As ToolStripMenuItem = sender
        ' The button is found by the name stored in the Tag; if no control has that name, the
        ' click only beeps.
        Dim Btn As CtrlButtonEx1 = FindControl(mnu.Tag, Me)
        If Btn Is Nothing = False Then
            ' As for the plain-key shortcuts, the button's tab is brought to the front first, since
            ' PerformClick does nothing for a button that cannot be selected.
            If TypeOf (Btn.Parent) Is TabPage Then Me.TabControl1.SelectedTab = Btn.Parent
            Btn.PerformClick()
        Else
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Depth-first and case-insensitive: each control is checked before its children, and the first
    ''' match is returned.
    ''' </summary>
    Private Function FindControl(ByVal CtrlName As String, ByVal Parent As Control) As Control
        For Each cc As Control In Parent.Controls
            If StrComp(cc.Name, CtrlName, CompareMethod.Text) = 0 Then
                Return cc
            End If
            Dim res As Control = FindControl(CtrlName, cc)
            If res Is Nothing = False Then
                Return res
            End If
        Next
        Return Nothing
    End Function

    Private Sub CreateButtonsShortCuts()
        pv_AddButtonsToList(Me)
    End Sub
    ''' <summary>
    ''' Recurses into every control, so buttons inside tab pages and panels are found. Only
    ''' shortcuts with a key and without Ctrl or Alt are kept, each tagged with its button so
    ''' KeyDown can click it. It always returns Nothing.
    ''' </summary>
    Private Function pv_AddButtonsToList(ByVal Parent As Control) As Control
        For Each cc As Control In Parent.Controls
            If TypeOf cc Is CtrlButtonEx1 Then
                Dim Btn As CtrlButtonEx1 = cc
                Dim sc As New KeyShortCutClass(Btn.KeyShortcutInfo)

                If sc.Alt = False And sc.Ctrl = False AndAlso sc.Key <> "" Then
                    ButtonsShortcuts.Add(sc)
                    sc.Tag = Btn
                End If
            End If

            pv_AddButtonsToList(cc)
        Next

        Return Nothing
    End Function

    Private Sub ChangeChannelVolume(ByVal AddVal As Double)
        If SelectedChannelID = 0 Then Exit Sub
        Dim Chn As Project.AudioChannel = wProject.Channel(SelectedChannelID)

        If Chn Is Nothing = False Then
            ' The undo entry is recorded before the volume changes, so undo restores the earlier
            ' value.
            Util_CreateChannelSettingsUndo("change volume", 1)
            Dim dB As Double = Chn.Volume + AddVal


            ' The result is clamped to -60..6 dB, e.g. 5.5 + 1 gives 6.5, which is stored as 6.
            dB = Util.FixBound(dB, -60, 6)
            Chn.Volume = dB
            Notify(dB & " dB New channel volume", 450)
        End If
    End Sub

    Private Sub ChangeChannelPan(ByVal AddVal As Double)
        If SelectedChannelID = 0 Then Exit Sub
        Dim Chn As Project.AudioChannel = wProject.Channel(SelectedChannelID)

        If Chn Is Nothing = False Then
            Util_CreateChannelSettingsUndo("change stereo panning", 2)
            Dim pan As Double = Chn.Pan + AddVal
            ' Clamped to -1..1, e.g. 0.95 + 0.1 is stored as 1 and announced as "100 % Right
            ' stereo panning".
            pan = Util.FixBound(pan, -1, 1)
            Chn.Pan = pan
            Notify(util_GetPanningCaption(pan * 100) & " stereo panning", 450)
        End If
    End Sub

    Private Sub mnuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUndo.Click
        ' Undo and Redo go through the main form only when its stack is non-empty, so nothing is
        ' announced when there is nothing to undo or redo.
        If wProject.Undo.UndoCount > 0 Then
            MainFormCalls.UndoClick()
            Notify("Undo performed")
        End If
    End Sub
    Private Sub mnuRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRedo.Click
        If wProject.Undo.RedoCount > 0 Then
            MainFormCalls.RedoClick()
            Notify("Redo performed")
        End If
    End Sub

    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        ' The announcement is made only when the main form's save reports success.
        If MainFormCalls.SaveProjectClick() Then
            Notify("Project saved")
        End If
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()

    End Sub

    '-- Add music to selected channel
    Private Sub btnAddMusic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMusic.Click
        If SelectedChannelID = 0 Then Exit Sub
        Dim wChn As Project.AudioChannel = Me.Project.Channel(SelectedChannelID)
        If wChn Is Nothing = False Then
            If wChn.IsMusicChannel Then
                ' The main form selects the channel first so that its add-music action targets
                ' this channel.
                MainFormCalls.SelectChannel(wChn.ID)
                MainFormCalls.btnAddMusicFile_Click(Me)
            Else
                MsgBox("Please select a music channel", MsgBoxStyle.Exclamation)
            End If
        End If

    End Sub

    Private Sub mnuAddMusicToChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddMusicToChannel.Click
        ' The menu item reuses the button handler, including its check for a selected music
        ' channel.
        btnAddMusic_Click(Me, Nothing)
    End Sub

    Private Sub mnuShowAlways_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowAlways.Click
        ' Checked is refreshed from the setting each time Options opens, so the click stores the
        ' negation of the state that was shown.
        GlobalSettings.MainWindow.ShowKeyboardController = Not (mnuShowAlways.Checked)
    End Sub


    Private Sub mnuOptions_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOptions.DropDownOpening
        mnuShowAlways.Checked = (GlobalSettings.MainWindow.ShowKeyboardController)
    End Sub

    Private Sub frmKeyboardController_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub

    Private Sub mnuHelpLink_Click(sender As System.Object, e As System.EventArgs) Handles mnuHelpLink.Click
        ' The help link is opened through the main form.
        MainForm.OpenLink(HelpLink)
    End Sub
End Class
