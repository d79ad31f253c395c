<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgFileNotFound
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
        Me.components = New System.ComponentModel.Container
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnRemoveAudio = New System.Windows.Forms.Button
        Me.btnIgnoreAll = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(181, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The following file could not be found:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(351, 68)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Label2"
        '
        'btnBrowse
        '
        Me.btnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnBrowse.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnBrowse.Location = New System.Drawing.Point(62, 101)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(89, 24)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse for file"
        Me.ToolTip1.SetToolTip(Me.btnBrowse, "Browse for file")
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'btnRemoveAudio
        '
        Me.btnRemoveAudio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRemoveAudio.DialogResult = System.Windows.Forms.DialogResult.Ignore
        Me.btnRemoveAudio.Location = New System.Drawing.Point(157, 101)
        Me.btnRemoveAudio.Name = "btnRemoveAudio"
        Me.btnRemoveAudio.Size = New System.Drawing.Size(111, 24)
        Me.btnRemoveAudio.TabIndex = 2
        Me.btnRemoveAudio.Text = "Remove audio clip"
        Me.ToolTip1.SetToolTip(Me.btnRemoveAudio, "Remove audio clip from project")
        Me.btnRemoveAudio.UseVisualStyleBackColor = True
        '
        'btnIgnoreAll
        '
        Me.btnIgnoreAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnIgnoreAll.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.btnIgnoreAll.Location = New System.Drawing.Point(274, 101)
        Me.btnIgnoreAll.Name = "btnIgnoreAll"
        Me.btnIgnoreAll.Size = New System.Drawing.Size(89, 24)
        Me.btnIgnoreAll.TabIndex = 2
        Me.btnIgnoreAll.Text = "Ignore All"
        Me.ToolTip1.SetToolTip(Me.btnIgnoreAll, "All clips with missing audio files will be removed")
        Me.btnIgnoreAll.UseVisualStyleBackColor = True
        '
        'dlgFileNotFound
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnRemoveAudio
        Me.ClientSize = New System.Drawing.Size(368, 129)
        Me.Controls.Add(Me.btnRemoveAudio)
        Me.Controls.Add(Me.btnIgnoreAll)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgFileNotFound"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Load project"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAudio As System.Windows.Forms.Button
    Friend WithEvents btnIgnoreAll As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
