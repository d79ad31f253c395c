<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
  Inherits System.Windows.Forms.Form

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
End Class
