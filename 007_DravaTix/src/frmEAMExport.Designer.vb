<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEAMExport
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEAMExport))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.ExportDialog = New System.Windows.Forms.SaveFileDialog()
        Me.pnlExpStillVideo = New System.Windows.Forms.Panel()
        Me.chkPlayVideoStill = New System.Windows.Forms.CheckBox()
        Me.btnCreateStillVideo = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.picPreview = New System.Windows.Forms.PictureBox()
        Me.btnBrowseImage = New System.Windows.Forms.Button()
        Me.lblImageFile = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ImageDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.pnlOptions = New System.Windows.Forms.Panel()
        Me.btnExpVideoMix = New ctrlFlatButton()
        Me.btnExpVideoStill = New ctrlFlatButton()
        Me.btnExpAudio = New ctrlFlatButton()
        Me.pnlExportToVideo = New System.Windows.Forms.Panel()
        Me.chkPlayVideo = New System.Windows.Forms.CheckBox()
        Me.pnlEncSettings = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.radioEnc2 = New System.Windows.Forms.RadioButton()
        Me.radioEnc1 = New System.Windows.Forms.RadioButton()
        Me.btnCreateVideoMix = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.SaveMP4Dialog = New System.Windows.Forms.SaveFileDialog()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlExpStillVideo.SuspendLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlOptions.SuspendLayout()
        Me.pnlExportToVideo.SuspendLayout()
        Me.pnlEncSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(96, 66)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(248, 42)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Export to an audio file such as Windows media Audio, MP4 and Wave file."
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(94, 165)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(250, 32)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Export to a video file, that will display a single image for the duration of the " & _
            "entire video."
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(94, 289)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(247, 28)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Export to a video file, that will use the same video in the project, but with the" & _
            " updated audio."
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(94, 197)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(250, 31)
        Me.Label4.TabIndex = 1
        Me.Label4.Text = "This is a simple way to create a video for an audio only project."
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(7, 132)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(83, 87)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(7, 26)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(83, 89)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 2
        Me.PictureBox1.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(7, 252)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(81, 92)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 3
        Me.PictureBox3.TabStop = False
        '
        'ExportDialog
        '
        Me.ExportDialog.DefaultExt = "*.wav"
        Me.ExportDialog.Filter = "WAVE file|*.wav|Windows media audio file|*.wma"
        Me.ExportDialog.Title = "Export to..."
        '
        'pnlExpStillVideo
        '
        Me.pnlExpStillVideo.AllowDrop = True
        Me.pnlExpStillVideo.BackColor = System.Drawing.Color.White
        Me.pnlExpStillVideo.Controls.Add(Me.chkPlayVideoStill)
        Me.pnlExpStillVideo.Controls.Add(Me.btnCreateStillVideo)
        Me.pnlExpStillVideo.Controls.Add(Me.Label6)
        Me.pnlExpStillVideo.Controls.Add(Me.picPreview)
        Me.pnlExpStillVideo.Controls.Add(Me.btnBrowseImage)
        Me.pnlExpStillVideo.Controls.Add(Me.lblImageFile)
        Me.pnlExpStillVideo.Controls.Add(Me.Label5)
        Me.pnlExpStillVideo.Location = New System.Drawing.Point(751, 4)
        Me.pnlExpStillVideo.Name = "pnlExpStillVideo"
        Me.pnlExpStillVideo.Size = New System.Drawing.Size(341, 352)
        Me.pnlExpStillVideo.TabIndex = 4
        Me.pnlExpStillVideo.Visible = False
        '
        'chkPlayVideoStill
        '
        Me.chkPlayVideoStill.AutoSize = True
        Me.chkPlayVideoStill.Location = New System.Drawing.Point(10, 323)
        Me.chkPlayVideoStill.Name = "chkPlayVideoStill"
        Me.chkPlayVideoStill.Size = New System.Drawing.Size(146, 17)
        Me.chkPlayVideoStill.TabIndex = 7
        Me.chkPlayVideoStill.Text = "Play video after encoding"
        Me.chkPlayVideoStill.UseVisualStyleBackColor = True
        '
        'btnCreateStillVideo
        '
        Me.btnCreateStillVideo.Enabled = False
        Me.btnCreateStillVideo.Location = New System.Drawing.Point(224, 311)
        Me.btnCreateStillVideo.Name = "btnCreateStillVideo"
        Me.btnCreateStillVideo.Size = New System.Drawing.Size(114, 38)
        Me.btnCreateStillVideo.TabIndex = 2
        Me.btnCreateStillVideo.Text = "Create video"
        Me.btnCreateStillVideo.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Location = New System.Drawing.Point(6, 15)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(250, 19)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Export to Video file using image"
        '
        'picPreview
        '
        Me.picPreview.Location = New System.Drawing.Point(37, 110)
        Me.picPreview.Name = "picPreview"
        Me.picPreview.Size = New System.Drawing.Size(268, 203)
        Me.picPreview.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picPreview.TabIndex = 3
        Me.picPreview.TabStop = False
        '
        'btnBrowseImage
        '
        Me.btnBrowseImage.Location = New System.Drawing.Point(256, 51)
        Me.btnBrowseImage.Name = "btnBrowseImage"
        Me.btnBrowseImage.Size = New System.Drawing.Size(82, 28)
        Me.btnBrowseImage.TabIndex = 1
        Me.btnBrowseImage.Text = "Browse...."
        Me.btnBrowseImage.UseVisualStyleBackColor = True
        '
        'lblImageFile
        '
        Me.lblImageFile.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblImageFile.Location = New System.Drawing.Point(7, 89)
        Me.lblImageFile.Name = "lblImageFile"
        Me.lblImageFile.Size = New System.Drawing.Size(298, 15)
        Me.lblImageFile.TabIndex = 0
        Me.lblImageFile.Text = "Filename: "
        Me.lblImageFile.Visible = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(7, 46)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(211, 32)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Drag and drop an image here, or click the browse button to search for one"
        '
        'ImageDialog
        '
        Me.ImageDialog.Filter = "Image files|*.bmp;*.gif;*.jpg;*.jpeg;*.png|All files|*.*"
        Me.ImageDialog.Title = "Open image"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label7.Location = New System.Drawing.Point(159, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(132, 17)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Export as Audio File"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label8.Location = New System.Drawing.Point(118, 132)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(209, 17)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Export to Video file using image"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label9.Location = New System.Drawing.Point(111, 244)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(234, 17)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Export to Video file (project's video)"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(4, 4)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(120, 13)
        Me.Label10.TabIndex = 7
        Me.Label10.Text = "Please select an option:"
        '
        'pnlOptions
        '
        Me.pnlOptions.Controls.Add(Me.Label10)
        Me.pnlOptions.Controls.Add(Me.Label9)
        Me.pnlOptions.Controls.Add(Me.Label8)
        Me.pnlOptions.Controls.Add(Me.Label7)
        Me.pnlOptions.Controls.Add(Me.PictureBox3)
        Me.pnlOptions.Controls.Add(Me.PictureBox2)
        Me.pnlOptions.Controls.Add(Me.PictureBox1)
        Me.pnlOptions.Controls.Add(Me.Label3)
        Me.pnlOptions.Controls.Add(Me.Label4)
        Me.pnlOptions.Controls.Add(Me.Label2)
        Me.pnlOptions.Controls.Add(Me.Label1)
        Me.pnlOptions.Controls.Add(Me.btnExpVideoMix)
        Me.pnlOptions.Controls.Add(Me.btnExpVideoStill)
        Me.pnlOptions.Controls.Add(Me.btnExpAudio)
        Me.pnlOptions.Location = New System.Drawing.Point(0, 0)
        Me.pnlOptions.Name = "pnlOptions"
        Me.pnlOptions.Size = New System.Drawing.Size(354, 358)
        Me.pnlOptions.TabIndex = 8
        '
        'btnExpVideoMix
        '
        Me.btnExpVideoMix.Click_TextColor = System.Drawing.Color.Blue
        Me.btnExpVideoMix.DrawSelectedTriangle = False
        Me.btnExpVideoMix.HL_BorderColor = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoMix.HL_TextColor = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoMix.HL_TranslucentFill = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoMix.Location = New System.Drawing.Point(5, 239)
        Me.btnExpVideoMix.Name = "btnExpVideoMix"
        Me.btnExpVideoMix.Normal_BorderColor = System.Drawing.Color.DarkGray
        Me.btnExpVideoMix.Normal_FillColor = System.Drawing.Color.White
        Me.btnExpVideoMix.Normal_TextColor = System.Drawing.Color.Black
        Me.btnExpVideoMix.Selected = False
        Me.btnExpVideoMix.Selected_BorderColor = System.Drawing.Color.DarkOrange
        Me.btnExpVideoMix.Selected_FillColor1 = System.Drawing.Color.Orange
        Me.btnExpVideoMix.Selected_FillColor2 = System.Drawing.Color.Yellow
        Me.btnExpVideoMix.Selected_TextColor = System.Drawing.Color.Black
        Me.btnExpVideoMix.SelectedTriangleColor = System.Drawing.Color.Red
        Me.btnExpVideoMix.ShowText = False
        Me.btnExpVideoMix.Size = New System.Drawing.Size(346, 117)
        Me.btnExpVideoMix.TabIndex = 5
        Me.btnExpVideoMix.Text = "CtrlFlatButton1"
        '
        'btnExpVideoStill
        '
        Me.btnExpVideoStill.Click_TextColor = System.Drawing.Color.Blue
        Me.btnExpVideoStill.DrawSelectedTriangle = False
        Me.btnExpVideoStill.HL_BorderColor = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoStill.HL_TextColor = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoStill.HL_TranslucentFill = System.Drawing.Color.DodgerBlue
        Me.btnExpVideoStill.Location = New System.Drawing.Point(5, 127)
        Me.btnExpVideoStill.Name = "btnExpVideoStill"
        Me.btnExpVideoStill.Normal_BorderColor = System.Drawing.Color.DarkGray
        Me.btnExpVideoStill.Normal_FillColor = System.Drawing.Color.White
        Me.btnExpVideoStill.Normal_TextColor = System.Drawing.Color.Black
        Me.btnExpVideoStill.Selected = False
        Me.btnExpVideoStill.Selected_BorderColor = System.Drawing.Color.DarkOrange
        Me.btnExpVideoStill.Selected_FillColor1 = System.Drawing.Color.Orange
        Me.btnExpVideoStill.Selected_FillColor2 = System.Drawing.Color.Yellow
        Me.btnExpVideoStill.Selected_TextColor = System.Drawing.Color.Black
        Me.btnExpVideoStill.SelectedTriangleColor = System.Drawing.Color.Red
        Me.btnExpVideoStill.ShowText = False
        Me.btnExpVideoStill.Size = New System.Drawing.Size(346, 106)
        Me.btnExpVideoStill.TabIndex = 5
        Me.btnExpVideoStill.Text = "CtrlFlatButton1"
        '
        'btnExpAudio
        '
        Me.btnExpAudio.Click_TextColor = System.Drawing.Color.Blue
        Me.btnExpAudio.DrawSelectedTriangle = False
        Me.btnExpAudio.HL_BorderColor = System.Drawing.Color.DodgerBlue
        Me.btnExpAudio.HL_TextColor = System.Drawing.Color.DodgerBlue
        Me.btnExpAudio.HL_TranslucentFill = System.Drawing.Color.DodgerBlue
        Me.btnExpAudio.Location = New System.Drawing.Point(5, 20)
        Me.btnExpAudio.Name = "btnExpAudio"
        Me.btnExpAudio.Normal_BorderColor = System.Drawing.Color.DarkGray
        Me.btnExpAudio.Normal_FillColor = System.Drawing.Color.White
        Me.btnExpAudio.Normal_TextColor = System.Drawing.Color.Black
        Me.btnExpAudio.Selected = False
        Me.btnExpAudio.Selected_BorderColor = System.Drawing.Color.DarkOrange
        Me.btnExpAudio.Selected_FillColor1 = System.Drawing.Color.Orange
        Me.btnExpAudio.Selected_FillColor2 = System.Drawing.Color.Yellow
        Me.btnExpAudio.Selected_TextColor = System.Drawing.Color.Black
        Me.btnExpAudio.SelectedTriangleColor = System.Drawing.Color.Red
        Me.btnExpAudio.ShowText = False
        Me.btnExpAudio.Size = New System.Drawing.Size(346, 101)
        Me.btnExpAudio.TabIndex = 5
        Me.btnExpAudio.Text = "CtrlFlatButton1"
        '
        'pnlExportToVideo
        '
        Me.pnlExportToVideo.AllowDrop = True
        Me.pnlExportToVideo.BackColor = System.Drawing.Color.White
        Me.pnlExportToVideo.Controls.Add(Me.chkPlayVideo)
        Me.pnlExportToVideo.Controls.Add(Me.pnlEncSettings)
        Me.pnlExportToVideo.Controls.Add(Me.radioEnc2)
        Me.pnlExportToVideo.Controls.Add(Me.radioEnc1)
        Me.pnlExportToVideo.Controls.Add(Me.btnCreateVideoMix)
        Me.pnlExportToVideo.Controls.Add(Me.Label11)
        Me.pnlExportToVideo.Controls.Add(Me.Label13)
        Me.pnlExportToVideo.Location = New System.Drawing.Point(375, 1)
        Me.pnlExportToVideo.Name = "pnlExportToVideo"
        Me.pnlExportToVideo.Size = New System.Drawing.Size(341, 352)
        Me.pnlExportToVideo.TabIndex = 9
        Me.pnlExportToVideo.Visible = False
        '
        'chkPlayVideo
        '
        Me.chkPlayVideo.AutoSize = True
        Me.chkPlayVideo.Location = New System.Drawing.Point(10, 317)
        Me.chkPlayVideo.Name = "chkPlayVideo"
        Me.chkPlayVideo.Size = New System.Drawing.Size(146, 17)
        Me.chkPlayVideo.TabIndex = 7
        Me.chkPlayVideo.Text = "Play video after encoding"
        Me.chkPlayVideo.UseVisualStyleBackColor = True
        '
        'pnlEncSettings
        '
        Me.pnlEncSettings.Controls.Add(Me.Label12)
        Me.pnlEncSettings.Controls.Add(Me.ComboBox2)
        Me.pnlEncSettings.Controls.Add(Me.ComboBox1)
        Me.pnlEncSettings.Controls.Add(Me.Label14)
        Me.pnlEncSettings.Location = New System.Drawing.Point(24, 136)
        Me.pnlEncSettings.Name = "pnlEncSettings"
        Me.pnlEncSettings.Size = New System.Drawing.Size(167, 112)
        Me.pnlEncSettings.TabIndex = 6
        Me.pnlEncSettings.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(11, 60)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(75, 13)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Audio Settings"
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Items.AddRange(New Object() {"Default (128 kbps)", "Medium", "High (192 kbps)"})
        Me.ComboBox2.Location = New System.Drawing.Point(14, 78)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(137, 21)
        Me.ComboBox2.TabIndex = 5
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"Original settings", "512 kbps", "1024 kbps", "2048 kbps", "4096 kbps", "8192 kbps"})
        Me.ComboBox1.Location = New System.Drawing.Point(13, 27)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(138, 21)
        Me.ComboBox1.TabIndex = 4
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(9, 9)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(77, 13)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Image Settings"
        '
        'radioEnc2
        '
        Me.radioEnc2.AutoSize = True
        Me.radioEnc2.Location = New System.Drawing.Point(24, 113)
        Me.radioEnc2.Name = "radioEnc2"
        Me.radioEnc2.Size = New System.Drawing.Size(60, 17)
        Me.radioEnc2.TabIndex = 5
        Me.radioEnc2.Text = "Custom"
        Me.radioEnc2.UseVisualStyleBackColor = True
        '
        'radioEnc1
        '
        Me.radioEnc1.AutoSize = True
        Me.radioEnc1.Checked = True
        Me.radioEnc1.Location = New System.Drawing.Point(24, 90)
        Me.radioEnc1.Name = "radioEnc1"
        Me.radioEnc1.Size = New System.Drawing.Size(59, 17)
        Me.radioEnc1.TabIndex = 5
        Me.radioEnc1.TabStop = True
        Me.radioEnc1.Text = "Default"
        Me.radioEnc1.UseVisualStyleBackColor = True
        '
        'btnCreateVideoMix
        '
        Me.btnCreateVideoMix.Location = New System.Drawing.Point(224, 311)
        Me.btnCreateVideoMix.Name = "btnCreateVideoMix"
        Me.btnCreateVideoMix.Size = New System.Drawing.Size(114, 38)
        Me.btnCreateVideoMix.TabIndex = 2
        Me.btnCreateVideoMix.Text = "Create video"
        Me.btnCreateVideoMix.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label11.Location = New System.Drawing.Point(6, 15)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(279, 19)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Export to Video file (project's video)"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(7, 62)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(211, 32)
        Me.Label13.TabIndex = 0
        Me.Label13.Text = "Encoder settings:"
        '
        'SaveMP4Dialog
        '
        Me.SaveMP4Dialog.DefaultExt = "mp4"
        Me.SaveMP4Dialog.Filter = "MPEG4 Video file |*.mp4"
        Me.SaveMP4Dialog.Title = "Save video as..."
        '
        'frmEAMExport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(355, 360)
        Me.Controls.Add(Me.pnlExportToVideo)
        Me.Controls.Add(Me.pnlOptions)
        Me.Controls.Add(Me.pnlExpStillVideo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEAMExport"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Export project"
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlExpStillVideo.ResumeLayout(False)
        Me.pnlExpStillVideo.PerformLayout()
        CType(Me.picPreview, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlOptions.ResumeLayout(False)
        Me.pnlOptions.PerformLayout()
        Me.pnlExportToVideo.ResumeLayout(False)
        Me.pnlExportToVideo.PerformLayout()
        Me.pnlEncSettings.ResumeLayout(False)
        Me.pnlEncSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents ExportDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents pnlExpStillVideo As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents picPreview As System.Windows.Forms.PictureBox
    Friend WithEvents btnCreateStillVideo As System.Windows.Forms.Button
    Friend WithEvents btnBrowseImage As System.Windows.Forms.Button
    Friend WithEvents ImageDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnExpAudio As ctrlFlatButton
    Friend WithEvents btnExpVideoStill As ctrlFlatButton
    Friend WithEvents btnExpVideoMix As ctrlFlatButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents pnlOptions As System.Windows.Forms.Panel
    Friend WithEvents lblImageFile As System.Windows.Forms.Label
    Friend WithEvents pnlExportToVideo As System.Windows.Forms.Panel
    Friend WithEvents btnCreateVideoMix As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents radioEnc2 As System.Windows.Forms.RadioButton
    Friend WithEvents radioEnc1 As System.Windows.Forms.RadioButton
    Friend WithEvents pnlEncSettings As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents chkPlayVideo As System.Windows.Forms.CheckBox
    Friend WithEvents SaveMP4Dialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents chkPlayVideoStill As System.Windows.Forms.CheckBox
End Class
