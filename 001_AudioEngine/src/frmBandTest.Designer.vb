Partial Class frmBandTest
    Inherits frmVSTHolder
#Region "Windows Form UI Code"
    Friend WithEvents GfControlContainer1 As BriteRel.GFControlContainer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBandTest))
        Me.GfControlContainer1 = New BriteRel.GFControlContainer
        Me.SuspendLayout()
        '
        'CtrlContainer1
        '
        Me.CtrlContainer1.Size = New System.Drawing.Size(420, 160)
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(420, 160)
        Me.GfControlContainer1.TabIndex = 2
        '
        'frmBandTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(420, 185)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmBandTest"
        Me.Text = "BandTest"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
