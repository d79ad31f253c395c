<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVideoExtract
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVideoExtract))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.tmrUpdatePreview = New System.Windows.Forms.Timer(Me.components)
        Me.label2 = New System.Windows.Forms.Label()
        Me.txtSourceVideo = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSnapshotsFolder = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtAudioFile = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ProgressBarVideo = New System.Windows.Forms.ProgressBar()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ProgressBarAudio = New System.Windows.Forms.ProgressBar()
        Me.lblOk1 = New System.Windows.Forms.Label()
        Me.lblOK2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Panel1 = New VideoTools.DoubleBufferedPanel()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Preview"
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(370, 331)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(120, 27)
        Me.btnStart.TabIndex = 2
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'tmrUpdatePreview
        '
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(3, 9)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(70, 13)
        Me.label2.TabIndex = 3
        Me.label2.Text = "Source video"
        '
        'txtSourceVideo
        '
        Me.txtSourceVideo.Location = New System.Drawing.Point(6, 25)
        Me.txtSourceVideo.Name = "txtSourceVideo"
        Me.txtSourceVideo.Size = New System.Drawing.Size(484, 20)
        Me.txtSourceVideo.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(86, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Snapshots folder"
        '
        'txtSnapshotsFolder
        '
        Me.txtSnapshotsFolder.Location = New System.Drawing.Point(6, 64)
        Me.txtSnapshotsFolder.Name = "txtSnapshotsFolder"
        Me.txtSnapshotsFolder.Size = New System.Drawing.Size(484, 20)
        Me.txtSnapshotsFolder.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 87)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(50, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Audio file"
        '
        'txtAudioFile
        '
        Me.txtAudioFile.Location = New System.Drawing.Point(6, 103)
        Me.txtAudioFile.Name = "txtAudioFile"
        Me.txtAudioFile.Size = New System.Drawing.Size(484, 20)
        Me.txtAudioFile.TabIndex = 4
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(294, 143)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Extracting snapshots"
        '
        'ProgressBarVideo
        '
        Me.ProgressBarVideo.Location = New System.Drawing.Point(297, 159)
        Me.ProgressBarVideo.Name = "ProgressBarVideo"
        Me.ProgressBarVideo.Size = New System.Drawing.Size(166, 21)
        Me.ProgressBarVideo.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(294, 200)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Extracting audio"
        '
        'ProgressBarAudio
        '
        Me.ProgressBarAudio.Location = New System.Drawing.Point(297, 216)
        Me.ProgressBarAudio.Name = "ProgressBarAudio"
        Me.ProgressBarAudio.Size = New System.Drawing.Size(166, 21)
        Me.ProgressBarAudio.TabIndex = 6
        '
        'lblOk1
        '
        Me.lblOk1.AutoSize = True
        Me.lblOk1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOk1.Location = New System.Drawing.Point(467, 163)
        Me.lblOk1.Name = "lblOk1"
        Me.lblOk1.Size = New System.Drawing.Size(24, 13)
        Me.lblOk1.TabIndex = 7
        Me.lblOk1.Text = "OK"
        Me.lblOk1.Visible = False
        '
        'lblOK2
        '
        Me.lblOK2.AutoSize = True
        Me.lblOK2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOK2.Location = New System.Drawing.Point(467, 220)
        Me.lblOK2.Name = "lblOK2"
        Me.lblOK2.Size = New System.Drawing.Size(24, 13)
        Me.lblOK2.TabIndex = 7
        Me.lblOK2.Text = "OK"
        Me.lblOK2.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(7, 365)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(206, 13)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Copyright © 2014-2020 Dana Whitlock"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Location = New System.Drawing.Point(6, 142)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(279, 216)
        Me.Panel1.TabIndex = 1
        '
        'frmVideoExtract
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 383)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblOK2)
        Me.Controls.Add(Me.lblOk1)
        Me.Controls.Add(Me.ProgressBarAudio)
        Me.Controls.Add(Me.ProgressBarVideo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtAudioFile)
        Me.Controls.Add(Me.txtSnapshotsFolder)
        Me.Controls.Add(Me.txtSourceVideo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmVideoExtract"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VideoExtract"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As DoubleBufferedPanel
    Friend WithEvents btnStart As Button
    Friend WithEvents tmrUpdatePreview As Timer
    Friend WithEvents label2 As Label
    Friend WithEvents txtSourceVideo As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtSnapshotsFolder As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents txtAudioFile As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents ProgressBarVideo As ProgressBar
    Friend WithEvents Label6 As Label
    Friend WithEvents ProgressBarAudio As ProgressBar
    Friend WithEvents lblOk1 As Label
    Friend WithEvents lblOK2 As Label
    Friend WithEvents Label7 As Label
End Class
