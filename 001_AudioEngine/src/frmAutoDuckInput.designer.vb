<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoDuckInput
    Inherits frmVSTHolder

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents GfControlContainer1 As BriteRel.GFControlContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoDuckInput))
        Me.GfControlContainer1 = New BriteRel.GFControlContainer()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CtrlContainer1
        '
        Me.CtrlContainer1.Size = New System.Drawing.Size(250, 55)
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(310, 70)
        Me.GfControlContainer1.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'frmAutoDuckInput
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(250, 80)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAutoDuckInput"
        Me.Text = "AutoDuck Input"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
