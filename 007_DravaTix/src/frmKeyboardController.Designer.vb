Partial Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKeyboardController))
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnJumpBackward = New CtrlButtonEx1()
        Me.btnJumpForward = New CtrlButtonEx1()
        Me.btnJumpToEnd = New CtrlButtonEx1()
        Me.btnJumpToStart = New CtrlButtonEx1()
        Me.btnPosition = New CtrlButtonEx1()
        Me.btnStop = New CtrlButtonEx1()
        Me.btnPlay = New CtrlButtonEx1()
        Me.chkAudioNotifications = New System.Windows.Forms.CheckBox()
        Me.mnuClearMute = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClearAllMute = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClearSolo = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClearAllSolo = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupProperties = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TrkBarVoiceRemoval = New System.Windows.Forms.TrackBar()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.FxTreeView = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveFX = New CtrlButtonEx1()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.btnPostEQ = New CtrlButtonEx1()
        Me.btnNoiseGate = New CtrlButtonEx1()
        Me.btnPan = New CtrlButtonEx1()
        Me.btnVolume = New CtrlButtonEx1()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnChannel = New CtrlButtonEx1()
        Me.btnClipSetPosition = New CtrlButtonEx1()
        Me.btnMoveClip = New CtrlButtonEx1()
        Me.btnRec = New CtrlButtonEx1()
        Me.GroupClipEdition = New System.Windows.Forms.GroupBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.btnDelete = New CtrlButtonEx1()
        Me.btnPaste = New CtrlButtonEx1()
        Me.btnCopy = New CtrlButtonEx1()
        Me.btnCut = New CtrlButtonEx1()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.BtnTrimRight = New CtrlButtonEx1()
        Me.btnTrimLeft = New CtrlButtonEx1()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.btnSplit = New CtrlButtonEx1()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnMoveToChannel = New CtrlButtonEx1()
        Me.btnTagClip = New CtrlButtonEx1()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.btnClearFadeOut = New CtrlButtonEx1()
        Me.btnClearFadeIn = New CtrlButtonEx1()
        Me.btnQuickFadeOut = New CtrlButtonEx1()
        Me.btnQuickFadeIn = New CtrlButtonEx1()
        Me.btnSetFadeOut = New CtrlButtonEx1()
        Me.btnSetFadeIn = New CtrlButtonEx1()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.lblCurClipGain = New System.Windows.Forms.TextBox()
        Me.btnDecClipGainFINE = New CtrlButtonEx1()
        Me.btnIncClipFINE = New CtrlButtonEx1()
        Me.btnDecClipGain = New CtrlButtonEx1()
        Me.btnIncClipGain = New CtrlButtonEx1()
        Me.btnSelectedClip = New CtrlButtonEx1()
        Me.frmThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.mnuParentChannelSelect = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddMusicChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddRecordingChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuChangeChannelName = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNoiseGate = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEQ = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClipSelection = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnuProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAddMusicToChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTrim = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSplit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMovement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFadeInOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClipGain = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShowAlways = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpLink = New System.Windows.Forms.ToolStripMenuItem()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnSolo = New CtrlButtonEx1()
        Me.btnMute = New CtrlButtonEx1()
        Me.btnAddMusic = New CtrlButtonEx1()
        Me.TopPanel.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.mnuClearMute.SuspendLayout()
        Me.mnuClearSolo.SuspendLayout()
        Me.GroupProperties.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.TrkBarVoiceRemoval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl2.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.GroupClipEdition.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.mnuParentChannelSelect.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TopPanel
        '
        Me.TopPanel.BackColor = System.Drawing.Color.White
        Me.TopPanel.Controls.Add(Me.GroupBox2)
        Me.TopPanel.Controls.Add(Me.chkAudioNotifications)
        Me.TopPanel.Location = New System.Drawing.Point(0, 27)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(732, 62)
        Me.TopPanel.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnJumpBackward)
        Me.GroupBox2.Controls.Add(Me.btnJumpForward)
        Me.GroupBox2.Controls.Add(Me.btnJumpToEnd)
        Me.GroupBox2.Controls.Add(Me.btnJumpToStart)
        Me.GroupBox2.Controls.Add(Me.btnPosition)
        Me.GroupBox2.Controls.Add(Me.btnStop)
        Me.GroupBox2.Controls.Add(Me.btnPlay)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(614, 60)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Playback Controls"
        '
        'btnJumpBackward
        '
        Me.btnJumpBackward.KeyShortcutInfo = "OemOpenBrackets"
        Me.btnJumpBackward.KeyShortCutSpecialText = Nothing
        Me.btnJumpBackward.Location = New System.Drawing.Point(459, 19)
        Me.btnJumpBackward.Name = "btnJumpBackward"
        Me.btnJumpBackward.Size = New System.Drawing.Size(76, 35)
        Me.btnJumpBackward.TabIndex = 5
        Me.btnJumpBackward.Text = "Step backward"
        Me.btnJumpBackward.UseVisualStyleBackColor = True
        '
        'btnJumpForward
        '
        Me.btnJumpForward.KeyShortcutInfo = "OemCloseBrackets"
        Me.btnJumpForward.KeyShortCutSpecialText = Nothing
        Me.btnJumpForward.Location = New System.Drawing.Point(538, 19)
        Me.btnJumpForward.Name = "btnJumpForward"
        Me.btnJumpForward.Size = New System.Drawing.Size(61, 35)
        Me.btnJumpForward.TabIndex = 6
        Me.btnJumpForward.Text = "Step forward"
        Me.btnJumpForward.UseVisualStyleBackColor = True
        '
        'btnJumpToEnd
        '
        Me.btnJumpToEnd.KeyShortcutInfo = "End"
        Me.btnJumpToEnd.KeyShortCutSpecialText = Nothing
        Me.btnJumpToEnd.Location = New System.Drawing.Point(337, 19)
        Me.btnJumpToEnd.Name = "btnJumpToEnd"
        Me.btnJumpToEnd.Size = New System.Drawing.Size(77, 35)
        Me.btnJumpToEnd.TabIndex = 4
        Me.btnJumpToEnd.Text = "Jump To End"
        Me.btnJumpToEnd.UseVisualStyleBackColor = True
        '
        'btnJumpToStart
        '
        Me.btnJumpToStart.KeyShortcutInfo = "Home"
        Me.btnJumpToStart.KeyShortCutSpecialText = Nothing
        Me.btnJumpToStart.Location = New System.Drawing.Point(255, 19)
        Me.btnJumpToStart.Name = "btnJumpToStart"
        Me.btnJumpToStart.Size = New System.Drawing.Size(77, 35)
        Me.btnJumpToStart.TabIndex = 3
        Me.btnJumpToStart.Text = "Jump to Start"
        Me.btnJumpToStart.UseVisualStyleBackColor = True
        '
        'btnPosition
        '
        Me.btnPosition.KeyShortcutInfo = "J"
        Me.btnPosition.KeyShortCutSpecialText = Nothing
        Me.btnPosition.Location = New System.Drawing.Point(172, 19)
        Me.btnPosition.Name = "btnPosition"
        Me.btnPosition.Size = New System.Drawing.Size(77, 35)
        Me.btnPosition.TabIndex = 2
        Me.btnPosition.Text = "Position: 00:00:00.0"
        Me.btnPosition.UseVisualStyleBackColor = True
        '
        'btnStop
        '
        Me.btnStop.KeyShortcutInfo = Nothing
        Me.btnStop.KeyShortCutSpecialText = Nothing
        Me.btnStop.Location = New System.Drawing.Point(89, 19)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(77, 35)
        Me.btnStop.TabIndex = 1
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = True
        '
        'btnPlay
        '
        Me.btnPlay.KeyShortcutInfo = "P"
        Me.btnPlay.KeyShortCutSpecialText = Nothing
        Me.btnPlay.Location = New System.Drawing.Point(6, 19)
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(77, 35)
        Me.btnPlay.TabIndex = 0
        Me.btnPlay.Text = "Play"
        Me.btnPlay.UseVisualStyleBackColor = True
        '
        'chkAudioNotifications
        '
        Me.chkAudioNotifications.Location = New System.Drawing.Point(623, 19)
        Me.chkAudioNotifications.Name = "chkAudioNotifications"
        Me.chkAudioNotifications.Size = New System.Drawing.Size(90, 35)
        Me.chkAudioNotifications.TabIndex = 7
        Me.chkAudioNotifications.Text = "Audio notifications"
        Me.chkAudioNotifications.UseVisualStyleBackColor = True
        '
        'mnuClearMute
        '
        Me.mnuClearMute.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClearAllMute})
        Me.mnuClearMute.Name = "mnuClearMute"
        Me.mnuClearMute.Size = New System.Drawing.Size(125, 26)
        '
        'mnuClearAllMute
        '
        Me.mnuClearAllMute.Name = "mnuClearAllMute"
        Me.mnuClearAllMute.Size = New System.Drawing.Size(124, 22)
        Me.mnuClearAllMute.Text = "Clear All"
        '
        'mnuClearSolo
        '
        Me.mnuClearSolo.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClearAllSolo})
        Me.mnuClearSolo.Name = "mnuClearSolo"
        Me.mnuClearSolo.Size = New System.Drawing.Size(125, 26)
        '
        'mnuClearAllSolo
        '
        Me.mnuClearAllSolo.Name = "mnuClearAllSolo"
        Me.mnuClearAllSolo.Size = New System.Drawing.Size(124, 22)
        Me.mnuClearAllSolo.Text = "Clear All"
        '
        'GroupProperties
        '
        Me.GroupProperties.Controls.Add(Me.GroupBox1)
        Me.GroupProperties.Controls.Add(Me.TabControl2)
        Me.GroupProperties.Controls.Add(Me.btnPostEQ)
        Me.GroupProperties.Controls.Add(Me.btnNoiseGate)
        Me.GroupProperties.Controls.Add(Me.btnPan)
        Me.GroupProperties.Controls.Add(Me.btnVolume)
        Me.GroupProperties.Location = New System.Drawing.Point(11, 130)
        Me.GroupProperties.Name = "GroupProperties"
        Me.GroupProperties.Size = New System.Drawing.Size(533, 233)
        Me.GroupProperties.TabIndex = 20
        Me.GroupProperties.TabStop = False
        Me.GroupProperties.Text = "Properties"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TrkBarVoiceRemoval)
        Me.GroupBox1.Location = New System.Drawing.Point(25, 158)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(146, 62)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Voice Removal"
        '
        'TrkBarVoiceRemoval
        '
        Me.TrkBarVoiceRemoval.LargeChange = 10
        Me.TrkBarVoiceRemoval.Location = New System.Drawing.Point(9, 16)
        Me.TrkBarVoiceRemoval.Maximum = 100
        Me.TrkBarVoiceRemoval.Name = "TrkBarVoiceRemoval"
        Me.TrkBarVoiceRemoval.Size = New System.Drawing.Size(124, 45)
        Me.TrkBarVoiceRemoval.SmallChange = 2
        Me.TrkBarVoiceRemoval.TabIndex = 25
        Me.TrkBarVoiceRemoval.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.TrkBarVoiceRemoval, "Voice Removal level")
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage7)
        Me.TabControl2.Controls.Add(Me.TabPage8)
        Me.TabControl2.Location = New System.Drawing.Point(268, 16)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(252, 167)
        Me.TabControl2.TabIndex = 26
        '
        'TabPage7
        '
        Me.TabPage7.Controls.Add(Me.FxTreeView)
        Me.TabPage7.Controls.Add(Me.btnSaveFX)
        Me.TabPage7.Location = New System.Drawing.Point(4, 22)
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage7.Size = New System.Drawing.Size(244, 141)
        Me.TabPage7.TabIndex = 0
        Me.TabPage7.Text = "FX Templates"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'FxTreeView
        '
        Me.FxTreeView.HideSelection = False
        Me.FxTreeView.ImageIndex = 0
        Me.FxTreeView.ImageList = Me.ImageList1
        Me.FxTreeView.Location = New System.Drawing.Point(3, 6)
        Me.FxTreeView.Name = "FxTreeView"
        Me.FxTreeView.SelectedImageIndex = 0
        Me.FxTreeView.Size = New System.Drawing.Size(235, 104)
        Me.FxTreeView.TabIndex = 27
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "folderClosed.png")
        Me.ImageList1.Images.SetKeyName(1, "folderOpen.png")
        Me.ImageList1.Images.SetKeyName(2, "SmallCircle.png")
        Me.ImageList1.Images.SetKeyName(3, "GreenCircle.png")
        '
        'btnSaveFX
        '
        Me.btnSaveFX.KeyShortcutInfo = Nothing
        Me.btnSaveFX.KeyShortCutSpecialText = Nothing
        Me.btnSaveFX.Location = New System.Drawing.Point(128, 116)
        Me.btnSaveFX.Name = "btnSaveFX"
        Me.btnSaveFX.Size = New System.Drawing.Size(110, 22)
        Me.btnSaveFX.TabIndex = 28
        Me.btnSaveFX.Text = "Save FX setup"
        Me.btnSaveFX.UseVisualStyleBackColor = True
        '
        'TabPage8
        '
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage8.Size = New System.Drawing.Size(244, 141)
        Me.TabPage8.TabIndex = 1
        Me.TabPage8.Text = "FX Customization"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'btnPostEQ
        '
        Me.btnPostEQ.KeyShortcutInfo = Nothing
        Me.btnPostEQ.KeyShortCutSpecialText = Nothing
        Me.btnPostEQ.Location = New System.Drawing.Point(268, 189)
        Me.btnPostEQ.Name = "btnPostEQ"
        Me.btnPostEQ.Size = New System.Drawing.Size(253, 31)
        Me.btnPostEQ.TabIndex = 29
        Me.btnPostEQ.Text = "EQ: Loudness"
        Me.btnPostEQ.UseVisualStyleBackColor = True
        '
        'btnNoiseGate
        '
        Me.btnNoiseGate.KeyShortcutInfo = Nothing
        Me.btnNoiseGate.KeyShortCutSpecialText = Nothing
        Me.btnNoiseGate.Location = New System.Drawing.Point(20, 117)
        Me.btnNoiseGate.Name = "btnNoiseGate"
        Me.btnNoiseGate.Size = New System.Drawing.Size(177, 31)
        Me.btnNoiseGate.TabIndex = 23
        Me.btnNoiseGate.Text = "Noise Gate: Low"
        Me.btnNoiseGate.UseVisualStyleBackColor = True
        '
        'btnPan
        '
        Me.btnPan.KeyShortcutInfo = Nothing
        Me.btnPan.KeyShortCutSpecialText = "Change the stereo panning of the channel directly by pressing / and * numpad key" & _
            "s." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For fine tuning hold the CONTROL key."
        Me.btnPan.Location = New System.Drawing.Point(20, 56)
        Me.btnPan.Name = "btnPan"
        Me.btnPan.Size = New System.Drawing.Size(118, 31)
        Me.btnPan.TabIndex = 22
        Me.btnPan.Text = "Pan: Center"
        Me.btnPan.UseVisualStyleBackColor = True
        '
        'btnVolume
        '
        Me.btnVolume.KeyShortcutInfo = Nothing
        Me.btnVolume.KeyShortCutSpecialText = "Change the volume of the channel directly by pressing + and - (minus) numpad key" & _
            "s." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For fine tuning hold the CONTROL key."
        Me.btnVolume.Location = New System.Drawing.Point(20, 19)
        Me.btnVolume.Name = "btnVolume"
        Me.btnVolume.Size = New System.Drawing.Size(118, 31)
        Me.btnVolume.TabIndex = 21
        Me.btnVolume.Text = "Volume: 00.0 dB"
        Me.btnVolume.UseVisualStyleBackColor = True
        '
        'btnChannel
        '
        Me.btnChannel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChannel.KeyShortcutInfo = "ALT + C"
        Me.btnChannel.KeyShortCutSpecialText = Nothing
        Me.btnChannel.Location = New System.Drawing.Point(11, 93)
        Me.btnChannel.Name = "btnChannel"
        Me.btnChannel.Size = New System.Drawing.Size(158, 31)
        Me.btnChannel.TabIndex = 10
        Me.btnChannel.Text = "Channel 1"
        Me.ToolTip1.SetToolTip(Me.btnChannel, "Selected Channel")
        Me.btnChannel.UseVisualStyleBackColor = True
        '
        'btnClipSetPosition
        '
        Me.btnClipSetPosition.KeyShortcutInfo = Nothing
        Me.btnClipSetPosition.KeyShortCutSpecialText = Nothing
        Me.btnClipSetPosition.Location = New System.Drawing.Point(402, 18)
        Me.btnClipSetPosition.Name = "btnClipSetPosition"
        Me.btnClipSetPosition.Size = New System.Drawing.Size(171, 38)
        Me.btnClipSetPosition.TabIndex = 84
        Me.btnClipSetPosition.Text = "Set Position"
        Me.ToolTip1.SetToolTip(Me.btnClipSetPosition, "Asks the user for an exact position for the clip")
        Me.btnClipSetPosition.UseVisualStyleBackColor = True
        '
        'btnMoveClip
        '
        Me.btnMoveClip.KeyShortcutInfo = "M"
        Me.btnMoveClip.KeyShortCutSpecialText = Nothing
        Me.btnMoveClip.Location = New System.Drawing.Point(146, 18)
        Me.btnMoveClip.Name = "btnMoveClip"
        Me.btnMoveClip.Size = New System.Drawing.Size(48, 38)
        Me.btnMoveClip.TabIndex = 82
        Me.btnMoveClip.Text = "Move"
        Me.ToolTip1.SetToolTip(Me.btnMoveClip, "Move tagged clip")
        Me.btnMoveClip.UseVisualStyleBackColor = True
        '
        'btnRec
        '
        Me.btnRec.BackColor = System.Drawing.Color.Transparent
        Me.btnRec.KeyShortcutInfo = "R"
        Me.btnRec.KeyShortCutSpecialText = Nothing
        Me.btnRec.Location = New System.Drawing.Point(175, 93)
        Me.btnRec.Name = "btnRec"
        Me.btnRec.Size = New System.Drawing.Size(59, 31)
        Me.btnRec.TabIndex = 11
        Me.btnRec.Text = "Record"
        Me.ToolTip1.SetToolTip(Me.btnRec, "Record on current channel at current position")
        Me.btnRec.UseVisualStyleBackColor = False
        '
        'GroupClipEdition
        '
        Me.GroupClipEdition.Controls.Add(Me.TabControl1)
        Me.GroupClipEdition.Controls.Add(Me.btnSelectedClip)
        Me.GroupClipEdition.Location = New System.Drawing.Point(10, 368)
        Me.GroupClipEdition.Name = "GroupClipEdition"
        Me.GroupClipEdition.Size = New System.Drawing.Size(704, 160)
        Me.GroupClipEdition.TabIndex = 40
        Me.GroupClipEdition.TabStop = False
        Me.GroupClipEdition.Text = "Clip Edition"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(9, 49)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(694, 111)
        Me.TabControl1.TabIndex = 42
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.btnDelete)
        Me.TabPage1.Controls.Add(Me.btnPaste)
        Me.TabPage1.Controls.Add(Me.btnCopy)
        Me.TabPage1.Controls.Add(Me.btnCut)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(686, 85)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Standard tools"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.KeyShortcutInfo = "Delete"
        Me.btnDelete.KeyShortCutSpecialText = Nothing
        Me.btnDelete.Location = New System.Drawing.Point(280, 18)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(88, 28)
        Me.btnDelete.TabIndex = 53
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnPaste
        '
        Me.btnPaste.KeyShortcutInfo = "CTRL + V"
        Me.btnPaste.KeyShortCutSpecialText = Nothing
        Me.btnPaste.Location = New System.Drawing.Point(191, 18)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(83, 28)
        Me.btnPaste.TabIndex = 52
        Me.btnPaste.Text = "Paste"
        Me.btnPaste.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.KeyShortcutInfo = "CTRL + C"
        Me.btnCopy.KeyShortCutSpecialText = Nothing
        Me.btnCopy.Location = New System.Drawing.Point(97, 18)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(88, 28)
        Me.btnCopy.TabIndex = 51
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnCut
        '
        Me.btnCut.KeyShortcutInfo = "CTRL + X"
        Me.btnCut.KeyShortCutSpecialText = Nothing
        Me.btnCut.Location = New System.Drawing.Point(10, 18)
        Me.btnCut.Name = "btnCut"
        Me.btnCut.Size = New System.Drawing.Size(81, 28)
        Me.btnCut.TabIndex = 50
        Me.btnCut.Text = "Cut"
        Me.btnCut.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.BtnTrimRight)
        Me.TabPage2.Controls.Add(Me.btnTrimLeft)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(686, 85)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Trim"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'BtnTrimRight
        '
        Me.BtnTrimRight.KeyShortcutInfo = "CTRL + R"
        Me.BtnTrimRight.KeyShortCutSpecialText = Nothing
        Me.BtnTrimRight.Location = New System.Drawing.Point(117, 18)
        Me.BtnTrimRight.Name = "BtnTrimRight"
        Me.BtnTrimRight.Size = New System.Drawing.Size(99, 38)
        Me.BtnTrimRight.TabIndex = 61
        Me.BtnTrimRight.Text = "Trim right"
        Me.BtnTrimRight.UseVisualStyleBackColor = True
        '
        'btnTrimLeft
        '
        Me.btnTrimLeft.KeyShortcutInfo = "CTRL + L"
        Me.btnTrimLeft.KeyShortCutSpecialText = Nothing
        Me.btnTrimLeft.Location = New System.Drawing.Point(10, 18)
        Me.btnTrimLeft.Name = "btnTrimLeft"
        Me.btnTrimLeft.Size = New System.Drawing.Size(101, 38)
        Me.btnTrimLeft.TabIndex = 60
        Me.btnTrimLeft.Text = "Trim Left"
        Me.btnTrimLeft.UseVisualStyleBackColor = True
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.btnSplit)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage6.Size = New System.Drawing.Size(686, 85)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Split"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'btnSplit
        '
        Me.btnSplit.KeyShortcutInfo = "S"
        Me.btnSplit.KeyShortCutSpecialText = Nothing
        Me.btnSplit.Location = New System.Drawing.Point(10, 18)
        Me.btnSplit.Name = "btnSplit"
        Me.btnSplit.Size = New System.Drawing.Size(101, 38)
        Me.btnSplit.TabIndex = 70
        Me.btnSplit.Text = "Split"
        Me.btnSplit.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnClipSetPosition)
        Me.TabPage3.Controls.Add(Me.btnMoveToChannel)
        Me.TabPage3.Controls.Add(Me.btnMoveClip)
        Me.TabPage3.Controls.Add(Me.btnTagClip)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(686, 85)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Movement"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnMoveToChannel
        '
        Me.btnMoveToChannel.KeyShortcutInfo = Nothing
        Me.btnMoveToChannel.KeyShortCutSpecialText = Nothing
        Me.btnMoveToChannel.Location = New System.Drawing.Point(200, 18)
        Me.btnMoveToChannel.Name = "btnMoveToChannel"
        Me.btnMoveToChannel.Size = New System.Drawing.Size(171, 38)
        Me.btnMoveToChannel.TabIndex = 83
        Me.btnMoveToChannel.Text = "Move to another channel"
        Me.btnMoveToChannel.UseVisualStyleBackColor = True
        '
        'btnTagClip
        '
        Me.btnTagClip.KeyShortcutInfo = Nothing
        Me.btnTagClip.KeyShortCutSpecialText = Nothing
        Me.btnTagClip.Location = New System.Drawing.Point(10, 18)
        Me.btnTagClip.Name = "btnTagClip"
        Me.btnTagClip.Size = New System.Drawing.Size(130, 38)
        Me.btnTagClip.TabIndex = 81
        Me.btnTagClip.Text = "Tag for movement"
        Me.btnTagClip.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.btnClearFadeOut)
        Me.TabPage4.Controls.Add(Me.btnClearFadeIn)
        Me.TabPage4.Controls.Add(Me.btnQuickFadeOut)
        Me.TabPage4.Controls.Add(Me.btnQuickFadeIn)
        Me.TabPage4.Controls.Add(Me.btnSetFadeOut)
        Me.TabPage4.Controls.Add(Me.btnSetFadeIn)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(686, 85)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Fade in/out"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'btnClearFadeOut
        '
        Me.btnClearFadeOut.KeyShortcutInfo = Nothing
        Me.btnClearFadeOut.KeyShortCutSpecialText = Nothing
        Me.btnClearFadeOut.Location = New System.Drawing.Point(254, 48)
        Me.btnClearFadeOut.Name = "btnClearFadeOut"
        Me.btnClearFadeOut.Size = New System.Drawing.Size(116, 24)
        Me.btnClearFadeOut.TabIndex = 95
        Me.btnClearFadeOut.Text = "Clear Fade Out"
        Me.btnClearFadeOut.UseVisualStyleBackColor = True
        '
        'btnClearFadeIn
        '
        Me.btnClearFadeIn.KeyShortcutInfo = Nothing
        Me.btnClearFadeIn.KeyShortCutSpecialText = Nothing
        Me.btnClearFadeIn.Location = New System.Drawing.Point(254, 18)
        Me.btnClearFadeIn.Name = "btnClearFadeIn"
        Me.btnClearFadeIn.Size = New System.Drawing.Size(116, 24)
        Me.btnClearFadeIn.TabIndex = 92
        Me.btnClearFadeIn.Text = "Clear Fade In"
        Me.btnClearFadeIn.UseVisualStyleBackColor = True
        '
        'btnQuickFadeOut
        '
        Me.btnQuickFadeOut.KeyShortcutInfo = "CTRL + O"
        Me.btnQuickFadeOut.KeyShortCutSpecialText = Nothing
        Me.btnQuickFadeOut.Location = New System.Drawing.Point(132, 48)
        Me.btnQuickFadeOut.Name = "btnQuickFadeOut"
        Me.btnQuickFadeOut.Size = New System.Drawing.Size(116, 24)
        Me.btnQuickFadeOut.TabIndex = 94
        Me.btnQuickFadeOut.Text = "Quick Fade out"
        Me.btnQuickFadeOut.UseVisualStyleBackColor = True
        '
        'btnQuickFadeIn
        '
        Me.btnQuickFadeIn.KeyShortcutInfo = "CTRL + I"
        Me.btnQuickFadeIn.KeyShortCutSpecialText = Nothing
        Me.btnQuickFadeIn.Location = New System.Drawing.Point(132, 18)
        Me.btnQuickFadeIn.Name = "btnQuickFadeIn"
        Me.btnQuickFadeIn.Size = New System.Drawing.Size(116, 24)
        Me.btnQuickFadeIn.TabIndex = 91
        Me.btnQuickFadeIn.Text = "Quick Fade in"
        Me.btnQuickFadeIn.UseVisualStyleBackColor = True
        '
        'btnSetFadeOut
        '
        Me.btnSetFadeOut.KeyShortcutInfo = "O"
        Me.btnSetFadeOut.KeyShortCutSpecialText = Nothing
        Me.btnSetFadeOut.Location = New System.Drawing.Point(11, 48)
        Me.btnSetFadeOut.Name = "btnSetFadeOut"
        Me.btnSetFadeOut.Size = New System.Drawing.Size(116, 24)
        Me.btnSetFadeOut.TabIndex = 93
        Me.btnSetFadeOut.Text = "Set start of Fade out"
        Me.btnSetFadeOut.UseVisualStyleBackColor = True
        '
        'btnSetFadeIn
        '
        Me.btnSetFadeIn.KeyShortcutInfo = "I"
        Me.btnSetFadeIn.KeyShortCutSpecialText = Nothing
        Me.btnSetFadeIn.Location = New System.Drawing.Point(10, 18)
        Me.btnSetFadeIn.Name = "btnSetFadeIn"
        Me.btnSetFadeIn.Size = New System.Drawing.Size(116, 24)
        Me.btnSetFadeIn.TabIndex = 90
        Me.btnSetFadeIn.Text = "Set end of Fade In"
        Me.btnSetFadeIn.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.lblCurClipGain)
        Me.TabPage5.Controls.Add(Me.btnDecClipGainFINE)
        Me.TabPage5.Controls.Add(Me.btnIncClipFINE)
        Me.TabPage5.Controls.Add(Me.btnDecClipGain)
        Me.TabPage5.Controls.Add(Me.btnIncClipGain)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(686, 85)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Gain (Level)"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'lblCurClipGain
        '
        Me.lblCurClipGain.Location = New System.Drawing.Point(322, 21)
        Me.lblCurClipGain.Name = "lblCurClipGain"
        Me.lblCurClipGain.ReadOnly = True
        Me.lblCurClipGain.Size = New System.Drawing.Size(127, 20)
        Me.lblCurClipGain.TabIndex = 104
        Me.lblCurClipGain.Text = "Current Gain: 00.0 dB"
        '
        'btnDecClipGainFINE
        '
        Me.btnDecClipGainFINE.KeyShortcutInfo = Nothing
        Me.btnDecClipGainFINE.KeyShortCutSpecialText = Nothing
        Me.btnDecClipGainFINE.Location = New System.Drawing.Point(164, 50)
        Me.btnDecClipGainFINE.Name = "btnDecClipGainFINE"
        Me.btnDecClipGainFINE.Size = New System.Drawing.Size(148, 26)
        Me.btnDecClipGainFINE.TabIndex = 103
        Me.btnDecClipGainFINE.Tag = "-0.1"
        Me.btnDecClipGainFINE.Text = "Decrease (fine): -0.1 dB"
        Me.btnDecClipGainFINE.UseVisualStyleBackColor = True
        '
        'btnIncClipFINE
        '
        Me.btnIncClipFINE.KeyShortcutInfo = Nothing
        Me.btnIncClipFINE.KeyShortCutSpecialText = Nothing
        Me.btnIncClipFINE.Location = New System.Drawing.Point(164, 18)
        Me.btnIncClipFINE.Name = "btnIncClipFINE"
        Me.btnIncClipFINE.Size = New System.Drawing.Size(148, 26)
        Me.btnIncClipFINE.TabIndex = 101
        Me.btnIncClipFINE.Tag = "0.1"
        Me.btnIncClipFINE.Text = "Increase (fine): +0.1 dB"
        Me.btnIncClipFINE.UseVisualStyleBackColor = True
        '
        'btnDecClipGain
        '
        Me.btnDecClipGain.KeyShortcutInfo = "Oemcomma"
        Me.btnDecClipGain.KeyShortCutSpecialText = Nothing
        Me.btnDecClipGain.Location = New System.Drawing.Point(10, 50)
        Me.btnDecClipGain.Name = "btnDecClipGain"
        Me.btnDecClipGain.Size = New System.Drawing.Size(148, 26)
        Me.btnDecClipGain.TabIndex = 102
        Me.btnDecClipGain.Tag = "-1"
        Me.btnDecClipGain.Text = "Decrease: -1 dB"
        Me.btnDecClipGain.UseVisualStyleBackColor = True
        '
        'btnIncClipGain
        '
        Me.btnIncClipGain.KeyShortcutInfo = "OemPeriod"
        Me.btnIncClipGain.KeyShortCutSpecialText = Nothing
        Me.btnIncClipGain.Location = New System.Drawing.Point(10, 18)
        Me.btnIncClipGain.Name = "btnIncClipGain"
        Me.btnIncClipGain.Size = New System.Drawing.Size(148, 26)
        Me.btnIncClipGain.TabIndex = 100
        Me.btnIncClipGain.Tag = "1"
        Me.btnIncClipGain.Text = "Increase: +1 dB"
        Me.btnIncClipGain.UseVisualStyleBackColor = True
        '
        'btnSelectedClip
        '
        Me.btnSelectedClip.KeyShortcutInfo = Nothing
        Me.btnSelectedClip.KeyShortCutSpecialText = Nothing
        Me.btnSelectedClip.Location = New System.Drawing.Point(6, 17)
        Me.btnSelectedClip.Name = "btnSelectedClip"
        Me.btnSelectedClip.Size = New System.Drawing.Size(444, 28)
        Me.btnSelectedClip.TabIndex = 41
        Me.btnSelectedClip.Text = "Selected Clip: Audio 1 - Version 3.mp3"
        Me.btnSelectedClip.UseVisualStyleBackColor = True
        '
        'frmThreadTimer
        '
        Me.frmThreadTimer.Enabled = True
        Me.frmThreadTimer.Interval = 10
        '
        'mnuParentChannelSelect
        '
        Me.mnuParentChannelSelect.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSeparator1, Me.mnuAddChannel, Me.mnuChangeChannelName, Me.mnuSeparator2, Me.mnuDeleteChannel})
        Me.mnuParentChannelSelect.Name = "mnuChannelSelect"
        Me.mnuParentChannelSelect.Size = New System.Drawing.Size(159, 82)
        '
        'mnuSeparator1
        '
        Me.mnuSeparator1.Name = "mnuSeparator1"
        Me.mnuSeparator1.Size = New System.Drawing.Size(155, 6)
        '
        'mnuAddChannel
        '
        Me.mnuAddChannel.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddMusicChannel, Me.mnuAddRecordingChannel})
        Me.mnuAddChannel.Name = "mnuAddChannel"
        Me.mnuAddChannel.Size = New System.Drawing.Size(158, 22)
        Me.mnuAddChannel.Text = "Add channel"
        '
        'mnuAddMusicChannel
        '
        Me.mnuAddMusicChannel.Name = "mnuAddMusicChannel"
        Me.mnuAddMusicChannel.Size = New System.Drawing.Size(192, 22)
        Me.mnuAddMusicChannel.Text = "Add music channel"
        '
        'mnuAddRecordingChannel
        '
        Me.mnuAddRecordingChannel.Name = "mnuAddRecordingChannel"
        Me.mnuAddRecordingChannel.Size = New System.Drawing.Size(192, 22)
        Me.mnuAddRecordingChannel.Text = "Add recording channel"
        '
        'mnuChangeChannelName
        '
        Me.mnuChangeChannelName.Name = "mnuChangeChannelName"
        Me.mnuChangeChannelName.Size = New System.Drawing.Size(158, 22)
        Me.mnuChangeChannelName.Text = "Change Name"
        '
        'mnuSeparator2
        '
        Me.mnuSeparator2.Name = "mnuSeparator2"
        Me.mnuSeparator2.Size = New System.Drawing.Size(155, 6)
        '
        'mnuDeleteChannel
        '
        Me.mnuDeleteChannel.Name = "mnuDeleteChannel"
        Me.mnuDeleteChannel.Size = New System.Drawing.Size(158, 22)
        Me.mnuDeleteChannel.Text = "Delete Channel"
        '
        'mnuNoiseGate
        '
        Me.mnuNoiseGate.Name = "mnuNoiseGate"
        Me.mnuNoiseGate.Size = New System.Drawing.Size(61, 4)
        Me.mnuNoiseGate.Text = "Noise Gate"
        '
        'mnuEQ
        '
        Me.mnuEQ.Name = "mnuEQ"
        Me.mnuEQ.Size = New System.Drawing.Size(61, 4)
        '
        'mnuClipSelection
        '
        Me.mnuClipSelection.Name = "mnuClipSelection"
        Me.mnuClipSelection.Size = New System.Drawing.Size(61, 4)
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProject, Me.mnuEdit, Me.mnuOptions, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(727, 24)
        Me.MenuStrip1.TabIndex = 21
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuProject
        '
        Me.mnuProject.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSave, Me.ToolStripMenuItem3, Me.mnuClose})
        Me.mnuProject.Name = "mnuProject"
        Me.mnuProject.Size = New System.Drawing.Size(53, 20)
        Me.mnuProject.Text = "Project"
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSave.Size = New System.Drawing.Size(208, 22)
        Me.mnuSave.Text = "Save"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(205, 6)
        '
        'mnuClose
        '
        Me.mnuClose.Name = "mnuClose"
        Me.mnuClose.Size = New System.Drawing.Size(208, 22)
        Me.mnuClose.Text = "Close Keyboard controller"
        '
        'mnuEdit
        '
        Me.mnuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.ToolStripMenuItem1, Me.mnuCut, Me.mnuCopy, Me.mnuPaste, Me.mnuDelete, Me.ToolStripMenuItem2, Me.mnuAddMusicToChannel, Me.ToolStripSeparator1, Me.mnuTrim, Me.mnuSplit, Me.mnuMovement, Me.mnuFadeInOut, Me.mnuClipGain})
        Me.mnuEdit.Name = "mnuEdit"
        Me.mnuEdit.Size = New System.Drawing.Size(37, 20)
        Me.mnuEdit.Text = "Edit"
        '
        'mnuUndo
        '
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.mnuUndo.Size = New System.Drawing.Size(254, 22)
        Me.mnuUndo.Text = "Undo"
        '
        'mnuRedo
        '
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.mnuRedo.Size = New System.Drawing.Size(254, 22)
        Me.mnuRedo.Text = "Redo"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(251, 6)
        '
        'mnuCut
        '
        Me.mnuCut.Name = "mnuCut"
        Me.mnuCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.mnuCut.Size = New System.Drawing.Size(254, 22)
        Me.mnuCut.Tag = "btnCut"
        Me.mnuCut.Text = "Cut"
        '
        'mnuCopy
        '
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnuCopy.Size = New System.Drawing.Size(254, 22)
        Me.mnuCopy.Tag = "btnCopy"
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuPaste.Size = New System.Drawing.Size(254, 22)
        Me.mnuPaste.Tag = "btnPaste"
        Me.mnuPaste.Text = "Paste"
        '
        'mnuDelete
        '
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Size = New System.Drawing.Size(254, 22)
        Me.mnuDelete.Tag = "btnDelete"
        Me.mnuDelete.Text = "Delete"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(251, 6)
        '
        'mnuAddMusicToChannel
        '
        Me.mnuAddMusicToChannel.Name = "mnuAddMusicToChannel"
        Me.mnuAddMusicToChannel.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.mnuAddMusicToChannel.Size = New System.Drawing.Size(254, 22)
        Me.mnuAddMusicToChannel.Text = "Add music file to channel..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(251, 6)
        '
        'mnuTrim
        '
        Me.mnuTrim.Name = "mnuTrim"
        Me.mnuTrim.Size = New System.Drawing.Size(254, 22)
        Me.mnuTrim.Text = "Trim"
        '
        'mnuSplit
        '
        Me.mnuSplit.Name = "mnuSplit"
        Me.mnuSplit.Size = New System.Drawing.Size(254, 22)
        Me.mnuSplit.Text = "Split"
        '
        'mnuMovement
        '
        Me.mnuMovement.Name = "mnuMovement"
        Me.mnuMovement.Size = New System.Drawing.Size(254, 22)
        Me.mnuMovement.Text = "Movement"
        '
        'mnuFadeInOut
        '
        Me.mnuFadeInOut.Name = "mnuFadeInOut"
        Me.mnuFadeInOut.Size = New System.Drawing.Size(254, 22)
        Me.mnuFadeInOut.Text = "Fade in/out"
        '
        'mnuClipGain
        '
        Me.mnuClipGain.Name = "mnuClipGain"
        Me.mnuClipGain.Size = New System.Drawing.Size(254, 22)
        Me.mnuClipGain.Text = "Clip Gain (level)"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuShowAlways})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(56, 20)
        Me.mnuOptions.Text = "Options"
        '
        'mnuShowAlways
        '
        Me.mnuShowAlways.Name = "mnuShowAlways"
        Me.mnuShowAlways.Size = New System.Drawing.Size(259, 22)
        Me.mnuShowAlways.Text = "Show always when loading a project"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpLink})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'mnuHelpLink
        '
        Me.mnuHelpLink.Name = "mnuHelpLink"
        Me.mnuHelpLink.Size = New System.Drawing.Size(156, 22)
        Me.mnuHelpLink.Text = "Usage and tips"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(568, 100)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(48, 23)
        Me.Button1.TabIndex = 41
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'btnSolo
        '
        Me.btnSolo.ContextMenuStrip = Me.mnuClearSolo
        Me.btnSolo.KeyShortcutInfo = Nothing
        Me.btnSolo.KeyShortCutSpecialText = Nothing
        Me.btnSolo.Location = New System.Drawing.Point(448, 93)
        Me.btnSolo.Name = "btnSolo"
        Me.btnSolo.Size = New System.Drawing.Size(96, 31)
        Me.btnSolo.TabIndex = 13
        Me.btnSolo.Tag = "S"
        Me.btnSolo.Text = "Solo (Active*)"
        Me.btnSolo.UseVisualStyleBackColor = True
        '
        'btnMute
        '
        Me.btnMute.ContextMenuStrip = Me.mnuClearMute
        Me.btnMute.KeyShortcutInfo = Nothing
        Me.btnMute.KeyShortCutSpecialText = Nothing
        Me.btnMute.Location = New System.Drawing.Point(334, 93)
        Me.btnMute.Name = "btnMute"
        Me.btnMute.Size = New System.Drawing.Size(108, 31)
        Me.btnMute.TabIndex = 12
        Me.btnMute.Tag = "M"
        Me.btnMute.Text = "Mute (Active*)"
        Me.btnMute.UseVisualStyleBackColor = True
        '
        'btnAddMusic
        '
        Me.btnAddMusic.BackColor = System.Drawing.Color.Transparent
        Me.btnAddMusic.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddMusic.KeyShortcutInfo = "CTRL + A"
        Me.btnAddMusic.KeyShortCutSpecialText = Nothing
        Me.btnAddMusic.Location = New System.Drawing.Point(240, 93)
        Me.btnAddMusic.Name = "btnAddMusic"
        Me.btnAddMusic.Size = New System.Drawing.Size(95, 31)
        Me.btnAddMusic.TabIndex = 11
        Me.btnAddMusic.Text = "Add music file"
        Me.btnAddMusic.UseVisualStyleBackColor = False
        '
        'frmKeyboardController
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(727, 540)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.TopPanel)
        Me.Controls.Add(Me.btnChannel)
        Me.Controls.Add(Me.GroupClipEdition)
        Me.Controls.Add(Me.GroupProperties)
        Me.Controls.Add(Me.btnRec)
        Me.Controls.Add(Me.btnSolo)
        Me.Controls.Add(Me.btnMute)
        Me.Controls.Add(Me.btnAddMusic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKeyboardController"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Keyboard Controller"
        Me.TopPanel.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.mnuClearMute.ResumeLayout(False)
        Me.mnuClearSolo.ResumeLayout(False)
        Me.GroupProperties.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.TrkBarVoiceRemoval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage7.ResumeLayout(False)
        Me.GroupClipEdition.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.mnuParentChannelSelect.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
