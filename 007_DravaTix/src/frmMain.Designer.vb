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

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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
End Class
