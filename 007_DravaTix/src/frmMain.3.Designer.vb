<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form
    Implements TrackEditor.iMainForm, iMainFormKC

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
End Class
