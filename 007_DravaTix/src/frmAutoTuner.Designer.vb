<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoTuner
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoTuner))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblNoteN = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.combo1 = New System.Windows.Forms.ToolStripComboBox
        Me.btnAudioTest = New System.Windows.Forms.ToolStripButton
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton
        Me.btnTest = New System.Windows.Forms.ToolStripButton
        Me.btnSaveToAudio = New System.Windows.Forms.ToolStripButton
        Me.btnViewFreqBand = New System.Windows.Forms.ToolStripButton
        Me.btnViewMode = New System.Windows.Forms.ToolStripButton
        Me.btnDoAvg = New System.Windows.Forms.ToolStripButton
        Me.btnPeakCheck = New System.Windows.Forms.ToolStripButton
        Me.btnHarmLeyend = New System.Windows.Forms.ToolStripButton
        Me.btnSwitchBuffer = New System.Windows.Forms.ToolStripButton
        Me.btnZoom = New System.Windows.Forms.ToolStripDropDownButton
        Me.btnZoom1 = New System.Windows.Forms.ToolStripMenuItem
        Me.btnZoom2 = New System.Windows.Forms.ToolStripMenuItem
        Me.btnZoom3 = New System.Windows.Forms.ToolStripMenuItem
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.Panel2 = New GlobalDefinitions.DoubleBufferedPanel
        Me.Panel1 = New GlobalDefinitions.DoubleBufferedPanel
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblNoteN})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 463)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(762, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblNoteN
        '
        Me.lblNoteN.Name = "lblNoteN"
        Me.lblNoteN.Size = New System.Drawing.Size(45, 17)
        Me.lblNoteN.Text = "Note N"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.combo1, Me.btnAudioTest, Me.btnRefresh, Me.btnTest, Me.btnSaveToAudio, Me.btnViewFreqBand, Me.btnViewMode, Me.btnDoAvg, Me.btnPeakCheck, Me.btnHarmLeyend, Me.btnSwitchBuffer, Me.btnZoom})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(762, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'combo1
        '
        Me.combo1.Name = "combo1"
        Me.combo1.Size = New System.Drawing.Size(121, 25)
        '
        'btnAudioTest
        '
        Me.btnAudioTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAudioTest.Image = CType(resources.GetObject("btnAudioTest.Image"), System.Drawing.Image)
        Me.btnAudioTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAudioTest.Name = "btnAudioTest"
        Me.btnAudioTest.Size = New System.Drawing.Size(103, 22)
        Me.btnAudioTest.Text = "Audio Player Test"
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(50, 22)
        Me.btnRefresh.Text = "Refresh"
        '
        'btnTest
        '
        Me.btnTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnTest.Image = CType(resources.GetObject("btnTest.Image"), System.Drawing.Image)
        Me.btnTest.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(33, 22)
        Me.btnTest.Text = "Test"
        '
        'btnSaveToAudio
        '
        Me.btnSaveToAudio.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSaveToAudio.Image = CType(resources.GetObject("btnSaveToAudio.Image"), System.Drawing.Image)
        Me.btnSaveToAudio.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveToAudio.Name = "btnSaveToAudio"
        Me.btnSaveToAudio.Size = New System.Drawing.Size(82, 22)
        Me.btnSaveToAudio.Text = "Save to audio"
        '
        'btnViewFreqBand
        '
        Me.btnViewFreqBand.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnViewFreqBand.Image = CType(resources.GetObject("btnViewFreqBand.Image"), System.Drawing.Image)
        Me.btnViewFreqBand.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewFreqBand.Name = "btnViewFreqBand"
        Me.btnViewFreqBand.Size = New System.Drawing.Size(90, 22)
        Me.btnViewFreqBand.Text = "View freq band"
        '
        'btnViewMode
        '
        Me.btnViewMode.CheckOnClick = True
        Me.btnViewMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnViewMode.Image = CType(resources.GetObject("btnViewMode.Image"), System.Drawing.Image)
        Me.btnViewMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewMode.Name = "btnViewMode"
        Me.btnViewMode.Size = New System.Drawing.Size(70, 22)
        Me.btnViewMode.Text = "View Mode"
        '
        'btnDoAvg
        '
        Me.btnDoAvg.CheckOnClick = True
        Me.btnDoAvg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDoAvg.Image = CType(resources.GetObject("btnDoAvg.Image"), System.Drawing.Image)
        Me.btnDoAvg.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDoAvg.Name = "btnDoAvg"
        Me.btnDoAvg.Size = New System.Drawing.Size(50, 22)
        Me.btnDoAvg.Text = "Do Avg"
        '
        'btnPeakCheck
        '
        Me.btnPeakCheck.CheckOnClick = True
        Me.btnPeakCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPeakCheck.Image = CType(resources.GetObject("btnPeakCheck.Image"), System.Drawing.Image)
        Me.btnPeakCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPeakCheck.Name = "btnPeakCheck"
        Me.btnPeakCheck.Size = New System.Drawing.Size(100, 22)
        Me.btnPeakCheck.Text = "PeakCheckMode"
        '
        'btnHarmLeyend
        '
        Me.btnHarmLeyend.CheckOnClick = True
        Me.btnHarmLeyend.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHarmLeyend.Image = CType(resources.GetObject("btnHarmLeyend.Image"), System.Drawing.Image)
        Me.btnHarmLeyend.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHarmLeyend.Name = "btnHarmLeyend"
        Me.btnHarmLeyend.Size = New System.Drawing.Size(142, 19)
        Me.btnHarmLeyend.Text = "Show Posible Harmonics"
        '
        'btnSwitchBuffer
        '
        Me.btnSwitchBuffer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSwitchBuffer.Image = CType(resources.GetObject("btnSwitchBuffer.Image"), System.Drawing.Image)
        Me.btnSwitchBuffer.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSwitchBuffer.Name = "btnSwitchBuffer"
        Me.btnSwitchBuffer.Size = New System.Drawing.Size(91, 19)
        Me.btnSwitchBuffer.Text = "Buffer: Original"
        '
        'btnZoom
        '
        Me.btnZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnZoom.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnZoom1, Me.btnZoom2, Me.btnZoom3})
        Me.btnZoom.Image = CType(resources.GetObject("btnZoom.Image"), System.Drawing.Image)
        Me.btnZoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnZoom.Name = "btnZoom"
        Me.btnZoom.Size = New System.Drawing.Size(52, 19)
        Me.btnZoom.Text = "Zoom"
        '
        'btnZoom1
        '
        Me.btnZoom1.Name = "btnZoom1"
        Me.btnZoom1.Size = New System.Drawing.Size(136, 22)
        Me.btnZoom1.Text = "Small (1)"
        '
        'btnZoom2
        '
        Me.btnZoom2.Name = "btnZoom2"
        Me.btnZoom2.Size = New System.Drawing.Size(136, 22)
        Me.btnZoom2.Text = "Medium (2)"
        '
        'btnZoom3
        '
        Me.btnZoom3.Name = "btnZoom3"
        Me.btnZoom3.Size = New System.Drawing.Size(136, 22)
        Me.btnZoom3.Text = "Large (4)"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.Location = New System.Drawing.Point(744, 25)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 438)
        Me.VScrollBar1.TabIndex = 3
        '
        'Panel2
        '
        Me.Panel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Panel2.Location = New System.Drawing.Point(0, 322)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(269, 141)
        Me.Panel2.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Location = New System.Drawing.Point(0, 28)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(441, 270)
        Me.Panel1.TabIndex = 1
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar1.LargeChange = 10000
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 252)
        Me.HScrollBar1.Maximum = 150000
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(441, 18)
        Me.HScrollBar1.SmallChange = 512
        Me.HScrollBar1.TabIndex = 0
        '
        'frmAutoTuner
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(762, 485)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.DoubleBuffered = True
        Me.Name = "frmAutoTuner"
        Me.Text = "frmAutoTuner"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel1 As GlobalDefinitions.DoubleBufferedPanel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents combo1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAudioTest As System.Windows.Forms.ToolStripButton
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents btnTest As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSaveToAudio As System.Windows.Forms.ToolStripButton
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents btnViewFreqBand As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblNoteN As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnDoAvg As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel2 As GlobalDefinitions.DoubleBufferedPanel
    Friend WithEvents btnPeakCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHarmLeyend As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSwitchBuffer As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnZoom As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents btnZoom1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnZoom2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnZoom3 As System.Windows.Forms.ToolStripMenuItem
End Class
