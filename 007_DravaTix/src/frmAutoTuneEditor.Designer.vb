<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutoTuneEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutoTuneEditor))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.btnDbgLoadAudioFile = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnVZoomIn = New System.Windows.Forms.ToolStripButton
        Me.btnVZoomOut = New System.Windows.Forms.ToolStripButton
        Me.btnHZoomIn = New System.Windows.Forms.ToolStripButton
        Me.btnHZoomOut = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAutoTune = New System.Windows.Forms.ToolStripButton
        Me.btnDbgSaveAsAudio = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPitchINC = New System.Windows.Forms.ToolStripButton
        Me.btnPitchDEC = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnMakeFlat = New System.Windows.Forms.ToolStripButton
        Me.btnSelectAll = New System.Windows.Forms.ToolStripButton
        Me.btnPlay = New System.Windows.Forms.ToolStripButton
        Me.btnStop = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnSave = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnLoadProject = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnBypass = New System.Windows.Forms.ToolStripButton
        Me.btnPostProc = New System.Windows.Forms.ToolStripButton
        Me.btnHarmOnly = New System.Windows.Forms.ToolStripButton
        Me.btnLowCut = New System.Windows.Forms.ToolStripButton
        Me.btnMix = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnRaspInc = New System.Windows.Forms.ToolStripButton
        Me.btnRaspDec = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.txtLFODepth = New System.Windows.Forms.ToolStripTextBox
        Me.btnSetSelectedRange = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.btnBackingTrack = New System.Windows.Forms.ToolStripButton
        Me.Panel1 = New GlobalDefinitions.DoubleBufferedPanel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.tmrPlaybackCursor = New System.Windows.Forms.Timer(Me.components)
        Me.btnChangeFreq = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 431)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(905, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnDbgLoadAudioFile, Me.ToolStripSeparator1, Me.btnVZoomIn, Me.btnVZoomOut, Me.btnHZoomIn, Me.btnHZoomOut, Me.ToolStripSeparator2, Me.btnAutoTune, Me.btnDbgSaveAsAudio, Me.ToolStripSeparator3, Me.btnPitchINC, Me.btnPitchDEC, Me.ToolStripSeparator4, Me.btnMakeFlat, Me.btnChangeFreq, Me.btnSelectAll, Me.btnPlay, Me.btnStop, Me.ToolStripSeparator5, Me.btnSave, Me.ToolStripSeparator6, Me.btnLoadProject, Me.ToolStripSeparator8, Me.btnBypass, Me.btnPostProc, Me.btnHarmOnly, Me.btnLowCut, Me.btnMix, Me.ToolStripSeparator7, Me.btnRaspInc, Me.btnRaspDec, Me.ToolStripSeparator9, Me.txtLFODepth, Me.btnSetSelectedRange, Me.ToolStripSeparator10, Me.btnBackingTrack})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(905, 46)
        Me.ToolStrip1.TabIndex = 3
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnDbgLoadAudioFile
        '
        Me.btnDbgLoadAudioFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDbgLoadAudioFile.Image = CType(resources.GetObject("btnDbgLoadAudioFile.Image"), System.Drawing.Image)
        Me.btnDbgLoadAudioFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDbgLoadAudioFile.Name = "btnDbgLoadAudioFile"
        Me.btnDbgLoadAudioFile.Size = New System.Drawing.Size(72, 19)
        Me.btnDbgLoadAudioFile.Text = "Load Audio"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'btnVZoomIn
        '
        Me.btnVZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVZoomIn.Image = CType(resources.GetObject("btnVZoomIn.Image"), System.Drawing.Image)
        Me.btnVZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVZoomIn.Name = "btnVZoomIn"
        Me.btnVZoomIn.Size = New System.Drawing.Size(26, 19)
        Me.btnVZoomIn.Text = "V+"
        '
        'btnVZoomOut
        '
        Me.btnVZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnVZoomOut.Image = CType(resources.GetObject("btnVZoomOut.Image"), System.Drawing.Image)
        Me.btnVZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVZoomOut.Name = "btnVZoomOut"
        Me.btnVZoomOut.Size = New System.Drawing.Size(23, 19)
        Me.btnVZoomOut.Text = "V-"
        '
        'btnHZoomIn
        '
        Me.btnHZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHZoomIn.Image = CType(resources.GetObject("btnHZoomIn.Image"), System.Drawing.Image)
        Me.btnHZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHZoomIn.Name = "btnHZoomIn"
        Me.btnHZoomIn.Size = New System.Drawing.Size(28, 19)
        Me.btnHZoomIn.Text = "H+"
        '
        'btnHZoomOut
        '
        Me.btnHZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHZoomOut.Image = CType(resources.GetObject("btnHZoomOut.Image"), System.Drawing.Image)
        Me.btnHZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHZoomOut.Name = "btnHZoomOut"
        Me.btnHZoomOut.Size = New System.Drawing.Size(25, 19)
        Me.btnHZoomOut.Text = "H-"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'btnAutoTune
        '
        Me.btnAutoTune.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAutoTune.Image = CType(resources.GetObject("btnAutoTune.Image"), System.Drawing.Image)
        Me.btnAutoTune.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAutoTune.Name = "btnAutoTune"
        Me.btnAutoTune.Size = New System.Drawing.Size(64, 19)
        Me.btnAutoTune.Text = "Auto tune"
        '
        'btnDbgSaveAsAudio
        '
        Me.btnDbgSaveAsAudio.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnDbgSaveAsAudio.Image = CType(resources.GetObject("btnDbgSaveAsAudio.Image"), System.Drawing.Image)
        Me.btnDbgSaveAsAudio.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDbgSaveAsAudio.Name = "btnDbgSaveAsAudio"
        Me.btnDbgSaveAsAudio.Size = New System.Drawing.Size(101, 19)
        Me.btnDbgSaveAsAudio.Text = "Save as audio file"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 23)
        '
        'btnPitchINC
        '
        Me.btnPitchINC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPitchINC.Image = CType(resources.GetObject("btnPitchINC.Image"), System.Drawing.Image)
        Me.btnPitchINC.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPitchINC.Name = "btnPitchINC"
        Me.btnPitchINC.Size = New System.Drawing.Size(61, 19)
        Me.btnPitchINC.Text = "Pitch INC"
        '
        'btnPitchDEC
        '
        Me.btnPitchDEC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPitchDEC.Image = CType(resources.GetObject("btnPitchDEC.Image"), System.Drawing.Image)
        Me.btnPitchDEC.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPitchDEC.Name = "btnPitchDEC"
        Me.btnPitchDEC.Size = New System.Drawing.Size(63, 19)
        Me.btnPitchDEC.Text = "Pitch DEC"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 23)
        '
        'btnMakeFlat
        '
        Me.btnMakeFlat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMakeFlat.Image = CType(resources.GetObject("btnMakeFlat.Image"), System.Drawing.Image)
        Me.btnMakeFlat.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMakeFlat.Name = "btnMakeFlat"
        Me.btnMakeFlat.Size = New System.Drawing.Size(62, 19)
        Me.btnMakeFlat.Text = "Make Flat"
        '
        'btnSelectAll
        '
        Me.btnSelectAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSelectAll.Image = CType(resources.GetObject("btnSelectAll.Image"), System.Drawing.Image)
        Me.btnSelectAll.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelectAll.Name = "btnSelectAll"
        Me.btnSelectAll.Size = New System.Drawing.Size(59, 19)
        Me.btnSelectAll.Text = "Select All"
        '
        'btnPlay
        '
        Me.btnPlay.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPlay.Image = CType(resources.GetObject("btnPlay.Image"), System.Drawing.Image)
        Me.btnPlay.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPlay.Name = "btnPlay"
        Me.btnPlay.Size = New System.Drawing.Size(23, 20)
        Me.btnPlay.Text = "Play"
        '
        'btnStop
        '
        Me.btnStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnStop.Image = CType(resources.GetObject("btnStop.Image"), System.Drawing.Image)
        Me.btnStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(23, 20)
        Me.btnStop.Text = "Stop"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 23)
        '
        'btnSave
        '
        Me.btnSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 19)
        Me.btnSave.Text = "Save project"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 23)
        '
        'btnLoadProject
        '
        Me.btnLoadProject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnLoadProject.Image = CType(resources.GetObject("btnLoadProject.Image"), System.Drawing.Image)
        Me.btnLoadProject.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLoadProject.Name = "btnLoadProject"
        Me.btnLoadProject.Size = New System.Drawing.Size(77, 19)
        Me.btnLoadProject.Text = "Load Project"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 23)
        '
        'btnBypass
        '
        Me.btnBypass.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBypass.Image = CType(resources.GetObject("btnBypass.Image"), System.Drawing.Image)
        Me.btnBypass.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBypass.Name = "btnBypass"
        Me.btnBypass.Size = New System.Drawing.Size(47, 19)
        Me.btnBypass.Text = "Bypass"
        '
        'btnPostProc
        '
        Me.btnPostProc.CheckOnClick = True
        Me.btnPostProc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPostProc.Image = CType(resources.GetObject("btnPostProc.Image"), System.Drawing.Image)
        Me.btnPostProc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPostProc.Name = "btnPostProc"
        Me.btnPostProc.Size = New System.Drawing.Size(94, 19)
        Me.btnPostProc.Text = "Post Processing"
        '
        'btnHarmOnly
        '
        Me.btnHarmOnly.CheckOnClick = True
        Me.btnHarmOnly.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnHarmOnly.Image = CType(resources.GetObject("btnHarmOnly.Image"), System.Drawing.Image)
        Me.btnHarmOnly.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnHarmOnly.Name = "btnHarmOnly"
        Me.btnHarmOnly.Size = New System.Drawing.Size(82, 19)
        Me.btnHarmOnly.Text = "PP harm only"
        '
        'btnLowCut
        '
        Me.btnLowCut.CheckOnClick = True
        Me.btnLowCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnLowCut.Image = CType(resources.GetObject("btnLowCut.Image"), System.Drawing.Image)
        Me.btnLowCut.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLowCut.Name = "btnLowCut"
        Me.btnLowCut.Size = New System.Drawing.Size(69, 19)
        Me.btnLowCut.Text = "PP LowCut"
        '
        'btnMix
        '
        Me.btnMix.CheckOnClick = True
        Me.btnMix.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMix.Image = CType(resources.GetObject("btnMix.Image"), System.Drawing.Image)
        Me.btnMix.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMix.Name = "btnMix"
        Me.btnMix.Size = New System.Drawing.Size(30, 19)
        Me.btnMix.Text = "Mix"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 23)
        '
        'btnRaspInc
        '
        Me.btnRaspInc.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRaspInc.Image = CType(resources.GetObject("btnRaspInc.Image"), System.Drawing.Image)
        Me.btnRaspInc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRaspInc.Name = "btnRaspInc"
        Me.btnRaspInc.Size = New System.Drawing.Size(44, 19)
        Me.btnRaspInc.Text = "Rasp+"
        '
        'btnRaspDec
        '
        Me.btnRaspDec.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnRaspDec.Image = CType(resources.GetObject("btnRaspDec.Image"), System.Drawing.Image)
        Me.btnRaspDec.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRaspDec.Name = "btnRaspDec"
        Me.btnRaspDec.Size = New System.Drawing.Size(41, 19)
        Me.btnRaspDec.Text = "Rasp-"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 23)
        '
        'txtLFODepth
        '
        Me.txtLFODepth.Name = "txtLFODepth"
        Me.txtLFODepth.Size = New System.Drawing.Size(30, 23)
        Me.txtLFODepth.Text = "0.12"
        '
        'btnSetSelectedRange
        '
        Me.btnSetSelectedRange.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnSetSelectedRange.Image = CType(resources.GetObject("btnSetSelectedRange.Image"), System.Drawing.Image)
        Me.btnSetSelectedRange.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSetSelectedRange.Name = "btnSetSelectedRange"
        Me.btnSetSelectedRange.Size = New System.Drawing.Size(87, 19)
        Me.btnSetSelectedRange.Text = "Set to selected"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 23)
        '
        'btnBackingTrack
        '
        Me.btnBackingTrack.CheckOnClick = True
        Me.btnBackingTrack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnBackingTrack.Image = CType(resources.GetObject("btnBackingTrack.Image"), System.Drawing.Image)
        Me.btnBackingTrack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBackingTrack.Name = "btnBackingTrack"
        Me.btnBackingTrack.Size = New System.Drawing.Size(85, 19)
        Me.btnBackingTrack.Text = "Backing Track"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.VScrollBar1)
        Me.Panel1.Controls.Add(Me.HScrollBar1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 46)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(905, 385)
        Me.Panel1.TabIndex = 4
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 4
        Me.VScrollBar1.Location = New System.Drawing.Point(887, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(18, 367)
        Me.VScrollBar1.TabIndex = 1
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar1.LargeChange = 100
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 367)
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(905, 18)
        Me.HScrollBar1.SmallChange = 20
        Me.HScrollBar1.TabIndex = 0
        '
        'tmrPlaybackCursor
        '
        Me.tmrPlaybackCursor.Enabled = True
        Me.tmrPlaybackCursor.Interval = 25
        '
        'btnChangeFreq
        '
        Me.btnChangeFreq.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnChangeFreq.Image = CType(resources.GetObject("btnChangeFreq.Image"), System.Drawing.Image)
        Me.btnChangeFreq.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnChangeFreq.Name = "btnChangeFreq"
        Me.btnChangeFreq.Size = New System.Drawing.Size(78, 19)
        Me.btnChangeFreq.Text = "Change Freq"
        '
        'frmAutoTuneEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(905, 453)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.KeyPreview = True
        Me.Name = "frmAutoTuneEditor"
        Me.Text = "frmAutoTuneEditor"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnDbgLoadAudioFile As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As GlobalDefinitions.DoubleBufferedPanel
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents btnHZoomIn As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHZoomOut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAutoTune As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDbgSaveAsAudio As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPitchINC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPitchDEC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMakeFlat As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelectAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPlay As System.Windows.Forms.ToolStripButton
    Friend WithEvents tmrPlaybackCursor As System.Windows.Forms.Timer
    Friend WithEvents btnStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLoadProject As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBypass As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPostProc As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHarmOnly As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLowCut As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMix As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnRaspInc As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRaspDec As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents txtLFODepth As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBackingTrack As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSetSelectedRange As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnChangeFreq As System.Windows.Forms.ToolStripButton
End Class
