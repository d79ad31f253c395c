<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCloneAudioChannel
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkProperties = New System.Windows.Forms.CheckBox()
        Me.chkInserts = New System.Windows.Forms.CheckBox()
        Me.chkSends = New System.Windows.Forms.CheckBox()
        Me.chkEvents = New System.Windows.Forms.CheckBox()
        Me.chkAutomation = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(58, 145)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Clone"
        '
        'chkProperties
        '
        Me.chkProperties.AutoSize = True
        Me.chkProperties.Checked = True
        Me.chkProperties.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkProperties.Location = New System.Drawing.Point(18, 25)
        Me.chkProperties.Name = "chkProperties"
        Me.chkProperties.Size = New System.Drawing.Size(73, 17)
        Me.chkProperties.TabIndex = 2
        Me.chkProperties.Text = "Properties"
        Me.chkProperties.UseVisualStyleBackColor = True
        '
        'chkInserts
        '
        Me.chkInserts.AutoSize = True
        Me.chkInserts.Checked = True
        Me.chkInserts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInserts.Location = New System.Drawing.Point(18, 71)
        Me.chkInserts.Name = "chkInserts"
        Me.chkInserts.Size = New System.Drawing.Size(73, 17)
        Me.chkInserts.TabIndex = 2
        Me.chkInserts.Text = "Inserts/Fx"
        Me.chkInserts.UseVisualStyleBackColor = True
        '
        'chkSends
        '
        Me.chkSends.AutoSize = True
        Me.chkSends.Location = New System.Drawing.Point(18, 94)
        Me.chkSends.Name = "chkSends"
        Me.chkSends.Size = New System.Drawing.Size(56, 17)
        Me.chkSends.TabIndex = 2
        Me.chkSends.Text = "Sends"
        Me.chkSends.UseVisualStyleBackColor = True
        '
        'chkEvents
        '
        Me.chkEvents.AutoSize = True
        Me.chkEvents.Checked = True
        Me.chkEvents.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkEvents.Location = New System.Drawing.Point(18, 48)
        Me.chkEvents.Name = "chkEvents"
        Me.chkEvents.Size = New System.Drawing.Size(59, 17)
        Me.chkEvents.TabIndex = 2
        Me.chkEvents.Text = "Events"
        Me.chkEvents.UseVisualStyleBackColor = True
        '
        'chkAutomation
        '
        Me.chkAutomation.AutoSize = True
        Me.chkAutomation.Location = New System.Drawing.Point(18, 117)
        Me.chkAutomation.Name = "chkAutomation"
        Me.chkAutomation.Size = New System.Drawing.Size(79, 17)
        Me.chkAutomation.TabIndex = 2
        Me.chkAutomation.Text = "Automation"
        Me.chkAutomation.UseVisualStyleBackColor = True
        '
        'frmCloneAudioChannel
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(216, 186)
        Me.Controls.Add(Me.chkAutomation)
        Me.Controls.Add(Me.chkEvents)
        Me.Controls.Add(Me.chkSends)
        Me.Controls.Add(Me.chkInserts)
        Me.Controls.Add(Me.chkProperties)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCloneAudioChannel"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Clone channel"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkProperties As System.Windows.Forms.CheckBox
    Friend WithEvents chkInserts As System.Windows.Forms.CheckBox
    Friend WithEvents chkSends As System.Windows.Forms.CheckBox
    Friend WithEvents chkEvents As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutomation As System.Windows.Forms.CheckBox

End Class
