<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChorus
    Inherits AudioEngine.frmVSTHolder

    Public WithEvents VSTChorus As AudioEngine.DrateRix.FxChorus
    'VST
    Friend WithEvents GfControlContainer1 As BriteRel.GFControlContainer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents FreqCtrl As New BriteRel.GFPotParameter("Freq", "Hz", 32, 32)
    Private WithEvents DelayCtrl As New BriteRel.GFPotParameter("Delay", "ms", 32, 32)
    Private WithEvents MixCtrl As New BriteRel.GFPotParameter("Mix", "", 32, 32)
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChorus))
        Me.GfControlContainer1 = New BriteRel.GFControlContainer
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'CtrlContainer1
        '
        Me.CtrlContainer1.Size = New System.Drawing.Size(310, 95)
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(310, 95)
        Me.GfControlContainer1.TabIndex = 2
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'frmChorus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(310, 120)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChorus"
        Me.Text = "Chorus"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
