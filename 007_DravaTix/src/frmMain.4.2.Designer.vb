<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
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
    Public WithEvents TrackEditor As TrackEditor.frmTrackEditor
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

#End Region
End Class
