<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVSTHolder
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnBypass As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveAs As System.Windows.Forms.ToolStripButton
    Friend WithEvents CtrlContainer1 As System.Windows.Forms.Panel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnBypass = New System.Windows.Forms.ToolStripButton()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.btnSaveAs = New System.Windows.Forms.ToolStripButton()
        Me.CtrlContainer1 = New System.Windows.Forms.Panel()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBypass, Me.btnSave, Me.btnSaveAs})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(367, 25)
        Me.ToolStrip1.TabIndex = 0
        '
        'btnBypass
        '
        Me.btnBypass.CheckOnClick = True
        Me.btnBypass.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBypass.Name = "btnBypass"
        Me.btnBypass.Text = "Bypass"
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSave.Image = My.Resources.Save16
        Me.btnSave.Name = "btnSave"
        Me.btnSave.ToolTipText = "Save preset"
        '
        'btnSaveAs
        '
        Me.btnSaveAs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveAs.Image = My.Resources.SaveAs16
        Me.btnSaveAs.Name = "btnSaveAs"
        Me.btnSaveAs.ToolTipText = "Save preset as"
        '
        'CtrlContainer1
        '
        Me.CtrlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtrlContainer1.Location = New System.Drawing.Point(0, 25)
        Me.CtrlContainer1.Name = "CtrlContainer1"
        Me.CtrlContainer1.Size = New System.Drawing.Size(367, 278)
        Me.CtrlContainer1.TabIndex = 1
        '
        'frmVSTHolder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(367, 303)
        Me.Controls.Add(Me.CtrlContainer1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmVSTHolder"
        Me.ShowInTaskbar = False
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
