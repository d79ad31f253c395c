Partial Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents btnJumpForward As DravaTix.CtrlButtonEx1
    Friend WithEvents btnPosition As DravaTix.CtrlButtonEx1
    Friend WithEvents btnStop As DravaTix.CtrlButtonEx1
    Friend WithEvents btnPlay As DravaTix.CtrlButtonEx1
    Friend WithEvents btnChannel As DravaTix.CtrlButtonEx1

    Friend WithEvents btnMute As DravaTix.CtrlButtonEx1
    Friend WithEvents btnSolo As DravaTix.CtrlButtonEx1
    Friend WithEvents btnVolume As DravaTix.CtrlButtonEx1
    Friend WithEvents btnPan As DravaTix.CtrlButtonEx1
    Friend WithEvents GroupProperties As System.Windows.Forms.GroupBox


    Friend WithEvents btnRec As DravaTix.CtrlButtonEx1
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    Friend WithEvents FxTreeView As System.Windows.Forms.TreeView
    Friend WithEvents btnSaveFX As DravaTix.CtrlButtonEx1
    Friend WithEvents btnNoiseGate As DravaTix.CtrlButtonEx1
    Friend WithEvents TrkBarVoiceRemoval As System.Windows.Forms.TrackBar
    Friend WithEvents btnPostEQ As DravaTix.CtrlButtonEx1
    Friend WithEvents GroupClipEdition As System.Windows.Forms.GroupBox
    Friend WithEvents btnSelectedClip As DravaTix.CtrlButtonEx1
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents btnDelete As DravaTix.CtrlButtonEx1
    Friend WithEvents btnPaste As DravaTix.CtrlButtonEx1
    Friend WithEvents btnCopy As DravaTix.CtrlButtonEx1
    Friend WithEvents btnCut As DravaTix.CtrlButtonEx1
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents BtnTrimRight As DravaTix.CtrlButtonEx1
    Friend WithEvents btnTrimLeft As DravaTix.CtrlButtonEx1
    Friend WithEvents btnSplit As DravaTix.CtrlButtonEx1
    Friend WithEvents btnMoveToChannel As DravaTix.CtrlButtonEx1
    Friend WithEvents btnTagClip As DravaTix.CtrlButtonEx1
    Friend WithEvents btnSetFadeOut As DravaTix.CtrlButtonEx1
    Friend WithEvents btnSetFadeIn As DravaTix.CtrlButtonEx1
    Friend WithEvents btnDecClipGain As DravaTix.CtrlButtonEx1
    Friend WithEvents btnIncClipGain As DravaTix.CtrlButtonEx1
    Friend WithEvents frmThreadTimer As System.Windows.Forms.Timer
    Friend WithEvents mnuParentChannelSelect As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuAddChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNoiseGate As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuEQ As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents mnuChangeChannelName As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnClearFadeOut As DravaTix.CtrlButtonEx1
    Friend WithEvents btnClearFadeIn As DravaTix.CtrlButtonEx1
End Class
