Imports NormeDor
Imports DalneZo.MIDI
Imports DalneZo.WMF
Imports DravaTix.Definitions
Imports DravaTix.Accessibility
Imports TrackEditor.Definitions
Imports DalneZo.Definitions
Imports DalneZo.Common
Imports DalneZo.Speech
Imports System.Windows.Forms
Imports BriteRel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
	Public WithEvents mainMenu As System.Windows.Forms.MenuStrip
	Public WithEvents mnuEdit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator1000 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuUndoLabel As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuNudgeRight As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuChannels As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuInstruments As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ShowColorsPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuShowKeyController As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDonate As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLoad As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPasteClipsAtCursor As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPasteClipsAtOriginalPos As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuBackupProject As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolBarImageList As System.Windows.Forms.ImageList
    Public WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuFind As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuReplace As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents LightBulbImageList As System.Windows.Forms.ImageList
    Public WithEvents mnuCurrentVST As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuPrevious As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNext As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents UncompressRAR As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStartScanVSTs As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuScanVSTfromCOMparts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuEditCOMFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuEditShortcuts As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuGraphicalSettings As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuResetToolBar As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuLogFiles As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuZoomIn As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuZoomOut As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuMarkers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuProjectSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuSelectPrevChannelCTRL_SHIFT_UP As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuNudgeLeft As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuSplit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSplitOnBeat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnuWebPage As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuDeleteSelectedMarker As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddMarker As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPlay As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuRecord As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnu14 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu3 As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuZoomFitSelection As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAudioEngine As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAutoSave As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSnapToBeat As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFollowPlayingCursor As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Public WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Public WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Public WithEvents EditToolBarPopupMenu As System.Windows.Forms.ContextMenuStrip
    Public WithEvents mnuEditToolBar As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuShowColorsPanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuResetLayout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ShowPianoKeyboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuInputDevices As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAddMidiChannel As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuSelectNextChannelCTRL_SHIFT_DOWN As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuPluginsDebug As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuBuySerialKey As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mainBar As BriteRel.ToolBarPanel
    Friend WithEvents mnuAddMusicChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuExportTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoomInHz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuZoomOutHz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddAudioChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMetronom_Tempo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddAuxiliar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddSubGroup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAudioSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowFilterList As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDebugMessages As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TestToolsMenu As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents mnuSourceCode As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Public WithEvents cbCLIP_Copy_Freq_Up As BriteRel.CheckButton
    Public WithEvents chb_CLIP_Copy_Freq_Down As BriteRel.CheckButton
    Public WithEvents cbCLIP_Copy_Gain_Up As BriteRel.CheckButton
    Public WithEvents cbCLIP_Copy_Gain_Down As BriteRel.CheckButton
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents Label51 As System.Windows.Forms.Label
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents Label55 As System.Windows.Forms.Label
    Public WithEvents btnCLIP_CopyGain As System.Windows.Forms.Button
    Public WithEvents btnCLIP_CopyShape As System.Windows.Forms.Button
    Public WithEvents btnCLIP_Default As System.Windows.Forms.Button
    Public WithEvents btnCLIP_CopyGainCurrent As System.Windows.Forms.Button
    Public WithEvents btnCLIP_CopyFrequency As System.Windows.Forms.Button
    Public WithEvents btnCLIP_CopyFXCurrent As System.Windows.Forms.Button
    Public WithEvents btnCLIP_CopyEQFX As System.Windows.Forms.Button
    Public WithEvents btnCLIP_AICostum1 As System.Windows.Forms.Button
    Public WithEvents btnCLIP_AICostum2 As System.Windows.Forms.Button
    Public WithEvents btnCLIP_AICostum3 As System.Windows.Forms.Button
    Public WithEvents btnCLIP_AITransferGain As System.Windows.Forms.Button
    Friend WithEvents mnuShowUserControlPlaceHolders As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnTestFastBounce As System.Windows.Forms.Button
    Friend WithEvents mnuPauseMusic_VideoSync As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuBuy_Min As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuShowMainVolume As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplyhypertuneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FHTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAutoTime As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_PauseKeyboardControllerWinOnPlay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMIDIDEVICES As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerPlaycursor As System.Windows.Forms.Timer
    Friend WithEvents BuyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuMarkAsDefect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddRecordingChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigurationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuShowBottomPanel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tmrCursor As System.Windows.Forms.Timer
    Friend WithEvents FXPanel1 As System.Windows.Forms.Panel
    Public WithEvents Panel2 As System.Windows.Forms.Panel
    Public WithEvents TabControl1 As System.Windows.Forms.TabControl
    Public WithEvents tabPluginsFavorite As System.Windows.Forms.TabPage
    Public WithEvents tabPlugins_All As System.Windows.Forms.TabPage
    Public WithEvents TabSelectedFX As System.Windows.Forms.TabPage
    Public WithEvents TabPage4 As System.Windows.Forms.TabPage
    Public WithEvents btnShowEQTab As System.Windows.Forms.Button


    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLoad = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRecent = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuImportData = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProjectTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCleanUp = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUndo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRedo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPasteAt = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSelect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectNone = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSelectFromTo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddMusicChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddRecordingChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddAudioChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddAuxiliar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddSubGroup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddMidiChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddMain = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuInstruments = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRemoveVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVideoVIew = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVideoView_Snapshotbar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVideoView_Video = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConfiguration = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAudioInput = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMultipleInputs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVSTPlugins = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuKeyboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpaceKey = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpcOpt0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpcOpt1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSpcOpt2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWindow = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuKeyboardController = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuShortCuts = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuWebsite = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuBuy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.DebugMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetTimeSignatureMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetTempoMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DivBy0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mainBar = New BriteRel.ToolBarPanel()
        Me.btnRewind = New System.Windows.Forms.ToolStripButton()
        Me.btnBack = New System.Windows.Forms.ToolStripButton()
        Me.btnStart = New System.Windows.Forms.ToolStripButton()
        Me.btnPause = New System.Windows.Forms.ToolStripButton()
        Me.btnStop = New System.Windows.Forms.ToolStripButton()
        Me.btnForward = New System.Windows.Forms.ToolStripButton()
        Me.btnGoToEnd = New System.Windows.Forms.ToolStripButton()
        Me.btnRecord = New System.Windows.Forms.ToolStripSplitButton()
        Me.mnuBlendRecMode = New DravaTix.ToolStripDetailedMenu()
        Me.mnuPunchInToolStrip = New DravaTix.ToolStripDetailedMenu()
        Me.mnuPunchInwithMute = New DravaTix.ToolStripDetailedMenu()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblPosition = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.btnUndo = New System.Windows.Forms.ToolStripButton()
        Me.btnRedo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnCut = New System.Windows.Forms.ToolStripButton()
        Me.btnCopy = New System.Windows.Forms.ToolStripButton()
        Me.btnPaste = New System.Windows.Forms.ToolStripButton()
        Me.btnDelete = New System.Windows.Forms.ToolStripButton()
        Me.btnSplit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnClipGain = New System.Windows.Forms.ToolStripButton()
        Me.btnMoveEvLeft = New System.Windows.Forms.ToolStripButton()
        Me.btnMoveEvRight = New System.Windows.Forms.ToolStripButton()
        Me.btnAlign = New System.Windows.Forms.ToolStripDropDownButton()
        Me.mnuAlign1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAlign2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAlign3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAlignToClips = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnClearMute = New System.Windows.Forms.ToolStripButton()
        Me.btnClearSolo = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnVolIcon = New System.Windows.Forms.ToolStripButton()
        Me.btnVolume = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnExport = New System.Windows.Forms.ToolStripButton()
        Me.btnLoadAutoTuner = New System.Windows.Forms.ToolStripButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.picBottomPanelVisibleBTN = New System.Windows.Forms.PictureBox()
        Me.TabBottomPanel = New System.Windows.Forms.TabControl()
        Me.TabPageChannel = New System.Windows.Forms.TabPage()
        Me.Panel_ChannelPropertes = New System.Windows.Forms.Panel()
        Me.lblChannelName = New System.Windows.Forms.Label()
        Me.CtrlVolume = New DravaTix.ControlVolume()
        Me.lblVolumeValue = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TrkBarPan = New System.Windows.Forms.TrackBar()
        Me.btnMute = New System.Windows.Forms.Button()
        Me.btnSolo = New System.Windows.Forms.Button()
        Me.btnRecReady = New DravaTix.btnScaledImage()
        Me.lblVoiceRemoval = New System.Windows.Forms.Label()
        Me.TrkBarVoiceRemoval = New System.Windows.Forms.TrackBar()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PanelEamEffects = New System.Windows.Forms.Panel()
        Me.GfEffectPanel1 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel2 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel3 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel4 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel5 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel6 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel7 = New BriteRel.GFEffectPanel()
        Me.GfEffectPanel8 = New BriteRel.GFEffectPanel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NoiseGateButton1 = New System.Windows.Forms.RadioButton()
        Me.NoiseGateButton2 = New System.Windows.Forms.RadioButton()
        Me.NoiseGateButton3 = New System.Windows.Forms.RadioButton()
        Me.NoiseGateButton4 = New System.Windows.Forms.RadioButton()
        Me.NoiseGateButton5 = New System.Windows.Forms.RadioButton()
        Me.lblEQ = New System.Windows.Forms.Label()
        Me.PanelEQButtons = New System.Windows.Forms.Panel()
        Me.EQButton1 = New System.Windows.Forms.RadioButton()
        Me.EQButton2 = New System.Windows.Forms.RadioButton()
        Me.EQButton3 = New System.Windows.Forms.RadioButton()
        Me.EQButton4 = New System.Windows.Forms.RadioButton()
        Me.EQButton5 = New System.Windows.Forms.RadioButton()
        Me.EQButton6 = New System.Windows.Forms.RadioButton()
        Me.EQButton7 = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.FxTreeView = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSaveEffects = New System.Windows.Forms.Button()
        Me.btnLockFX = New System.Windows.Forms.Button()
        Me.lblLocked = New System.Windows.Forms.Label()
        Me.fxCheck = New System.Windows.Forms.PictureBox()
        Me.fxViewActive = New System.Windows.Forms.LinkLabel()
        Me.fxContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.FxViewMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabPageMusic = New System.Windows.Forms.TabPage()
        Me.MusicEventsView1 = New System.Windows.Forms.ListView()
        Me.ColumnHeaderTime = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeaderTitle = New System.Windows.Forms.ColumnHeader()
        Me.btnChnTAB_AddMusicFile = New System.Windows.Forms.Button()
        Me.TabAddMusic = New System.Windows.Forms.TabPage()
        Me.TabClipProperties = New System.Windows.Forms.TabPage()
        Me.lblSelectedClip = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.FxCheckedListBox = New DravaTix.ListViewEX()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.btnClipAddFX = New System.Windows.Forms.Button()
        Me.ContextMnuAddClipFX = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClipFXNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRemoveClipFX = New System.Windows.Forms.Button()
        Me.ContextMenuClipFXRClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuClipfxShowEditor = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClipfxSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClipfxCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClipfxPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClipfxSep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuClipfxRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClipFXAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.grpClipGain = New System.Windows.Forms.GroupBox()
        Me.trkClipGain = New System.Windows.Forms.TrackBar()
        Me.txtClipGain = New System.Windows.Forms.TextBox()
        Me.lblClipGainGlobal = New System.Windows.Forms.Label()
        Me.btnClipGainClear = New System.Windows.Forms.Button()
        Me.chkClipMute = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtClipFadeIN = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtClipFadeOUT = New System.Windows.Forms.TextBox()
        Me.PanelClipEQ = New System.Windows.Forms.Panel()
        Me.VScrollEQBand1 = New System.Windows.Forms.VScrollBar()
        Me.VScrollEQBand2 = New System.Windows.Forms.VScrollBar()
        Me.VScrollEQBand3 = New System.Windows.Forms.VScrollBar()
        Me.VScrollEQBand4 = New System.Windows.Forms.VScrollBar()
        Me.VScrollEQBand5 = New System.Windows.Forms.VScrollBar()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.tabDebugPage = New System.Windows.Forms.TabPage()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.txtDebug = New System.Windows.Forms.TextBox()
        Me.txtDebugAdditional = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.frmThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRecReadyActive = New System.Windows.Forms.Timer(Me.components)
        Me.tmrBtnVolIcon = New System.Windows.Forms.Timer(Me.components)
        Me.timerSelectionScroll = New System.Windows.Forms.Timer(Me.components)
        Me.ImageContainer1 = New DravaTix.imageContainer(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.mainBar.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabBottomPanel.SuspendLayout()
        Me.TabPageChannel.SuspendLayout()
        Me.Panel_ChannelPropertes.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPageMusic.SuspendLayout()
        Me.TabClipProperties.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ChannelToolStripMenuItem, Me.mnuInstruments, Me.mnuVideo, Me.mnuOptions, Me.mnuWindow, Me.HelpToolStripMenuItem, Me.DebugMenuItem})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Top
        '
        'File menu
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNew, Me.mnuLoad, Me.mnuRecent, Me.mnuSave, Me.mnuSaveAs, Me.ToolStripMenuItem1, Me.mnuImportData, Me.mnuExportTo, Me.mnuProjectTools, Me.ToolStripMenuItem8, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "&File"
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnuNew.Text = "&New project..."
        Me.mnuLoad.Name = "mnuLoad"
        Me.mnuLoad.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnuLoad.Text = "&Open project..."
        Me.mnuRecent.Name = "mnuRecent"
        Me.mnuRecent.Text = "&Recent projects"
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnuSave.Text = "&Save project"
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Text = "Save project &as..."
        Me.mnuImportData.Name = "mnuImportData"
        Me.mnuImportData.Text = "&Import from another project..."
        Me.mnuExportTo.Name = "mnuExportTo"
        Me.mnuExportTo.Text = "&Export..."
        Me.mnuProjectTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCleanUp})
        Me.mnuProjectTools.Name = "mnuProjectTools"
        Me.mnuProjectTools.Text = "Project &tools"
        Me.mnuCleanUp.Name = "mnuCleanUp"
        Me.mnuCleanUp.Text = "&Clean up unused files..."
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'Edit menu
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUndo, Me.mnuRedo, Me.ToolStripMenuItem6, Me.mnuCut, Me.mnuCopy, Me.mnuPaste, Me.mnuPasteAt, Me.mnuDelete, Me.ToolStripMenuItem7, Me.mnuSelect})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Text = "&Edit"
        Me.mnuUndo.Name = "mnuUndo"
        Me.mnuUndo.Text = "Undo"
        Me.mnuRedo.Name = "mnuRedo"
        Me.mnuRedo.Text = "Redo"
        Me.mnuCut.Name = "mnuCut"
        Me.mnuCut.Text = "Cu&t"
        Me.mnuCopy.Name = "mnuCopy"
        Me.mnuCopy.Text = "&Copy"
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.Text = "&Paste"
        Me.mnuPasteAt.Name = "mnuPasteAt"
        Me.mnuPasteAt.Text = "Paste &at..."
        Me.mnuDelete.Name = "mnuDelete"
        Me.mnuDelete.Text = "&Delete"
        Me.mnuSelect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectAll, Me.mnuSelectNone, Me.mnuSelectFromTo})
        Me.mnuSelect.Name = "mnuSelect"
        Me.mnuSelect.Text = "&Select"
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.Text = "&All"
        Me.mnuSelectNone.Name = "mnuSelectNone"
        Me.mnuSelectNone.Text = "&None"
        Me.mnuSelectFromTo.Name = "mnuSelectFromTo"
        Me.mnuSelectFromTo.Text = "&From - to..."
        '
        'Channels menu
        '
        Me.ChannelToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddMusicChannel, Me.mnuAddRecordingChannel, Me.mnuAddAudioChannel, Me.mnuAddAuxiliar, Me.mnuAddSubGroup, Me.mnuAddMidiChannel, Me.mnuAddMain, Me.ToolStripSeparator1})
        Me.ChannelToolStripMenuItem.Name = "ChannelToolStripMenuItem"
        Me.ChannelToolStripMenuItem.Text = "&Channels"
        Me.mnuAddMusicChannel.Name = "mnuAddMusicChannel"
        Me.mnuAddMusicChannel.Text = "Add &music channel"
        Me.mnuAddRecordingChannel.Name = "mnuAddRecordingChannel"
        Me.mnuAddRecordingChannel.Text = "Add &recording channel"
        Me.mnuAddAudioChannel.Name = "mnuAddAudioChannel"
        Me.mnuAddAudioChannel.Text = "Add &audio channel"
        Me.mnuAddAuxiliar.Name = "mnuAddAuxiliar"
        Me.mnuAddAuxiliar.Text = "Add au&xiliar channel"
        Me.mnuAddSubGroup.Name = "mnuAddSubGroup"
        Me.mnuAddSubGroup.Text = "Add &sub group"
        Me.mnuAddMidiChannel.Name = "mnuAddMidiChannel"
        Me.mnuAddMidiChannel.Text = "Add M&IDI channel"
        Me.mnuAddMain.Name = "mnuAddMain"
        Me.mnuAddMain.Text = "Add ma&in channel"
        Me.mnuInstruments.Name = "mnuInstruments"
        Me.mnuInstruments.Text = "&Instruments"
        '
        'Video menu
        '
        Me.mnuVideo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAddVideo, Me.mnuRemoveVideo, Me.ToolStripMenuItem11, Me.mnuVideoVIew})
        Me.mnuVideo.Name = "mnuVideo"
        Me.mnuVideo.Text = "&Video"
        Me.mnuAddVideo.Name = "mnuAddVideo"
        Me.mnuAddVideo.Text = "&Add video..."
        Me.mnuRemoveVideo.Name = "mnuRemoveVideo"
        Me.mnuRemoveVideo.Text = "&Remove video"
        Me.mnuVideoVIew.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVideoView_Snapshotbar, Me.mnuVideoView_Video})
        Me.mnuVideoVIew.Name = "mnuVideoVIew"
        Me.mnuVideoVIew.Text = "&View"
        Me.mnuVideoView_Snapshotbar.Name = "mnuVideoView_Snapshotbar"
        Me.mnuVideoView_Snapshotbar.Text = "&Snapshot bar"
        Me.mnuVideoView_Video.Name = "mnuVideoView_Video"
        Me.mnuVideoView_Video.Text = "&Video window"
        '
        'Options menu
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConfiguration, Me.mnuAudioInput, Me.mnuMultipleInputs, Me.mnuVSTPlugins, Me.mnuKeyboard})
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Text = "&Options"
        Me.mnuConfiguration.Name = "mnuConfiguration"
        Me.mnuConfiguration.Text = "&Configuration..."
        Me.mnuAudioInput.Name = "mnuAudioInput"
        Me.mnuAudioInput.Text = "Audio &input..."
        Me.mnuMultipleInputs.Name = "mnuMultipleInputs"
        Me.mnuMultipleInputs.Text = "&Multiple inputs"
        Me.mnuVSTPlugins.Name = "mnuVSTPlugins"
        Me.mnuVSTPlugins.Text = "&Plug-ins..."
        Me.mnuKeyboard.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSpaceKey})
        Me.mnuKeyboard.Name = "mnuKeyboard"
        Me.mnuKeyboard.Text = "&Keyboard"
        Me.mnuSpaceKey.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSpcOpt0, Me.mnuSpcOpt1, Me.mnuSpcOpt2})
        Me.mnuSpaceKey.Name = "mnuSpaceKey"
        Me.mnuSpaceKey.Text = "&Space key while playing"
        Me.mnuSpcOpt0.Name = "mnuSpcOpt0"
        Me.mnuSpcOpt0.Text = "Pause"
        Me.mnuSpcOpt1.Name = "mnuSpcOpt1"
        Me.mnuSpcOpt1.Text = "Stop"
        Me.mnuSpcOpt2.Name = "mnuSpcOpt2"
        Me.mnuSpcOpt2.Text = "Stop when recording, else pause"
        '
        'Window menu
        '
        Me.mnuWindow.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuKeyboardController})
        Me.mnuWindow.Name = "mnuWindow"
        Me.mnuWindow.Text = "&Window"
        Me.mnuKeyboardController.Name = "mnuKeyboardController"
        Me.mnuKeyboardController.Text = "&Keyboard controller"
        '
        'Help menu
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelp, Me.mnuShortCuts, Me.mnuWebsite, Me.ToolStripMenuItem10, Me.mnuBuy, Me.mnuAbout})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Text = "&Help"
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.mnuHelp.Text = "&Help"
        Me.mnuShortCuts.Name = "mnuShortCuts"
        Me.mnuShortCuts.Text = "&Keyboard shortcuts"
        Me.mnuWebsite.Name = "mnuWebsite"
        Me.mnuWebsite.Text = "&Forum"
        Me.mnuBuy.Name = "mnuBuy"
        Me.mnuBuy.Text = "&Buy..."
        Me.mnuAbout.Name = "mnuAbout"
        Me.mnuAbout.Text = "&About..."
        Me.DebugMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetTimeSignatureMenuItem, Me.SetTempoMenuItem, Me.DivBy0ToolStripMenuItem})
        Me.DebugMenuItem.Name = "DebugMenuItem"
        Me.DebugMenuItem.Text = "Debug"
        Me.SetTimeSignatureMenuItem.Name = "SetTimeSignatureMenuItem"
        Me.SetTimeSignatureMenuItem.Text = "Set time signature"
        Me.SetTempoMenuItem.Name = "SetTempoMenuItem"
        Me.SetTempoMenuItem.Text = "Set tempo"
        Me.DivBy0ToolStripMenuItem.Name = "DivBy0ToolStripMenuItem"
        Me.DivBy0ToolStripMenuItem.Text = "Division by 0"
        '
        'mainBar
        '
        Me.mainBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnRewind, Me.btnBack, Me.btnStart, Me.btnPause, Me.btnStop, Me.btnForward, Me.btnGoToEnd, Me.btnRecord, Me.ToolStripSeparator5, Me.lblPosition, Me.ToolStripSeparator6, Me.btnSave, Me.btnUndo, Me.btnRedo, Me.ToolStripSeparator7, Me.btnCut, Me.btnCopy, Me.btnPaste, Me.btnDelete, Me.btnSplit, Me.ToolStripSeparator8, Me.btnClipGain, Me.btnMoveEvLeft, Me.btnMoveEvRight, Me.btnAlign, Me.ToolStripSeparator9, Me.btnClearMute, Me.btnClearSolo, Me.ToolStripSeparator10, Me.btnVolIcon, Me.btnVolume, Me.ToolStripSeparator11, Me.btnExport, Me.btnLoadAutoTuner})
        Me.mainBar.Name = "mainBar"
        Me.mainBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnRewind.Name = "btnRewind"
        Me.btnRewind.Text = "|<"
        Me.btnRewind.ToolTipText = "Rewind"
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Text = "<<"
        Me.btnBack.ToolTipText = "Back 5 seconds"
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Text = "Play"
        Me.btnPause.Name = "btnPause"
        Me.btnPause.Text = "Pause"
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Text = "Stop"
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Text = ">>"
        Me.btnForward.ToolTipText = "Forward 5 seconds"
        Me.btnGoToEnd.Name = "btnGoToEnd"
        Me.btnGoToEnd.Text = ">|"
        Me.btnGoToEnd.ToolTipText = "Go to end"
        Me.btnRecord.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBlendRecMode, Me.mnuPunchInToolStrip, Me.mnuPunchInwithMute})
        Me.btnRecord.Name = "btnRecord"
        Me.btnRecord.Text = "Record"
        Me.mnuBlendRecMode.Name = "mnuBlendRecMode"
        Me.mnuBlendRecMode.Title = "Overlap"
        Me.mnuBlendRecMode.Text = "New recordings are laid over the clips already there"
        Me.mnuPunchInToolStrip.Name = "mnuPunchInToolStrip"
        Me.mnuPunchInToolStrip.Title = "Punch in"
        Me.mnuPunchInToolStrip.Text = "New recordings replace the clips they cover"
        Me.mnuPunchInwithMute.Name = "mnuPunchInwithMute"
        Me.mnuPunchInwithMute.Title = "Punch in with mute"
        Me.mnuPunchInwithMute.Text = "As punch in, with the channel muted until recording starts"
        Me.lblPosition.AutoSize = False
        Me.lblPosition.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Size = New System.Drawing.Size(120, 22)
        Me.lblPosition.Text = "00:00.000"
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Text = "Save"
        Me.btnUndo.Enabled = False
        Me.btnUndo.Name = "btnUndo"
        Me.btnUndo.Text = "Undo"
        Me.btnRedo.Enabled = False
        Me.btnRedo.Name = "btnRedo"
        Me.btnRedo.Text = "Redo"
        Me.btnCut.Name = "btnCut"
        Me.btnCut.Text = "Cut"
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Text = "Copy"
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Text = "Paste"
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Text = "Delete"
        Me.btnSplit.Name = "btnSplit"
        Me.btnSplit.Text = "Split"
        Me.btnClipGain.Name = "btnClipGain"
        Me.btnClipGain.Text = "Gain"
        Me.btnClipGain.ToolTipText = "Clip gain"
        Me.btnMoveEvLeft.Name = "btnMoveEvLeft"
        Me.btnMoveEvLeft.Text = "<|"
        Me.btnMoveEvLeft.ToolTipText = "Move the selected clips to the clip on their left"
        Me.btnMoveEvRight.Name = "btnMoveEvRight"
        Me.btnMoveEvRight.Text = "|>"
        Me.btnMoveEvRight.ToolTipText = "Move the selected clips to the clip on their right"
        Me.btnAlign.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAlign1, Me.mnuAlign2, Me.mnuAlign3, Me.mnuSeparator3, Me.mnuAlignToClips})
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Text = "Align"
        Me.mnuAlign1.Name = "mnuAlign1"
        Me.mnuAlign1.Tag = "0"
        Me.mnuAlign1.Text = "No grid"
        Me.mnuAlign2.Name = "mnuAlign2"
        Me.mnuAlign2.Tag = "0.5"
        Me.mnuAlign2.Text = "Half a second"
        Me.mnuAlign3.Name = "mnuAlign3"
        Me.mnuAlign3.Tag = "1"
        Me.mnuAlign3.Text = "One second"
        Me.mnuAlignToClips.Name = "mnuAlignToClips"
        Me.mnuAlignToClips.Text = "Align to clips"
        Me.btnClearMute.Name = "btnClearMute"
        Me.btnClearMute.Text = "Clear mute"
        Me.btnClearSolo.Name = "btnClearSolo"
        Me.btnClearSolo.Text = "Clear solo"
        Me.btnVolIcon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVolIcon.Name = "btnVolIcon"
        Me.btnVolIcon.ToolTipText = "Click: mute or unmute. Double click: volume"
        Me.btnVolume.Name = "btnVolume"
        Me.btnVolume.Text = "100%"
        Me.btnVolume.Visible = False
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Text = "Export"
        Me.btnLoadAutoTuner.Name = "btnLoadAutoTuner"
        Me.btnLoadAutoTuner.Text = "Auto tune"
        '
        'Panel1 (bottom panel; Tag = its shown height, unscaled)
        '
        Me.Panel1.Controls.Add(Me.picBottomPanelVisibleBTN)
        Me.Panel1.Controls.Add(Me.TabBottomPanel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1100, 250)
        Me.Panel1.Tag = "250"
        Me.picBottomPanelVisibleBTN.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picBottomPanelVisibleBTN.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.picBottomPanelVisibleBTN.Location = New System.Drawing.Point(994, 1)
        Me.picBottomPanelVisibleBTN.Name = "picBottomPanelVisibleBTN"
        Me.picBottomPanelVisibleBTN.Size = New System.Drawing.Size(100, 19)
        Me.TabBottomPanel.Controls.Add(Me.TabPageChannel)
        Me.TabBottomPanel.Controls.Add(Me.TabPageMusic)
        Me.TabBottomPanel.Controls.Add(Me.TabAddMusic)
        Me.TabBottomPanel.Controls.Add(Me.TabClipProperties)
        Me.TabBottomPanel.Controls.Add(Me.tabDebugPage)
        Me.TabBottomPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabBottomPanel.Name = "TabBottomPanel"
        Me.TabBottomPanel.SelectedIndex = 0
        '
        'TabPageChannel
        '
        Me.TabPageChannel.Controls.Add(Me.Panel_ChannelPropertes)
        Me.TabPageChannel.Name = "TabPageChannel"
        Me.TabPageChannel.Text = "Channel"
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblChannelName)
        Me.Panel_ChannelPropertes.Controls.Add(Me.CtrlVolume)
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblVolumeValue)
        Me.Panel_ChannelPropertes.Controls.Add(Me.Label5)
        Me.Panel_ChannelPropertes.Controls.Add(Me.TrkBarPan)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnMute)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnSolo)
        Me.Panel_ChannelPropertes.Controls.Add(Me.btnRecReady)
        Me.Panel_ChannelPropertes.Controls.Add(Me.lblVoiceRemoval)
        Me.Panel_ChannelPropertes.Controls.Add(Me.TrkBarVoiceRemoval)
        Me.Panel_ChannelPropertes.Controls.Add(Me.TabControl2)
        Me.Panel_ChannelPropertes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_ChannelPropertes.Name = "Panel_ChannelPropertes"
        Me.lblChannelName.AutoEllipsis = True
        Me.lblChannelName.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblChannelName.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblChannelName.Location = New System.Drawing.Point(8, 6)
        Me.lblChannelName.Name = "lblChannelName"
        Me.lblChannelName.Size = New System.Drawing.Size(230, 20)
        Me.CtrlVolume.Location = New System.Drawing.Point(10, 32)
        Me.CtrlVolume.Maximum = 6
        Me.CtrlVolume.Minimum = -60
        Me.CtrlVolume.Name = "CtrlVolume"
        Me.CtrlVolume.Size = New System.Drawing.Size(36, 160)
        Me.lblVolumeValue.Location = New System.Drawing.Point(2, 194)
        Me.lblVolumeValue.Name = "lblVolumeValue"
        Me.lblVolumeValue.Size = New System.Drawing.Size(56, 16)
        Me.lblVolumeValue.Text = "0.0 dB"
        Me.lblVolumeValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(60, 38)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Pan"
        Me.TrkBarPan.AutoSize = False
        Me.TrkBarPan.LargeChange = 10
        Me.TrkBarPan.Location = New System.Drawing.Point(90, 32)
        Me.TrkBarPan.Maximum = 200
        Me.TrkBarPan.Name = "TrkBarPan"
        Me.TrkBarPan.Size = New System.Drawing.Size(150, 30)
        Me.TrkBarPan.TickFrequency = 50
        Me.TrkBarPan.Value = 100
        Me.btnMute.Location = New System.Drawing.Point(60, 72)
        Me.btnMute.Name = "btnMute"
        Me.btnMute.Size = New System.Drawing.Size(56, 26)
        Me.btnMute.Text = "Mute"
        Me.btnSolo.Location = New System.Drawing.Point(120, 72)
        Me.btnSolo.Name = "btnSolo"
        Me.btnSolo.Size = New System.Drawing.Size(56, 26)
        Me.btnSolo.Text = "Solo"
        Me.btnRecReady.Location = New System.Drawing.Point(180, 72)
        Me.btnRecReady.Name = "btnRecReady"
        Me.btnRecReady.Size = New System.Drawing.Size(62, 26)
        Me.btnRecReady.Tag = ""
        Me.btnRecReady.Text = "Rec"
        Me.lblVoiceRemoval.AutoSize = True
        Me.lblVoiceRemoval.Location = New System.Drawing.Point(60, 112)
        Me.lblVoiceRemoval.Name = "lblVoiceRemoval"
        Me.lblVoiceRemoval.Text = "Voice removal"
        Me.TrkBarVoiceRemoval.AutoSize = False
        Me.TrkBarVoiceRemoval.Location = New System.Drawing.Point(60, 130)
        Me.TrkBarVoiceRemoval.Maximum = 100
        Me.TrkBarVoiceRemoval.Name = "TrkBarVoiceRemoval"
        Me.TrkBarVoiceRemoval.Size = New System.Drawing.Size(182, 30)
        Me.TrkBarVoiceRemoval.TickFrequency = 25
        Me.TabControl2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.Controls.Add(Me.TabPage2)
        Me.TabControl2.Location = New System.Drawing.Point(250, 2)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(832, 212)
        '
        'TabPage1: quick effects (PanelEamEffects holds only effect panels, Tag = built-in effect name),
        'noise gate and EQ presets (Tag = preset file, "" = none, ":custom:" = the channel's own)
        '
        Me.TabPage1.Controls.Add(Me.PanelEamEffects)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.lblEQ)
        Me.TabPage1.Controls.Add(Me.PanelEQButtons)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Text = "Quick effects"
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel1)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel2)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel3)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel4)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel5)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel6)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel7)
        Me.PanelEamEffects.Controls.Add(Me.GfEffectPanel8)
        Me.PanelEamEffects.Location = New System.Drawing.Point(2, 2)
        Me.PanelEamEffects.Name = "PanelEamEffects"
        Me.PanelEamEffects.Size = New System.Drawing.Size(740, 96)
        Me.GfEffectPanel1.Location = New System.Drawing.Point(2, 2)
        Me.GfEffectPanel1.Name = "GfEffectPanel1"
        Me.GfEffectPanel1.Tag = "Compressor"
        Me.GfEffectPanel2.Location = New System.Drawing.Point(186, 2)
        Me.GfEffectPanel2.Name = "GfEffectPanel2"
        Me.GfEffectPanel2.Tag = "Reverb"
        Me.GfEffectPanel3.Location = New System.Drawing.Point(370, 2)
        Me.GfEffectPanel3.Name = "GfEffectPanel3"
        Me.GfEffectPanel3.Tag = "Delay"
        Me.GfEffectPanel4.Location = New System.Drawing.Point(554, 2)
        Me.GfEffectPanel4.Name = "GfEffectPanel4"
        Me.GfEffectPanel4.Tag = "Chorus"
        Me.GfEffectPanel5.Location = New System.Drawing.Point(2, 48)
        Me.GfEffectPanel5.Name = "GfEffectPanel5"
        Me.GfEffectPanel5.Tag = "Flanger"
        Me.GfEffectPanel6.Location = New System.Drawing.Point(186, 48)
        Me.GfEffectPanel6.Name = "GfEffectPanel6"
        Me.GfEffectPanel6.Tag = "Saturation FX"
        Me.GfEffectPanel7.Location = New System.Drawing.Point(370, 48)
        Me.GfEffectPanel7.Name = "GfEffectPanel7"
        Me.GfEffectPanel7.Tag = "AmpSim FX"
        Me.GfEffectPanel8.Location = New System.Drawing.Point(554, 48)
        Me.GfEffectPanel8.Name = "GfEffectPanel8"
        Me.GfEffectPanel8.Tag = "Stereo Imager"
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton1)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton2)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton3)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton4)
        Me.GroupBox1.Controls.Add(Me.NoiseGateButton5)
        Me.GroupBox1.Location = New System.Drawing.Point(4, 100)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 44)
        Me.GroupBox1.Text = "Noise gate"
        Me.NoiseGateButton1.Location = New System.Drawing.Point(8, 18)
        Me.NoiseGateButton1.Name = "NoiseGateButton1"
        Me.NoiseGateButton1.Size = New System.Drawing.Size(56, 20)
        Me.NoiseGateButton1.Tag = ""
        Me.NoiseGateButton1.Text = "None"
        Me.NoiseGateButton2.Location = New System.Drawing.Point(68, 18)
        Me.NoiseGateButton2.Name = "NoiseGateButton2"
        Me.NoiseGateButton2.Size = New System.Drawing.Size(56, 20)
        Me.NoiseGateButton2.Tag = "low.preset"
        Me.NoiseGateButton2.Text = "Low"
        Me.NoiseGateButton3.Location = New System.Drawing.Point(128, 18)
        Me.NoiseGateButton3.Name = "NoiseGateButton3"
        Me.NoiseGateButton3.Size = New System.Drawing.Size(60, 20)
        Me.NoiseGateButton3.Tag = "medium.preset"
        Me.NoiseGateButton3.Text = "Med"
        Me.NoiseGateButton4.Location = New System.Drawing.Point(192, 18)
        Me.NoiseGateButton4.Name = "NoiseGateButton4"
        Me.NoiseGateButton4.Size = New System.Drawing.Size(56, 20)
        Me.NoiseGateButton4.Tag = "high.preset"
        Me.NoiseGateButton4.Text = "High"
        Me.NoiseGateButton5.Location = New System.Drawing.Point(252, 18)
        Me.NoiseGateButton5.Name = "NoiseGateButton5"
        Me.NoiseGateButton5.Size = New System.Drawing.Size(70, 20)
        Me.NoiseGateButton5.Tag = ":custom:"
        Me.NoiseGateButton5.Text = "Custom"
        Me.lblEQ.AutoSize = True
        Me.lblEQ.Location = New System.Drawing.Point(342, 106)
        Me.lblEQ.Name = "lblEQ"
        Me.lblEQ.Text = "EQ"
        Me.PanelEQButtons.Controls.Add(Me.EQButton1)
        Me.PanelEQButtons.Controls.Add(Me.EQButton2)
        Me.PanelEQButtons.Controls.Add(Me.EQButton3)
        Me.PanelEQButtons.Controls.Add(Me.EQButton4)
        Me.PanelEQButtons.Controls.Add(Me.EQButton5)
        Me.PanelEQButtons.Controls.Add(Me.EQButton6)
        Me.PanelEQButtons.Controls.Add(Me.EQButton7)
        Me.PanelEQButtons.Location = New System.Drawing.Point(340, 120)
        Me.PanelEQButtons.Name = "PanelEQButtons"
        Me.PanelEQButtons.Size = New System.Drawing.Size(480, 24)
        Me.EQButton1.Location = New System.Drawing.Point(2, 2)
        Me.EQButton1.Name = "EQButton1"
        Me.EQButton1.Size = New System.Drawing.Size(56, 20)
        Me.EQButton1.Tag = ""
        Me.EQButton1.Text = "None"
        Me.EQButton2.Location = New System.Drawing.Point(60, 2)
        Me.EQButton2.Name = "EQButton2"
        Me.EQButton2.Size = New System.Drawing.Size(60, 20)
        Me.EQButton2.Tag = "bass.preset"
        Me.EQButton2.Text = "Bass"
        Me.EQButton3.Location = New System.Drawing.Point(122, 2)
        Me.EQButton3.Name = "EQButton3"
        Me.EQButton3.Size = New System.Drawing.Size(66, 20)
        Me.EQButton3.Tag = "treble.preset"
        Me.EQButton3.Text = "Treble"
        Me.EQButton4.Location = New System.Drawing.Point(190, 2)
        Me.EQButton4.Name = "EQButton4"
        Me.EQButton4.Size = New System.Drawing.Size(60, 20)
        Me.EQButton4.Tag = "voice.preset"
        Me.EQButton4.Text = "Voice"
        Me.EQButton5.Location = New System.Drawing.Point(252, 2)
        Me.EQButton5.Name = "EQButton5"
        Me.EQButton5.Size = New System.Drawing.Size(60, 20)
        Me.EQButton5.Tag = "warm.preset"
        Me.EQButton5.Text = "Warm"
        Me.EQButton6.Location = New System.Drawing.Point(314, 2)
        Me.EQButton6.Name = "EQButton6"
        Me.EQButton6.Size = New System.Drawing.Size(66, 20)
        Me.EQButton6.Tag = "bright.preset"
        Me.EQButton6.Text = "Bright"
        Me.EQButton7.Location = New System.Drawing.Point(382, 2)
        Me.EQButton7.Name = "EQButton7"
        Me.EQButton7.Size = New System.Drawing.Size(70, 20)
        Me.EQButton7.Tag = ":custom:"
        Me.EQButton7.Text = "Custom"
        '
        'TabPage2: effect templates
        '
        Me.TabPage2.Controls.Add(Me.FxTreeView)
        Me.TabPage2.Controls.Add(Me.btnSaveEffects)
        Me.TabPage2.Controls.Add(Me.btnLockFX)
        Me.TabPage2.Controls.Add(Me.lblLocked)
        Me.TabPage2.Controls.Add(Me.fxCheck)
        Me.TabPage2.Controls.Add(Me.fxViewActive)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Text = "Effects"
        Me.FxTreeView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FxTreeView.ImageList = Me.ImageList1
        Me.FxTreeView.Location = New System.Drawing.Point(4, 4)
        Me.FxTreeView.Name = "FxTreeView"
        Me.FxTreeView.Size = New System.Drawing.Size(420, 176)
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.btnSaveEffects.Location = New System.Drawing.Point(432, 4)
        Me.btnSaveEffects.Name = "btnSaveEffects"
        Me.btnSaveEffects.Size = New System.Drawing.Size(140, 26)
        Me.btnSaveEffects.Text = "Save effects..."
        Me.btnLockFX.Location = New System.Drawing.Point(432, 36)
        Me.btnLockFX.Name = "btnLockFX"
        Me.btnLockFX.Size = New System.Drawing.Size(140, 26)
        Me.btnLockFX.Text = "Lock"
        Me.lblLocked.AutoSize = True
        Me.lblLocked.Location = New System.Drawing.Point(432, 68)
        Me.lblLocked.Name = "lblLocked"
        Me.lblLocked.Visible = False
        Me.lblLocked.Text = "Locked"
        Me.fxCheck.Location = New System.Drawing.Point(432, 100)
        Me.fxCheck.Name = "fxCheck"
        Me.fxCheck.Size = New System.Drawing.Size(16, 16)
        Me.fxCheck.Visible = False
        Me.fxViewActive.AutoSize = True
        Me.fxViewActive.Location = New System.Drawing.Point(452, 100)
        Me.fxViewActive.Name = "fxViewActive"
        Me.fxViewActive.Text = "Active effects"
        Me.fxContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FxViewMenuToolStripMenuItem, Me.ToolStripMenuItem9})
        Me.fxContextMenu.Name = "fxContextMenu"
        Me.FxViewMenuToolStripMenuItem.Name = "FxViewMenuToolStripMenuItem"
        Me.FxViewMenuToolStripMenuItem.Text = "Effect"
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Text = "Effect"
        '
        'TabPageMusic
        '
        Me.TabPageMusic.Controls.Add(Me.MusicEventsView1)
        Me.TabPageMusic.Controls.Add(Me.btnChnTAB_AddMusicFile)
        Me.TabPageMusic.Name = "TabPageMusic"
        Me.TabPageMusic.Text = "Music"
        Me.MusicEventsView1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MusicEventsView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeaderTime, Me.ColumnHeaderTitle})
        Me.MusicEventsView1.FullRowSelect = True
        Me.MusicEventsView1.HideSelection = False
        Me.MusicEventsView1.Location = New System.Drawing.Point(6, 6)
        Me.MusicEventsView1.Name = "MusicEventsView1"
        Me.MusicEventsView1.Size = New System.Drawing.Size(700, 150)
        Me.MusicEventsView1.View = System.Windows.Forms.View.Details
        Me.ColumnHeaderTime.Text = "Time"
        Me.ColumnHeaderTime.Width = 100
        Me.ColumnHeaderTitle.Text = "Title"
        Me.ColumnHeaderTitle.Width = 560
        Me.btnChnTAB_AddMusicFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnChnTAB_AddMusicFile.Location = New System.Drawing.Point(6, 168)
        Me.btnChnTAB_AddMusicFile.Name = "btnChnTAB_AddMusicFile"
        Me.btnChnTAB_AddMusicFile.Size = New System.Drawing.Size(160, 26)
        Me.btnChnTAB_AddMusicFile.Text = "Add music file..."
        Me.TabAddMusic.Name = "TabAddMusic"
        Me.TabAddMusic.Text = "Add music..."
        '
        'TabClipProperties
        '
        Me.TabClipProperties.Controls.Add(Me.lblSelectedClip)
        Me.TabClipProperties.Controls.Add(Me.Label16)
        Me.TabClipProperties.Controls.Add(Me.FxCheckedListBox)
        Me.TabClipProperties.Controls.Add(Me.btnClipAddFX)
        Me.TabClipProperties.Controls.Add(Me.btnRemoveClipFX)
        Me.TabClipProperties.Controls.Add(Me.grpClipGain)
        Me.TabClipProperties.Controls.Add(Me.chkClipMute)
        Me.TabClipProperties.Controls.Add(Me.GroupBox2)
        Me.TabClipProperties.Controls.Add(Me.PanelClipEQ)
        Me.TabClipProperties.Name = "TabClipProperties"
        Me.TabClipProperties.Text = "Clip"
        Me.lblSelectedClip.AutoEllipsis = True
        Me.lblSelectedClip.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lblSelectedClip.Location = New System.Drawing.Point(6, 6)
        Me.lblSelectedClip.Name = "lblSelectedClip"
        Me.lblSelectedClip.Size = New System.Drawing.Size(240, 20)
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 30)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "Clip effects"
        Me.FxCheckedListBox.AllowDrop = True
        Me.FxCheckedListBox.CheckBoxes = True
        Me.FxCheckedListBox.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.FxCheckedListBox.FullRowSelect = True
        Me.FxCheckedListBox.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.FxCheckedListBox.HideSelection = False
        Me.FxCheckedListBox.Location = New System.Drawing.Point(6, 48)
        Me.FxCheckedListBox.Name = "FxCheckedListBox"
        Me.FxCheckedListBox.Size = New System.Drawing.Size(200, 120)
        Me.FxCheckedListBox.View = System.Windows.Forms.View.Details
        Me.ColumnHeader1.Text = "Effect"
        Me.ColumnHeader1.Width = 172
        Me.btnClipAddFX.ContextMenuStrip = Me.ContextMnuAddClipFX
        Me.btnClipAddFX.Location = New System.Drawing.Point(212, 48)
        Me.btnClipAddFX.Name = "btnClipAddFX"
        Me.btnClipAddFX.Size = New System.Drawing.Size(34, 26)
        Me.btnClipAddFX.Text = "+"
        Me.ContextMnuAddClipFX.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClipFXNew})
        Me.ContextMnuAddClipFX.Name = "ContextMnuAddClipFX"
        Me.mnuClipFXNew.Name = "mnuClipFXNew"
        Me.mnuClipFXNew.Text = "New effect"
        Me.btnRemoveClipFX.Location = New System.Drawing.Point(212, 80)
        Me.btnRemoveClipFX.Name = "btnRemoveClipFX"
        Me.btnRemoveClipFX.Size = New System.Drawing.Size(34, 26)
        Me.btnRemoveClipFX.Text = "-"
        Me.ContextMenuClipFXRClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuClipfxShowEditor, Me.mnuClipfxSep1, Me.mnuClipfxCopy, Me.mnuClipfxPaste, Me.mnuClipfxSep2, Me.mnuClipfxRemove, Me.mnuClipFXAdd})
        Me.ContextMenuClipFXRClick.Name = "ContextMenuClipFXRClick"
        Me.mnuClipfxShowEditor.Name = "mnuClipfxShowEditor"
        Me.mnuClipfxShowEditor.Text = "Show editor"
        Me.mnuClipfxCopy.Name = "mnuClipfxCopy"
        Me.mnuClipfxCopy.Text = "Copy"
        Me.mnuClipfxPaste.Name = "mnuClipfxPaste"
        Me.mnuClipfxPaste.Text = "Paste"
        Me.mnuClipfxRemove.Name = "mnuClipfxRemove"
        Me.mnuClipfxRemove.Text = "Remove"
        Me.mnuClipFXAdd.Name = "mnuClipFXAdd"
        Me.mnuClipFXAdd.Text = "Add effect"
        Me.grpClipGain.Controls.Add(Me.trkClipGain)
        Me.grpClipGain.Controls.Add(Me.txtClipGain)
        Me.grpClipGain.Controls.Add(Me.lblClipGainGlobal)
        Me.grpClipGain.Controls.Add(Me.btnClipGainClear)
        Me.grpClipGain.Location = New System.Drawing.Point(256, 6)
        Me.grpClipGain.Name = "grpClipGain"
        Me.grpClipGain.Size = New System.Drawing.Size(230, 96)
        Me.grpClipGain.Text = "Gain"
        Me.trkClipGain.AutoSize = False
        Me.trkClipGain.LargeChange = 10
        Me.trkClipGain.Location = New System.Drawing.Point(6, 18)
        Me.trkClipGain.Maximum = 60
        Me.trkClipGain.Minimum = -120
        Me.trkClipGain.Name = "trkClipGain"
        Me.trkClipGain.Size = New System.Drawing.Size(216, 30)
        Me.trkClipGain.TickFrequency = 30
        Me.txtClipGain.Location = New System.Drawing.Point(8, 56)
        Me.txtClipGain.Name = "txtClipGain"
        Me.txtClipGain.Size = New System.Drawing.Size(60, 20)
        Me.lblClipGainGlobal.AutoSize = True
        Me.lblClipGainGlobal.Location = New System.Drawing.Point(72, 60)
        Me.lblClipGainGlobal.Name = "lblClipGainGlobal"
        Me.lblClipGainGlobal.Text = "dB"
        Me.btnClipGainClear.Location = New System.Drawing.Point(150, 54)
        Me.btnClipGainClear.Name = "btnClipGainClear"
        Me.btnClipGainClear.Size = New System.Drawing.Size(72, 24)
        Me.btnClipGainClear.Text = "0 dB"
        Me.chkClipMute.Location = New System.Drawing.Point(262, 108)
        Me.chkClipMute.Name = "chkClipMute"
        Me.chkClipMute.Size = New System.Drawing.Size(100, 20)
        Me.chkClipMute.Text = "Mute"
        Me.chkClipMute.ThreeState = True
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.txtClipFadeIN)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.txtClipFadeOUT)
        Me.GroupBox2.Location = New System.Drawing.Point(496, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(190, 80)
        Me.GroupBox2.Text = "Fades (ms)"
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 24)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "Fade in"
        Me.txtClipFadeIN.Location = New System.Drawing.Point(80, 20)
        Me.txtClipFadeIN.Name = "txtClipFadeIN"
        Me.txtClipFadeIN.Size = New System.Drawing.Size(96, 20)
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 52)
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Fade out"
        Me.txtClipFadeOUT.Location = New System.Drawing.Point(80, 48)
        Me.txtClipFadeOUT.Name = "txtClipFadeOUT"
        Me.txtClipFadeOUT.Size = New System.Drawing.Size(96, 20)
        '
        'PanelClipEQ: bars Tag v1-v5, frequency labels Tag f1-f5, gain labels Tag g1-g5
        '
        Me.PanelClipEQ.Controls.Add(Me.VScrollEQBand1)
        Me.PanelClipEQ.Controls.Add(Me.VScrollEQBand2)
        Me.PanelClipEQ.Controls.Add(Me.VScrollEQBand3)
        Me.PanelClipEQ.Controls.Add(Me.VScrollEQBand4)
        Me.PanelClipEQ.Controls.Add(Me.VScrollEQBand5)
        Me.PanelClipEQ.Controls.Add(Me.Label6)
        Me.PanelClipEQ.Controls.Add(Me.Label7)
        Me.PanelClipEQ.Controls.Add(Me.Label8)
        Me.PanelClipEQ.Controls.Add(Me.Label9)
        Me.PanelClipEQ.Controls.Add(Me.Label10)
        Me.PanelClipEQ.Controls.Add(Me.Label11)
        Me.PanelClipEQ.Controls.Add(Me.Label12)
        Me.PanelClipEQ.Controls.Add(Me.Label13)
        Me.PanelClipEQ.Controls.Add(Me.Label14)
        Me.PanelClipEQ.Controls.Add(Me.Label15)
        Me.PanelClipEQ.Location = New System.Drawing.Point(696, 6)
        Me.PanelClipEQ.Name = "PanelClipEQ"
        Me.PanelClipEQ.Size = New System.Drawing.Size(300, 180)
        Me.VScrollEQBand1.Location = New System.Drawing.Point(22, 20)
        Me.VScrollEQBand1.Maximum = 240
        Me.VScrollEQBand1.Name = "VScrollEQBand1"
        Me.VScrollEQBand1.Size = New System.Drawing.Size(17, 120)
        Me.VScrollEQBand1.Tag = "v1"
        Me.VScrollEQBand2.Location = New System.Drawing.Point(82, 20)
        Me.VScrollEQBand2.Maximum = 240
        Me.VScrollEQBand2.Name = "VScrollEQBand2"
        Me.VScrollEQBand2.Size = New System.Drawing.Size(17, 120)
        Me.VScrollEQBand2.Tag = "v2"
        Me.VScrollEQBand3.Location = New System.Drawing.Point(142, 20)
        Me.VScrollEQBand3.Maximum = 240
        Me.VScrollEQBand3.Name = "VScrollEQBand3"
        Me.VScrollEQBand3.Size = New System.Drawing.Size(17, 120)
        Me.VScrollEQBand3.Tag = "v3"
        Me.VScrollEQBand4.Location = New System.Drawing.Point(202, 20)
        Me.VScrollEQBand4.Maximum = 240
        Me.VScrollEQBand4.Name = "VScrollEQBand4"
        Me.VScrollEQBand4.Size = New System.Drawing.Size(17, 120)
        Me.VScrollEQBand4.Tag = "v4"
        Me.VScrollEQBand5.Location = New System.Drawing.Point(262, 20)
        Me.VScrollEQBand5.Maximum = 240
        Me.VScrollEQBand5.Name = "VScrollEQBand5"
        Me.VScrollEQBand5.Size = New System.Drawing.Size(17, 120)
        Me.VScrollEQBand5.Tag = "v5"
        Me.Label6.Location = New System.Drawing.Point(0, 2)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(60, 16)
        Me.Label6.Tag = "f1"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label7.Location = New System.Drawing.Point(60, 2)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.Tag = "f2"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label8.Location = New System.Drawing.Point(120, 2)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(60, 16)
        Me.Label8.Tag = "f3"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label9.Location = New System.Drawing.Point(180, 2)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(60, 16)
        Me.Label9.Tag = "f4"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label10.Location = New System.Drawing.Point(240, 2)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(60, 16)
        Me.Label10.Tag = "f5"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label11.Location = New System.Drawing.Point(0, 144)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 16)
        Me.Label11.Tag = "g1"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label12.Location = New System.Drawing.Point(60, 144)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(60, 16)
        Me.Label12.Tag = "g2"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label13.Location = New System.Drawing.Point(120, 144)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 16)
        Me.Label13.Tag = "g3"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label14.Location = New System.Drawing.Point(180, 144)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 16)
        Me.Label14.Tag = "g4"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label15.Location = New System.Drawing.Point(240, 144)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(60, 16)
        Me.Label15.Tag = "g5"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabDebugPage (removed from the tabs at Load)
        '
        Me.tabDebugPage.Controls.Add(Me.SplitContainer1)
        Me.tabDebugPage.Name = "tabDebugPage"
        Me.tabDebugPage.Text = "Debug"
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Panel1.Controls.Add(Me.txtDebug)
        Me.SplitContainer1.Panel2.Controls.Add(Me.txtDebugAdditional)
        Me.txtDebug.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDebug.Multiline = True
        Me.txtDebug.Name = "txtDebug"
        Me.txtDebug.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDebugAdditional.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtDebugAdditional.Multiline = True
        Me.txtDebugAdditional.Name = "txtDebugAdditional"
        Me.txtDebugAdditional.ScrollBars = System.Windows.Forms.ScrollBars.Both
        '
        'Timers and dialogs
        '
        Me.frmThreadTimer.Enabled = True
        Me.frmThreadTimer.Interval = 50
        Me.TimerRecReadyActive.Enabled = True
        Me.TimerRecReadyActive.Interval = 500
        Me.OpenFileDialog1.Title = "Open project"
        '
        'frmMain
        '
        Me.IsMdiContainer = True
        Me.AllowDrop = True
        Me.KeyPreview = True
        Me.ClientSize = New System.Drawing.Size(1100, 740)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.mainBar)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Easy audio mixer"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.picBottomPanelVisibleBTN.BringToFront()
        '
        'Handlers joined here by name (the code's handlers that carry no Handles clause)
        '
        AddHandler Me.Leave, AddressOf frmMain_Leave
        AddHandler Me.FileToolStripMenuItem.DropDownOpening, AddressOf FileToolStripMenuItem_DropDownOpening
        AddHandler Me.mnuNew.Click, AddressOf NewToolStripMenuItem_Click
        AddHandler Me.mnuLoad.Click, AddressOf mnuOpen_Click
        AddHandler Me.mnuSave.Click, AddressOf btnSave_Click
        AddHandler Me.mnuSaveAs.Click, AddressOf mnuSaveAs_Click
        AddHandler Me.mnuImportData.Click, AddressOf mnuImportData_Click
        AddHandler Me.mnuExportTo.Click, AddressOf mnuExportTo_Click
        AddHandler Me.mnuCleanUp.Click, AddressOf mnuCleanUp_Click
        AddHandler Me.ExitToolStripMenuItem.Click, AddressOf ExitToolStripMenuItem_Click
        AddHandler Me.EditToolStripMenuItem.Click, AddressOf EditToolStripMenuItem_Click
        AddHandler Me.EditToolStripMenuItem.DropDownOpening, AddressOf EditToolStripMenuItem_DropDownOpening
        AddHandler Me.mnuUndo.Click, AddressOf mnuUndo_Click
        AddHandler Me.mnuRedo.Click, AddressOf mnuRedo_Click
        AddHandler Me.mnuCut.Click, AddressOf mnuCut_Click
        AddHandler Me.mnuCopy.Click, AddressOf mnuCopy_Click
        AddHandler Me.mnuPaste.Click, AddressOf mnuPaste_Click
        AddHandler Me.mnuPasteAt.Click, AddressOf mnuPasteAt_Click
        AddHandler Me.mnuDelete.Click, AddressOf mnuDelete_Click
        AddHandler Me.mnuSelectAll.Click, AddressOf mnuSelectAll_Click
        AddHandler Me.mnuSelectNone.Click, AddressOf imnuSelectNone_Click
        AddHandler Me.mnuSelectFromTo.Click, AddressOf mnuSelectFromTo_Click
        AddHandler Me.ChannelToolStripMenuItem.DropDownOpening, AddressOf ChannelToolStripMenuItem_DropDownOpening
        AddHandler Me.mnuAddMusicChannel.Click, AddressOf mnuAddMusicChannel_Click
        AddHandler Me.mnuAddRecordingChannel.Click, AddressOf mnuAddAudioChannel_Click
        AddHandler Me.mnuAddAudioChannel.Click, AddressOf mnuAddAudioChannel_Click
        AddHandler Me.mnuAddAuxiliar.Click, AddressOf mnuAddAuxiliar_Click
        AddHandler Me.mnuAddSubGroup.Click, AddressOf mnuAddSubGroup_Click
        AddHandler Me.mnuAddMidiChannel.Click, AddressOf mnuAddMidiChannel_Click
        AddHandler Me.mnuAddMain.Click, AddressOf mnuAddMain_Click
        AddHandler Me.mnuInstruments.DropDownOpening, AddressOf mnuInstruments_DropDownOpening
        AddHandler Me.mnuVideo.DropDownOpening, AddressOf mnuVideo_DropDownOpening
        AddHandler Me.mnuAddVideo.Click, AddressOf mnuAddVideo_Click
        AddHandler Me.mnuRemoveVideo.Click, AddressOf mnuRemoveVideo_Click
        AddHandler Me.mnuVideoView_Snapshotbar.Click, AddressOf mnuVideoView_Snapshotbar_Click
        AddHandler Me.mnuVideoView_Video.Click, AddressOf mnuVideoView_Video_Click
        AddHandler Me.mnuOptions.DropDownOpening, AddressOf mnuOptions_DropDownOpening
        AddHandler Me.mnuConfiguration.Click, AddressOf ConfigurationToolStripMenuItem_Click
        AddHandler Me.mnuAudioInput.Click, AddressOf InputToolStripMenuItem_Click
        AddHandler Me.mnuMultipleInputs.Click, AddressOf mnuMultipleInputs_Click
        AddHandler Me.mnuVSTPlugins.Click, AddressOf mnuVSTPlugins_Click
        AddHandler Me.mnuSpaceKey.DropDownOpening, AddressOf mnuSpaceKey_DropDownOpening
        AddHandler Me.mnuSpcOpt0.Click, AddressOf mnuSpcOpt_Click
        AddHandler Me.mnuSpcOpt1.Click, AddressOf mnuSpcOpt_Click
        AddHandler Me.mnuSpcOpt2.Click, AddressOf mnuSpcOpt_Click
        AddHandler Me.mnuKeyboardController.Click, AddressOf mnuKeyboardController_Click
        AddHandler Me.mnuHelp.Click, AddressOf mnuHelp_Click
        AddHandler Me.mnuShortCuts.Click, AddressOf mnuShortCuts_Click
        AddHandler Me.mnuWebsite.Click, AddressOf mnuForum_Click
        AddHandler Me.mnuBuy.Click, AddressOf mnuBuy_Click
        AddHandler Me.mnuAbout.Click, AddressOf mnuAbout_Click
        AddHandler Me.SetTimeSignatureMenuItem.Click, AddressOf SetTimeSignatureMenuItem_Click
        AddHandler Me.SetTempoMenuItem.Click, AddressOf SetTempoMenuItem_Click
        AddHandler Me.DivBy0ToolStripMenuItem.Click, AddressOf DivBy0ToolStripMenuItem_Click
        AddHandler Me.btnRewind.Click, AddressOf ibtnRewind_Click
        AddHandler Me.btnBack.Click, AddressOf btnBack_Click
        AddHandler Me.btnStart.Click, AddressOf ibtnStart_Click
        AddHandler Me.btnPause.Click, AddressOf btnPause_Click
        AddHandler Me.btnStop.Click, AddressOf btnStop_Click
        AddHandler Me.btnForward.Click, AddressOf btnForward_Click
        AddHandler Me.btnGoToEnd.Click, AddressOf btnGoToEnd_Click
        AddHandler Me.btnRecord.ButtonClick, AddressOf ibtnRecord_ButtonClick
        AddHandler Me.btnRecord.DropDownOpening, AddressOf btnRecord_DropDownOpening
        AddHandler Me.mnuBlendRecMode.Click, AddressOf OverlapToolStripMenuItem_Click
        AddHandler Me.mnuPunchInToolStrip.Click, AddressOf PunchInToolStripMenuItem_Click
        AddHandler Me.mnuPunchInwithMute.Click, AddressOf PunchInwithMuteToolStripMenuItem_Click
        AddHandler Me.btnSave.Click, AddressOf btnSave_Click
        AddHandler Me.btnUndo.Click, AddressOf btnUndo_Click
        AddHandler Me.btnRedo.Click, AddressOf btnRedo_Click
        AddHandler Me.btnCut.Click, AddressOf btnCut_Click
        AddHandler Me.btnCopy.Click, AddressOf btnCopy_Click
        AddHandler Me.btnPaste.Click, AddressOf btnPaste_Click
        AddHandler Me.btnDelete.Click, AddressOf btnDelete_Click
        AddHandler Me.btnSplit.Click, AddressOf btnSplit_Click
        AddHandler Me.btnClipGain.Click, AddressOf btnClipGain_Click
        AddHandler Me.btnMoveEvLeft.Click, AddressOf btnMoveEvLeft_Click
        AddHandler Me.btnMoveEvRight.Click, AddressOf btnMoveEvRight_Click
        AddHandler Me.btnAlign.DropDownOpening, AddressOf btnAlign_DropDownOpening
        AddHandler Me.mnuAlign1.Click, AddressOf mnuAlign1_Click
        AddHandler Me.mnuAlign2.Click, AddressOf mnuAlign1_Click
        AddHandler Me.mnuAlign3.Click, AddressOf mnuAlign1_Click
        AddHandler Me.mnuAlignToClips.Click, AddressOf mnuAlignToClips_Click
        AddHandler Me.btnClearMute.Click, AddressOf btnClearMute_Click
        AddHandler Me.btnClearSolo.Click, AddressOf btnClearSolo_Click
        AddHandler Me.btnVolIcon.Click, AddressOf btnVolIcon_Click
        AddHandler Me.btnVolume.Click, AddressOf btnVolume_Click
        AddHandler Me.btnExport.Click, AddressOf btnExport_Click
        AddHandler Me.btnLoadAutoTuner.Click, AddressOf btnLoadAutoTuner_Click
        AddHandler Me.TabBottomPanel.MouseUp, AddressOf TabControl1_MouseUp
        AddHandler Me.TabBottomPanel.SelectedIndexChanged, AddressOf TabControl1_SelectedIndexChanged
        AddHandler Me.TabPageMusic.Resize, AddressOf TabPageMusic_Resize
        AddHandler Me.EQButton1.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton2.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton3.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton4.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton5.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton6.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.EQButton7.Click, AddressOf EQButton_CheckedChanged
        AddHandler Me.NoiseGateButton1.Click, AddressOf NoiseGateButton_Click
        AddHandler Me.NoiseGateButton2.Click, AddressOf NoiseGateButton_Click
        AddHandler Me.NoiseGateButton3.Click, AddressOf NoiseGateButton_Click
        AddHandler Me.NoiseGateButton4.Click, AddressOf NoiseGateButton_Click
        AddHandler Me.NoiseGateButton5.Click, AddressOf NoiseGateButton_Click
        AddHandler Me.fxViewActive.LinkClicked, AddressOf fxViewActive_LinkClicked
        AddHandler Me.FxViewMenuToolStripMenuItem.Click, AddressOf FxViewMenuToolStripMenuItem_Click
        AddHandler Me.FxViewMenuToolStripMenuItem.MouseMove, AddressOf FxViewMenuToolStripMenuItem_MouseMove
        AddHandler Me.FxViewMenuToolStripMenuItem.Paint, AddressOf FxViewMenuToolStripMenuItem_Paint
        AddHandler Me.ToolStripMenuItem9.MouseMove, AddressOf FxViewMenuToolStripMenuItem_MouseMove
        AddHandler Me.ToolStripMenuItem9.Paint, AddressOf FxViewMenuToolStripMenuItem_Paint
        AddHandler Me.btnChnTAB_AddMusicFile.Click, AddressOf btnChnTAB_AddMusicFile_Click
        AddHandler Me.MusicEventsView1.ItemSelectionChanged, AddressOf MusicEventsView1_ItemSelectionChanged
        AddHandler Me.btnClipAddFX.Click, AddressOf btnClipAddFX_Click
        AddHandler Me.FxCheckedListBox.DoubleClick, AddressOf FxCheckedListBox_DoubleClick
        AddHandler Me.FxCheckedListBox.DragDrop, AddressOf FxCheckedListBox_DragDrop
        AddHandler Me.FxCheckedListBox.DragOver, AddressOf FxCheckedListBox_DragOver
        AddHandler Me.FxCheckedListBox.ItemCheck, AddressOf FxCheckedListBox_ItemCheck
        AddHandler Me.FxCheckedListBox.MouseDown, AddressOf FxCheckedListBox_MouseDown
        AddHandler Me.FxCheckedListBox.MouseMove, AddressOf FxCheckedListBox_MouseMove
        AddHandler Me.FxCheckedListBox.MouseUp, AddressOf FxCheckedListBox_MouseUp
        AddHandler Me.timerSelectionScroll.Tick, AddressOf timerSelectionScroll_Tick
        AddHandler Me.tmrBtnVolIcon.Tick, AddressOf tmrBtnVolIcon_Tick
        AddHandler Me.txtDebug.TextChanged, AddressOf txtDebug_TextChanged
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.mainBar.ResumeLayout(False)
        Me.mainBar.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.Panel_ChannelPropertes.ResumeLayout(False)
        Me.Panel_ChannelPropertes.PerformLayout()
        Me.TabPageChannel.ResumeLayout(False)
        Me.TabPageMusic.ResumeLayout(False)
        Me.TabClipProperties.ResumeLayout(False)
        Me.TabClipProperties.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.TabBottomPanel.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAddMain As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRewind As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStart As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblPosition As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUndo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRedo As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabBottomPanel As System.Windows.Forms.TabControl
    Friend WithEvents TabPageChannel As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMusic As System.Windows.Forms.TabPage
    Friend WithEvents lblChannelName As System.Windows.Forms.Label
    Friend WithEvents btnMute As System.Windows.Forms.Button
    Friend WithEvents MusicEventsView1 As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeaderTime As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeaderTitle As System.Windows.Forms.ColumnHeader
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents frmThreadTimer As System.Windows.Forms.Timer
    Friend WithEvents btnChnTAB_VST1 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST2 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST3 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST4 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST5 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST6 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST7 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST8 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST9 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST10 As System.Windows.Forms.Button
    Friend WithEvents btnChnTAB_VST11 As System.Windows.Forms.Button
