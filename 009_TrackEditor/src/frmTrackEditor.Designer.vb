Partial Class frmTrackEditor
    Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code"

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrackEditor))
        Me.frmThreadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PanelContainer = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.HScrollBar1 = New Global.TrackEditor.HScrollBarFloat
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.btnZoom100 = New System.Windows.Forms.Button
        Me.trkZoom = New System.Windows.Forms.TrackBar
        Me.Label2 = New System.Windows.Forms.Label
        Me.GfControlContainer1 = New BriteRel.GFControlContainer
        Me.PanelVZoomButtons = New System.Windows.Forms.Panel
        Me.btnVZoomIn = New System.Windows.Forms.Button
        Me.btnVZoomOut = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnVideoBarZoomOut = New System.Windows.Forms.Button
        Me.btnVideoBarZoomIn = New System.Windows.Forms.Button
        Me.chkShuffle = New System.Windows.Forms.CheckBox
        Me.btnEditDefault = New System.Windows.Forms.Button
        Me.btnEditBrush = New System.Windows.Forms.Button
        Me.mnuAudChannelGridRClick = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctBtn_Paste1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ctBtn_AddAudioFile = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelVideo = New GlobalDefinitions.DoubleBufferedPanel
        Me.lblSnapshotSize = New System.Windows.Forms.Label
        Me.lblHideVideo = New System.Windows.Forms.LinkLabel
        Me.RulerPanel = New GlobalDefinitions.DoubleBufferedPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.tmrMouseMiddleButton = New System.Windows.Forms.Timer(Me.components)
        Me.PanelContainer.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.trkZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GfControlContainer1.SuspendLayout()
        Me.PanelVZoomButtons.SuspendLayout()
        Me.mnuAudChannelGridRClick.SuspendLayout()
        Me.PanelVideo.SuspendLayout()
        Me.RulerPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'frmThreadTimer
        '
        Me.frmThreadTimer.Enabled = True
        Me.frmThreadTimer.Interval = 10
        '
        'PanelContainer
        '
        Me.PanelContainer.AllowDrop = True
        Me.PanelContainer.Controls.Add(Me.VScrollBar1)
        Me.PanelContainer.Controls.Add(Me.Panel1)
        Me.PanelContainer.Controls.Add(Me.GfControlContainer1)
        Me.PanelContainer.Location = New System.Drawing.Point(0, 32)
        Me.PanelContainer.Name = "PanelContainer"
        Me.PanelContainer.Size = New System.Drawing.Size(390, 238)
        Me.PanelContainer.TabIndex = 5
        Me.PanelContainer.TabStop = True
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Enabled = False
        Me.VScrollBar1.Location = New System.Drawing.Point(372, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 162)
        Me.VScrollBar1.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 212)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(390, 26)
        Me.Panel1.TabIndex = 7
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Panel3.Controls.Add(Me.HScrollBar1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(181, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(209, 26)
        Me.Panel3.TabIndex = 4
        '
        'HScrollBar1
        '
        Me.HScrollBar1.LargeChange = 1.01
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 3)
        Me.HScrollBar1.Maximum = 1
        Me.HScrollBar1.Minimum = 0
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(209, 18)
        Me.HScrollBar1.SmallChange = 0.5
        Me.HScrollBar1.TabIndex = 3
        Me.HScrollBar1.Value = 0
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Panel2.Controls.Add(Me.btnZoom100)
        Me.Panel2.Controls.Add(Me.trkZoom)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(181, 26)
        Me.Panel2.TabIndex = 3
        '
        'btnZoom100
        '
        Me.btnZoom100.Location = New System.Drawing.Point(127, 2)
        Me.btnZoom100.Name = "btnZoom100"
        Me.btnZoom100.Size = New System.Drawing.Size(48, 22)
        Me.btnZoom100.TabIndex = 2
        Me.btnZoom100.Text = "100 %"
        Me.btnZoom100.UseVisualStyleBackColor = True
        '
        'trkZoom
        '
        Me.trkZoom.AutoSize = False
        Me.trkZoom.Location = New System.Drawing.Point(44, 2)
        Me.trkZoom.Maximum = 100
        Me.trkZoom.Name = "trkZoom"
        Me.trkZoom.Size = New System.Drawing.Size(77, 24)
        Me.trkZoom.TabIndex = 1
        Me.trkZoom.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(37, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Zoom:"
        '
        'GfControlContainer1
        '
        Me.GfControlContainer1.AllowDrop = True
        Me.GfControlContainer1.BackColor = System.Drawing.SystemColors.Control
        Me.GfControlContainer1.Controls.Add(Me.PanelVZoomButtons)
        Me.GfControlContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GfControlContainer1.Location = New System.Drawing.Point(0, 0)
        Me.GfControlContainer1.Name = "GfControlContainer1"
        Me.GfControlContainer1.Size = New System.Drawing.Size(390, 238)
        Me.GfControlContainer1.TabIndex = 6
        Me.GfControlContainer1.TabStop = True
        '
        'PanelVZoomButtons
        '
        Me.PanelVZoomButtons.Controls.Add(Me.btnVZoomIn)
        Me.PanelVZoomButtons.Controls.Add(Me.btnVZoomOut)
        Me.PanelVZoomButtons.Location = New System.Drawing.Point(372, 165)
        Me.PanelVZoomButtons.Name = "PanelVZoomButtons"
        Me.PanelVZoomButtons.Size = New System.Drawing.Size(18, 38)
        Me.PanelVZoomButtons.TabIndex = 1
        '
        'btnVZoomIn
        '
        Me.btnVZoomIn.BackgroundImage = CType(resources.GetObject("btnVZoomIn.BackgroundImage"), System.Drawing.Image)
        Me.btnVZoomIn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVZoomIn.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnVZoomIn.Location = New System.Drawing.Point(0, 0)
        Me.btnVZoomIn.Margin = New System.Windows.Forms.Padding(4)
        Me.btnVZoomIn.Name = "btnVZoomIn"
        Me.btnVZoomIn.Size = New System.Drawing.Size(19, 19)
        Me.btnVZoomIn.TabIndex = 0
        Me.btnVZoomIn.Tag = "1"
        Me.ToolTip1.SetToolTip(Me.btnVZoomIn, "Vertical Zoom in")
        Me.btnVZoomIn.UseVisualStyleBackColor = True
        '
        'btnVZoomOut
        '
        Me.btnVZoomOut.BackgroundImage = CType(resources.GetObject("btnVZoomOut.BackgroundImage"), System.Drawing.Image)
        Me.btnVZoomOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVZoomOut.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnVZoomOut.Location = New System.Drawing.Point(0, 18)
        Me.btnVZoomOut.Margin = New System.Windows.Forms.Padding(4)
        Me.btnVZoomOut.Name = "btnVZoomOut"
        Me.btnVZoomOut.Size = New System.Drawing.Size(19, 19)
        Me.btnVZoomOut.TabIndex = 0
        Me.btnVZoomOut.Tag = "-1"
        Me.ToolTip1.SetToolTip(Me.btnVZoomOut, "Vertical Zoom Out")
        Me.btnVZoomOut.UseVisualStyleBackColor = True
        '
        'btnVideoBarZoomOut
        '
        Me.btnVideoBarZoomOut.BackgroundImage = CType(resources.GetObject("btnVideoBarZoomOut.BackgroundImage"), System.Drawing.Image)
        Me.btnVideoBarZoomOut.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVideoBarZoomOut.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVideoBarZoomOut.Location = New System.Drawing.Point(304, 2)
        Me.btnVideoBarZoomOut.Name = "btnVideoBarZoomOut"
        Me.btnVideoBarZoomOut.Size = New System.Drawing.Size(21, 20)
        Me.btnVideoBarZoomOut.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnVideoBarZoomOut, "Smaller snapshots")
        Me.btnVideoBarZoomOut.UseVisualStyleBackColor = True
        '
        'btnVideoBarZoomIn
        '
        Me.btnVideoBarZoomIn.BackgroundImage = CType(resources.GetObject("btnVideoBarZoomIn.BackgroundImage"), System.Drawing.Image)
        Me.btnVideoBarZoomIn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.btnVideoBarZoomIn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnVideoBarZoomIn.Location = New System.Drawing.Point(280, 2)
        Me.btnVideoBarZoomIn.Name = "btnVideoBarZoomIn"
        Me.btnVideoBarZoomIn.Size = New System.Drawing.Size(21, 20)
        Me.btnVideoBarZoomIn.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.btnVideoBarZoomIn, "Larger Snapshots")
        Me.btnVideoBarZoomIn.UseVisualStyleBackColor = True
        '
        'chkShuffle
        '
        Me.chkShuffle.AutoSize = True
        Me.chkShuffle.Location = New System.Drawing.Point(220, 12)
        Me.chkShuffle.Name = "chkShuffle"
        Me.chkShuffle.Size = New System.Drawing.Size(59, 17)
        Me.chkShuffle.TabIndex = 2
        Me.chkShuffle.Text = "Shuffle"
        Me.ToolTip1.SetToolTip(Me.chkShuffle, "This will preserve the distance between events when moving/resizing (Shortcut: F)")
        Me.chkShuffle.UseVisualStyleBackColor = True
        '
        'btnEditDefault
        '
        Me.btnEditDefault.Image = CType(resources.GetObject("btnEditDefault.Image"), System.Drawing.Image)
        Me.btnEditDefault.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditDefault.Location = New System.Drawing.Point(64, 3)
        Me.btnEditDefault.Name = "btnEditDefault"
        Me.btnEditDefault.Size = New System.Drawing.Size(69, 24)
        Me.btnEditDefault.TabIndex = 0
        Me.btnEditDefault.TabStop = False
        Me.btnEditDefault.Text = "Default"
        Me.btnEditDefault.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnEditDefault, "Default editing mode (Shortcut F3)")
        Me.btnEditDefault.UseVisualStyleBackColor = True
        '
        'btnEditBrush
        '
        Me.btnEditBrush.Image = CType(resources.GetObject("btnEditBrush.Image"), System.Drawing.Image)
        Me.btnEditBrush.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditBrush.Location = New System.Drawing.Point(139, 3)
        Me.btnEditBrush.Name = "btnEditBrush"
        Me.btnEditBrush.Size = New System.Drawing.Size(75, 24)
        Me.btnEditBrush.TabIndex = 0
        Me.btnEditBrush.TabStop = False
        Me.btnEditBrush.Text = "Brush"
        Me.btnEditBrush.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip1.SetToolTip(Me.btnEditBrush, "Brush editing mode (Shortcut F4)")
        Me.btnEditBrush.UseVisualStyleBackColor = True
        '
        'mnuAudChannelGridRClick
        '
        Me.mnuAudChannelGridRClick.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctBtn_Paste1, Me.ToolStripMenuItem1, Me.ctBtn_AddAudioFile})
        Me.mnuAudChannelGridRClick.Name = "mnuAudChannelGridRClick"
        Me.mnuAudChannelGridRClick.Size = New System.Drawing.Size(158, 54)
        '
        'ctBtn_Paste1
        '
        Me.ctBtn_Paste1.Name = "ctBtn_Paste1"
        Me.ctBtn_Paste1.Size = New System.Drawing.Size(157, 22)
        Me.ctBtn_Paste1.Text = "Paste"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(154, 6)
        '
        'ctBtn_AddAudioFile
        '
        Me.ctBtn_AddAudioFile.Name = "ctBtn_AddAudioFile"
        Me.ctBtn_AddAudioFile.Size = New System.Drawing.Size(157, 22)
        Me.ctBtn_AddAudioFile.Text = "Add audio file..."
        '
        'PanelVideo
        '
        Me.PanelVideo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelVideo.Controls.Add(Me.lblSnapshotSize)
        Me.PanelVideo.Controls.Add(Me.btnVideoBarZoomOut)
        Me.PanelVideo.Controls.Add(Me.btnVideoBarZoomIn)
        Me.PanelVideo.Controls.Add(Me.lblHideVideo)
        Me.PanelVideo.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelVideo.Location = New System.Drawing.Point(0, 31)
        Me.PanelVideo.Name = "PanelVideo"
        Me.PanelVideo.Size = New System.Drawing.Size(698, 39)
        Me.PanelVideo.TabIndex = 6
        Me.PanelVideo.Visible = False
        '
        'lblSnapshotSize
        '
        Me.lblSnapshotSize.AutoSize = True
        Me.lblSnapshotSize.Location = New System.Drawing.Point(201, 6)
        Me.lblSnapshotSize.Name = "lblSnapshotSize"
        Me.lblSnapshotSize.Size = New System.Drawing.Size(73, 13)
        Me.lblSnapshotSize.TabIndex = 2
        Me.lblSnapshotSize.Text = "Snapshot size"
        '
        'lblHideVideo
        '
        Me.lblHideVideo.AutoSize = True
        Me.lblHideVideo.Location = New System.Drawing.Point(3, 6)
        Me.lblHideVideo.Name = "lblHideVideo"
        Me.lblHideVideo.Size = New System.Drawing.Size(96, 13)
        Me.lblHideVideo.TabIndex = 0
        Me.lblHideVideo.TabStop = True
        Me.lblHideVideo.Text = "Hide Snapshot Bar"
        '
        'RulerPanel
        '
        Me.RulerPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.RulerPanel.Controls.Add(Me.chkShuffle)
        Me.RulerPanel.Controls.Add(Me.Label1)
        Me.RulerPanel.Controls.Add(Me.btnEditDefault)
        Me.RulerPanel.Controls.Add(Me.btnEditBrush)
        Me.RulerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.RulerPanel.Location = New System.Drawing.Point(0, 0)
        Me.RulerPanel.Name = "RulerPanel"
        Me.RulerPanel.Size = New System.Drawing.Size(698, 31)
        Me.RulerPanel.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Edit Mode"
        '
        'frmTrackEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(698, 457)
        Me.Controls.Add(Me.PanelVideo)
        Me.Controls.Add(Me.PanelContainer)
        Me.Controls.Add(Me.RulerPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrackEditor"
        Me.Text = "Track Editor"
        Me.PanelContainer.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.trkZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GfControlContainer1.ResumeLayout(False)
        Me.PanelVZoomButtons.ResumeLayout(False)
        Me.mnuAudChannelGridRClick.ResumeLayout(False)
        Me.PanelVideo.ResumeLayout(False)
        Me.PanelVideo.PerformLayout()
        Me.RulerPanel.ResumeLayout(False)
        Me.RulerPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Private components As System.ComponentModel.IContainer
    Friend WithEvents RulerPanel As GlobalDefinitions.DoubleBufferedPanel
    Friend WithEvents frmThreadTimer As System.Windows.Forms.Timer
    Friend WithEvents btnEditDefault As System.Windows.Forms.Button
    Friend WithEvents btnEditBrush As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PanelContainer As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As HScrollBarFloat
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private d As System.Drawing.Pen
    Private f As System.Drawing.SolidBrush
    Friend WithEvents GfControlContainer1 As BriteRel.GFControlContainer
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents PanelVideo As GlobalDefinitions.DoubleBufferedPanel
    Friend WithEvents lblHideVideo As System.Windows.Forms.LinkLabel
    Friend WithEvents btnVideoBarZoomOut As System.Windows.Forms.Button
    Friend WithEvents btnVideoBarZoomIn As System.Windows.Forms.Button
    Friend WithEvents lblSnapshotSize As System.Windows.Forms.Label
    Friend WithEvents btnVZoomIn As System.Windows.Forms.Button
    Friend WithEvents PanelVZoomButtons As System.Windows.Forms.Panel
    Friend WithEvents btnVZoomOut As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents mnuAudChannelGridRClick As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctBtn_Paste1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ctBtn_AddAudioFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnZoom100 As System.Windows.Forms.Button
    Friend WithEvents trkZoom As System.Windows.Forms.TrackBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkShuffle As System.Windows.Forms.CheckBox
    Friend WithEvents tmrMouseMiddleButton As System.Windows.Forms.Timer

End Class
