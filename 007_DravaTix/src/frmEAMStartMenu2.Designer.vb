<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEAMStartMenu2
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtProjectName = New System.Windows.Forms.TextBox()
        Me.lblAudioFile = New System.Windows.Forms.Label()
        Me.btnNewProject = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lstRecent = New System.Windows.Forms.ListBox()
        Me.btnOpenRecent = New System.Windows.Forms.Button()
        Me.chkShowAtStartUp = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Location = New System.Drawing.Point(12, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(476, 32)
        Me.lblTitle.Text = "Easy audio mixer"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtProjectName)
        Me.GroupBox1.Controls.Add(Me.lblAudioFile)
        Me.GroupBox1.Controls.Add(Me.btnNewProject)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 48)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(476, 92)
        Me.GroupBox1.Text = "New project"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Name"
        '
        'txtProjectName
        '
        Me.txtProjectName.Location = New System.Drawing.Point(60, 22)
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Size = New System.Drawing.Size(280, 20)
        '
        'lblAudioFile
        '
        Me.lblAudioFile.AutoEllipsis = True
        Me.lblAudioFile.Location = New System.Drawing.Point(60, 52)
        Me.lblAudioFile.Name = "lblAudioFile"
        Me.lblAudioFile.Size = New System.Drawing.Size(280, 20)
        Me.lblAudioFile.Visible = False
        '
        'btnNewProject
        '
        Me.btnNewProject.Location = New System.Drawing.Point(350, 20)
        Me.btnNewProject.Name = "btnNewProject"
        Me.btnNewProject.Size = New System.Drawing.Size(114, 26)
        Me.btnNewProject.Text = "Create"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnOpen)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.lstRecent)
        Me.GroupBox2.Controls.Add(Me.btnOpenRecent)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 148)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(476, 210)
        Me.GroupBox2.Text = "Open"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(10, 20)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(140, 26)
        Me.btnOpen.Text = "Open a project..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Recent projects"
        '
        'lstRecent
        '
        Me.lstRecent.HorizontalScrollbar = True
        Me.lstRecent.IntegralHeight = False
        Me.lstRecent.Location = New System.Drawing.Point(10, 74)
        Me.lstRecent.Name = "lstRecent"
        Me.lstRecent.Size = New System.Drawing.Size(454, 96)
        '
        'btnOpenRecent
        '
        Me.btnOpenRecent.Location = New System.Drawing.Point(350, 176)
        Me.btnOpenRecent.Name = "btnOpenRecent"
        Me.btnOpenRecent.Size = New System.Drawing.Size(114, 26)
        Me.btnOpenRecent.Text = "Open"
        '
        'chkShowAtStartUp
        '
        Me.chkShowAtStartUp.AutoSize = True
        Me.chkShowAtStartUp.Location = New System.Drawing.Point(14, 370)
        Me.chkShowAtStartUp.Name = "chkShowAtStartUp"
        Me.chkShowAtStartUp.Text = "Show this page at start-up"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(374, 366)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(114, 26)
        Me.btnClose.Text = "Close"
        '
        'frmEAMStartMenu2
        '
        Me.AcceptButton = Me.btnNewProject
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(500, 404)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.chkShowAtStartUp)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEAMStartMenu2"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Start"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtProjectName As System.Windows.Forms.TextBox
    Friend WithEvents lblAudioFile As System.Windows.Forms.Label
    Friend WithEvents btnNewProject As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lstRecent As System.Windows.Forms.ListBox
    Friend WithEvents btnOpenRecent As System.Windows.Forms.Button
    Friend WithEvents chkShowAtStartUp As System.Windows.Forms.CheckBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