#End Region


    Friend WithEvents TrkBarPan As System.Windows.Forms.TrackBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel_ChannelPropertes As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CtrlVolume As DravaTix.ControlVolume
    Friend WithEvents lblVolumeValue As System.Windows.Forms.Label
    Friend WithEvents FxTreeView As System.Windows.Forms.TreeView
    Friend WithEvents btnSaveEffects As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents btnLockFX As System.Windows.Forms.Button
    Friend WithEvents lblLocked As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnGoToEnd As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents timerSelectionScroll As System.Windows.Forms.Timer
    Friend WithEvents btnChnTAB_AddMusicFile As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DebugMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTimeSignatureMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetTempoMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRecord As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents mnuBlendRecMode As DravaTix.ToolStripDetailedMenu
    Friend WithEvents mnuPunchInToolStrip As DravaTix.ToolStripDetailedMenu
    Friend WithEvents mnuPunchInwithMute As DravaTix.ToolStripDetailedMenu
    Friend WithEvents lblVoiceRemoval As System.Windows.Forms.Label
    Friend WithEvents TrkBarVoiceRemoval As System.Windows.Forms.TrackBar
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAlign As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents mnuAlign1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlign2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAlign3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuUndo As ToolStripMenuItem
    Friend WithEvents mnuRedo As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As ToolStripSeparator
    Friend WithEvents mnuCut As ToolStripMenuItem
    Friend WithEvents mnuCopy As ToolStripMenuItem
    Friend WithEvents mnuPaste As ToolStripMenuItem
    Friend WithEvents mnuPasteAt As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As ToolStripSeparator
    Friend WithEvents mnuDelete As ToolStripMenuItem
    Friend WithEvents btnClearMute As ToolStripButton
    Friend WithEvents btnClearSolo As ToolStripButton
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents mnuRecent As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As ToolStripSeparator
    Friend WithEvents Item1ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents mnuOptions As ToolStripMenuItem
    Friend WithEvents mnuConfiguration As ToolStripMenuItem
    Friend WithEvents fxCheck As PictureBox
    Friend WithEvents fxViewActive As LinkLabel
    Friend WithEvents fxContextMenu As ContextMenuStrip
    Friend WithEvents FxViewMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWebsite As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuProjectTools As ToolStripMenuItem
    Friend WithEvents mnuCleanUp As ToolStripMenuItem
    Friend WithEvents btnVolume As ToolStripButton
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents lblNoiseGate As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ToolTip2 As ToolTip
    Friend WithEvents TabControl2 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents lblEQ As Label
    Friend WithEvents EQButton5 As RadioButton
    Friend WithEvents EQButton4 As RadioButton
    Friend WithEvents EQButton3 As RadioButton
    Friend WithEvents EQButton2 As RadioButton
    Friend WithEvents EQButton1 As RadioButton
    Friend WithEvents EQButton7 As RadioButton
    Friend WithEvents PanelEamEffects As Panel
    Friend WithEvents GfEffectPanel1 As GFEffectPanel
    Friend WithEvents GfEffectPanel2 As GFEffectPanel
    Friend WithEvents GfEffectPanel3 As GFEffectPanel
    Friend WithEvents GfEffectPanel4 As GFEffectPanel
    Friend WithEvents GfEffectPanel6 As GFEffectPanel
    Friend WithEvents GfEffectPanel5 As GFEffectPanel
    Friend WithEvents btnRecReady As btnScaledImage
    Friend WithEvents TimerRecReadyActive As Timer
    Friend WithEvents EQButton6 As RadioButton
    Friend WithEvents PanelEQButtons As Panel
    Friend WithEvents NoiseGateButton1 As RadioButton
    Friend WithEvents NoiseGateButton5 As RadioButton
    Friend WithEvents NoiseGateButton4 As RadioButton
    Friend WithEvents NoiseGateButton3 As RadioButton
    Friend WithEvents NoiseGateButton2 As RadioButton
    Friend WithEvents mnuAudioInput As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSplit As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As ToolStripButton
    Friend WithEvents btnClipGain As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents mnuHelp As ToolStripMenuItem
    Friend WithEvents mnuBuy As ToolStripMenuItem
    Friend WithEvents mnuShortCuts As ToolStripMenuItem
    Friend WithEvents mnuVideo As ToolStripMenuItem
    Friend WithEvents mnuAddVideo As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuRemoveVideo As ToolStripMenuItem
    Friend WithEvents mnuVideoVIew As ToolStripMenuItem
    Friend WithEvents mnuVideoView_Snapshotbar As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuVideoView_Video As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelect As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSelectFromTo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnPause As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuViewCurrentVstI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabAddMusic As System.Windows.Forms.TabPage
    Friend WithEvents btnVolIcon As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageContainer1 As DravaTix.imageContainer
    Friend WithEvents tmrBtnVolIcon As System.Windows.Forms.Timer
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnExport As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuKeyboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSpaceKey As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSpcOpt1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSpcOpt0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSpcOpt2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents picBottomPanelVisibleBTN As System.Windows.Forms.PictureBox
    Friend WithEvents TabClipProperties As System.Windows.Forms.TabPage
    Friend WithEvents PanelClipEQ As System.Windows.Forms.Panel
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents VScrollEQBand5 As System.Windows.Forms.VScrollBar
    Friend WithEvents VScrollEQBand4 As System.Windows.Forms.VScrollBar
    Friend WithEvents VScrollEQBand3 As System.Windows.Forms.VScrollBar
    Friend WithEvents VScrollEQBand2 As System.Windows.Forms.VScrollBar
    Friend WithEvents VScrollEQBand1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents mnuWindow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuKeyboardController As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblSelectedClip As System.Windows.Forms.Label
    Friend WithEvents FxCheckedListBox As DravaTix.ListViewEX
    Friend WithEvents btnClipAddFX As System.Windows.Forms.Button
    Friend WithEvents ContextMnuAddClipFX As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClipFXNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRemoveClipFX As System.Windows.Forms.Button
    Friend WithEvents ContextMenuClipFXRClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuClipfxShowEditor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClipfxCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClipfxPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClipfxRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClipfxSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuClipfxSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents mnuAlignToClips As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents grpClipGain As System.Windows.Forms.GroupBox
    Public WithEvents trkClipGain As System.Windows.Forms.TrackBar
  Friend WithEvents txtClipGain As System.Windows.Forms.TextBox
  Friend WithEvents lblClipGainGlobal As System.Windows.Forms.Label
  Friend WithEvents btnClipGainClear As System.Windows.Forms.Button
  Friend WithEvents chkClipMute As System.Windows.Forms.CheckBox
  Friend WithEvents txtClipFadeIN As System.Windows.Forms.TextBox
  Friend WithEvents Label17 As System.Windows.Forms.Label
  Friend WithEvents txtClipFadeOUT As System.Windows.Forms.TextBox
  Friend WithEvents Label18 As System.Windows.Forms.Label
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents mnuClipFXAdd As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuVSTPlugins As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents btnMoveEvLeft As System.Windows.Forms.ToolStripButton
  Friend WithEvents btnMoveEvRight As System.Windows.Forms.ToolStripButton
  Friend WithEvents GfEffectPanel7 As BriteRel.GFEffectPanel
  Friend WithEvents GfEffectPanel8 As BriteRel.GFEffectPanel
  Friend WithEvents mnuMultipleInputs As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuImportData As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents btnLoadAutoTuner As System.Windows.Forms.ToolStripButton
  Friend WithEvents DivBy0ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents tabDebugPage As System.Windows.Forms.TabPage
  Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
  Friend WithEvents txtDebug As System.Windows.Forms.TextBox
  Friend WithEvents txtDebugAdditional As System.Windows.Forms.TextBox
    Friend WithEvents btnSolo As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
