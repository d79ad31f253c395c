<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblcpyright = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblArtist = New System.Windows.Forms.Label()
        Me.txtArtist = New System.Windows.Forms.TextBox()
        Me.lblAlbum = New System.Windows.Forms.Label()
        Me.txtAlbum = New System.Windows.Forms.TextBox()
        Me.lblGenre = New System.Windows.Forms.Label()
        Me.txtGenre = New System.Windows.Forms.TextBox()
        Me.lblYear = New System.Windows.Forms.Label()
        Me.txtYear = New System.Windows.Forms.TextBox()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtComment = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtTrack = New System.Windows.Forms.TextBox()
        Me.btnStartEncode = New System.Windows.Forms.Button()
        Me.lblEncoding = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblSrcFile = New System.Windows.Forms.Label()
        Me.txtSrcFile = New System.Windows.Forms.TextBox()
        Me.lblDestFile = New System.Windows.Forms.Label()
        Me.txtDestFile = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.lblBitrate = New System.Windows.Forms.Label()
        Me.ComboBitrate = New System.Windows.Forms.ComboBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblcpyright
        '
        Me.lblcpyright.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblcpyright.AutoSize = True
        Me.lblcpyright.Location = New System.Drawing.Point(4, 403)
        Me.lblcpyright.Name = "lblcpyright"
        Me.lblcpyright.Size = New System.Drawing.Size(182, 13)
        Me.lblcpyright.TabIndex = 0
        Me.lblcpyright.Text = "Copyright © " & Global.Microsoft.VisualBasic.ChrW(32) & "2016 Brilanex Pelvezo"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(242, 403)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(171, 13)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Thanks to Media Foundation .NET"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(6, 13)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Title"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(61, 10)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(331, 20)
        Me.txtTitle.TabIndex = 3
        '
        'lblArtist
        '
        Me.lblArtist.AutoSize = True
        Me.lblArtist.Location = New System.Drawing.Point(6, 39)
        Me.lblArtist.Name = "lblArtist"
        Me.lblArtist.Size = New System.Drawing.Size(30, 13)
        Me.lblArtist.TabIndex = 2
        Me.lblArtist.Text = "Artist"
        '
        'txtArtist
        '
        Me.txtArtist.Location = New System.Drawing.Point(61, 36)
        Me.txtArtist.Name = "txtArtist"
        Me.txtArtist.Size = New System.Drawing.Size(331, 20)
        Me.txtArtist.TabIndex = 4
        '
        'lblAlbum
        '
        Me.lblAlbum.AutoSize = True
        Me.lblAlbum.Location = New System.Drawing.Point(6, 66)
        Me.lblAlbum.Name = "lblAlbum"
        Me.lblAlbum.Size = New System.Drawing.Size(36, 13)
        Me.lblAlbum.TabIndex = 2
        Me.lblAlbum.Text = "Album"
        '
        'txtAlbum
        '
        Me.txtAlbum.Location = New System.Drawing.Point(61, 63)
        Me.txtAlbum.Name = "txtAlbum"
        Me.txtAlbum.Size = New System.Drawing.Size(331, 20)
        Me.txtAlbum.TabIndex = 5
        '
        'lblGenre
        '
        Me.lblGenre.AutoSize = True
        Me.lblGenre.Location = New System.Drawing.Point(6, 122)
        Me.lblGenre.Name = "lblGenre"
        Me.lblGenre.Size = New System.Drawing.Size(36, 13)
        Me.lblGenre.TabIndex = 2
        Me.lblGenre.Text = "Genre"
        '
        'txtGenre
        '
        Me.txtGenre.Location = New System.Drawing.Point(61, 119)
        Me.txtGenre.Name = "txtGenre"
        Me.txtGenre.Size = New System.Drawing.Size(331, 20)
        Me.txtGenre.TabIndex = 8
        '
        'lblYear
        '
        Me.lblYear.AutoSize = True
        Me.lblYear.Location = New System.Drawing.Point(216, 95)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(29, 13)
        Me.lblYear.TabIndex = 2
        Me.lblYear.Text = "Year"
        '
        'txtYear
        '
        Me.txtYear.Location = New System.Drawing.Point(266, 92)
        Me.txtYear.Name = "txtYear"
        Me.txtYear.Size = New System.Drawing.Size(126, 20)
        Me.txtYear.TabIndex = 7
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(6, 148)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(51, 13)
        Me.lblComment.TabIndex = 2
        Me.lblComment.Text = "Comment"
        '
        'txtComment
        '
        Me.txtComment.Location = New System.Drawing.Point(61, 145)
        Me.txtComment.Multiline = True
        Me.txtComment.Name = "txtComment"
        Me.txtComment.Size = New System.Drawing.Size(331, 74)
        Me.txtComment.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Track"
        '
        'txtTrack
        '
        Me.txtTrack.Location = New System.Drawing.Point(61, 92)
        Me.txtTrack.Name = "txtTrack"
        Me.txtTrack.Size = New System.Drawing.Size(111, 20)
        Me.txtTrack.TabIndex = 6
        '
        'btnStartEncode
        '
        Me.btnStartEncode.Location = New System.Drawing.Point(319, 367)
        Me.btnStartEncode.Name = "btnStartEncode"
        Me.btnStartEncode.Size = New System.Drawing.Size(90, 27)
        Me.btnStartEncode.TabIndex = 12
        Me.btnStartEncode.Text = "Start"
        Me.btnStartEncode.UseVisualStyleBackColor = True
        '
        'lblEncoding
        '
        Me.lblEncoding.AutoSize = True
        Me.lblEncoding.Location = New System.Drawing.Point(6, 344)
        Me.lblEncoding.Name = "lblEncoding"
        Me.lblEncoding.Size = New System.Drawing.Size(52, 13)
        Me.lblEncoding.TabIndex = 5
        Me.lblEncoding.Text = "Encoding"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(72, 340)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(337, 21)
        Me.ProgressBar1.TabIndex = 11
        '
        'lblSrcFile
        '
        Me.lblSrcFile.AutoSize = True
        Me.lblSrcFile.Location = New System.Drawing.Point(6, 6)
        Me.lblSrcFile.Name = "lblSrcFile"
        Me.lblSrcFile.Size = New System.Drawing.Size(47, 13)
        Me.lblSrcFile.TabIndex = 2
        Me.lblSrcFile.Text = "Input file"
        '
        'txtSrcFile
        '
        Me.txtSrcFile.Location = New System.Drawing.Point(72, 3)
        Me.txtSrcFile.Name = "txtSrcFile"
        Me.txtSrcFile.Size = New System.Drawing.Size(341, 20)
        Me.txtSrcFile.TabIndex = 0
        '
        'lblDestFile
        '
        Me.lblDestFile.AutoSize = True
        Me.lblDestFile.Location = New System.Drawing.Point(6, 32)
        Me.lblDestFile.Name = "lblDestFile"
        Me.lblDestFile.Size = New System.Drawing.Size(58, 13)
        Me.lblDestFile.TabIndex = 2
        Me.lblDestFile.Text = "Output File"
        '
        'txtDestFile
        '
        Me.txtDestFile.Location = New System.Drawing.Point(72, 29)
        Me.txtDestFile.Name = "txtDestFile"
        Me.txtDestFile.Size = New System.Drawing.Size(341, 20)
        Me.txtDestFile.TabIndex = 1
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(7, 55)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(406, 254)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lblTitle)
        Me.TabPage1.Controls.Add(Me.lblAlbum)
        Me.TabPage1.Controls.Add(Me.lblGenre)
        Me.TabPage1.Controls.Add(Me.txtTitle)
        Me.TabPage1.Controls.Add(Me.txtComment)
        Me.TabPage1.Controls.Add(Me.txtAlbum)
        Me.TabPage1.Controls.Add(Me.txtTrack)
        Me.TabPage1.Controls.Add(Me.txtGenre)
        Me.TabPage1.Controls.Add(Me.txtYear)
        Me.TabPage1.Controls.Add(Me.lblArtist)
        Me.TabPage1.Controls.Add(Me.lblComment)
        Me.TabPage1.Controls.Add(Me.lblYear)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.txtArtist)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(398, 228)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Tags"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'lblBitrate
        '
        Me.lblBitrate.AutoSize = True
        Me.lblBitrate.Location = New System.Drawing.Point(6, 316)
        Me.lblBitrate.Name = "lblBitrate"
        Me.lblBitrate.Size = New System.Drawing.Size(37, 13)
        Me.lblBitrate.TabIndex = 5
        Me.lblBitrate.Text = "Bitrate"
        '
        'ComboBitrate
        '
        Me.ComboBitrate.FormattingEnabled = True
        Me.ComboBitrate.Items.AddRange(New Object() {"96 Kbps (Lower quality)", "128 kbps", "160 Kbps", "192 Kbps (Higher quality)"})
        Me.ComboBitrate.Location = New System.Drawing.Point(72, 313)
        Me.ComboBitrate.Name = "ComboBitrate"
        Me.ComboBitrate.Size = New System.Drawing.Size(184, 21)
        Me.ComboBitrate.TabIndex = 10
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(223, 367)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 27)
        Me.btnCancel.TabIndex = 13
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(417, 418)
        Me.Controls.Add(Me.ComboBitrate)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblBitrate)
        Me.Controls.Add(Me.lblEncoding)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnStartEncode)
        Me.Controls.Add(Me.txtDestFile)
        Me.Controls.Add(Me.lblDestFile)
        Me.Controls.Add(Me.txtSrcFile)
        Me.Controls.Add(Me.lblSrcFile)
        Me.Controls.Add(Me.LinkLabel1)
        Me.Controls.Add(Me.lblcpyright)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MP4 Encoder"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblcpyright As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblArtist As System.Windows.Forms.Label
    Friend WithEvents txtArtist As System.Windows.Forms.TextBox
    Friend WithEvents lblAlbum As System.Windows.Forms.Label
    Friend WithEvents txtAlbum As System.Windows.Forms.TextBox
    Friend WithEvents lblGenre As System.Windows.Forms.Label
    Friend WithEvents txtGenre As System.Windows.Forms.TextBox
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTrack As System.Windows.Forms.TextBox
    Friend WithEvents btnStartEncode As System.Windows.Forms.Button
    Friend WithEvents lblEncoding As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblSrcFile As System.Windows.Forms.Label
    Friend WithEvents txtSrcFile As System.Windows.Forms.TextBox
    Friend WithEvents lblDestFile As System.Windows.Forms.Label
    Friend WithEvents txtDestFile As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents lblBitrate As System.Windows.Forms.Label
    Friend WithEvents ComboBitrate As System.Windows.Forms.ComboBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
