<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVideoPreviewWMF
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVideoPreviewWMF))
        Me.WmfPlayer1 = New WMFLib.wmfPlayer
        Me.SuspendLayout()
        '
        'WmfPlayer1
        '
        Me.WmfPlayer1.AllowDragDrop = True
        Me.WmfPlayer1.AllowDrop = True
        Me.WmfPlayer1.DisplayText = "View Preview"
        Me.WmfPlayer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WmfPlayer1.EnableAudio = False
        Me.WmfPlayer1.Location = New System.Drawing.Point(0, 0)
        Me.WmfPlayer1.Name = "WmfPlayer1"
        Me.WmfPlayer1.PauseOnClick = False
        Me.WmfPlayer1.SeekToStartOnLoad = True
        Me.WmfPlayer1.ShowControlBar = False
        Me.WmfPlayer1.Size = New System.Drawing.Size(241, 182)
        Me.WmfPlayer1.TabIndex = 0
        Me.WmfPlayer1.TextCenter = True
        Me.WmfPlayer1.TextFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WmfPlayer1.Volume = 1.0R
        '
        'frmVideoPreviewWMF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(241, 182)
        Me.Controls.Add(Me.WmfPlayer1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmVideoPreviewWMF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "View Preview"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WmfPlayer1 As WMFLib.wmfPlayer
End Class
