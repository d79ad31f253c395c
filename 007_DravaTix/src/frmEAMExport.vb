' Offers three ways to export the loaded project from one form: audio to a file, a video made from
' one still image plus the mixed audio, and the project's video combined with the mixed audio.
' Audio export calls Project.Export.ExportToAudio directly. Both video paths fill a vtParameters
' object and pass it to utilRunVideoTools, which renders the mix to a temporary WAV, serializes
' the parameters to a temp file, and runs the external video tool with the form disabled until the
' tool exits. wProject must be set before the form loads, because Load reads its video state.
' Custom bitrate choices are kept in the project's export settings, and LoadPreviousWMFSettings
' restores them when the video panel opens.
Imports GlobalDefinitions
Imports BriteRel
Imports CommonForms
Imports Project.Export

Public Class frmEAMExport
    ''' <summary>
    ''' Project being exported; the Load handler reads it, so it has to be assigned before the form
    ''' is shown.
    ''' </summary>
    Public wProject As Project.ProjectClass

    ''' <summary>
    ''' Esc closes the form; PreviewKeyDown below repeats the same check.
    ''' </summary>
    Private Sub frmEAMExport_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyValue = 27 Then   '27= Esc
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of throwing when the file can't be read as an image, so a missing
    ''' icon only leaves its PictureBox empty.
    ''' </summary>
    Private Function util_LoadBitmap(ByVal ImagePath As String) As Bitmap
        Dim AbsolutePath As String = Util.GetAbsolutePath(ImagePath, True)
        util_LoadBitmap = Nothing
        Try
            util_LoadBitmap = New Bitmap(AbsolutePath)
        Catch ex As Exception

        End Try

    End Function

    Private Sub frmEAMExport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ImagesPath As String = GlobalSettings.IconPath & "\Oxygen"
        PictureBox1.Image = util_LoadBitmap(ImagesPath & "\audio-x-wav.png")
        PictureBox2.Image = util_LoadBitmap(ImagesPath & "\image-x-generic.png")
        PictureBox3.Image = util_LoadBitmap(ImagesPath & "\uri-mms.png")
        ' Mixing needs a video in the project, so the button stays disabled when there is none.
        Me.btnExpVideoMix.Enabled = Me.wProject.Video.HasVideoFile

        MoveControlsInsideFlatButtons()

        ' One pen serves both panel Paint handlers, so panel borders match the flat buttons'
        ' normal border colour.
        Me.panelborderPen = New Pen(Me.btnExpAudio.Normal_BorderColor)

        Me.chkPlayVideo.Checked = GlobalSettings.MainWindow.Encode_CheckPlayVideo
        Me.chkPlayVideoStill.Checked = GlobalSettings.MainWindow.Encode_CheckPlayVideo
    End Sub


    ''' <summary>
    ''' Moves every pnlOptions control whose rectangle lies wholly inside a flat button's rectangle
    ''' into that button. Each move changes pnlOptions.Controls while the For Each runs over it, so
    ''' after any move the For Each is left and the Do loop starts a new scan; it stops only after a
    ''' full pass moves nothing. Rectangle.Contains treats Right and Bottom as outside, so a control
    ''' whose right or bottom edge matches the button's, including the button itself, is never
    ''' moved.
    ''' </summary>
    Private Sub MoveControlsInsideFlatButtons()
        Dim LoopAgain As Boolean = True
        Dim ctrl As Control

        Do
            LoopAgain = True
            For Each ctrl In Me.pnlOptions.Controls
                If TypeOf ctrl Is ctrlFlatButton Then
                    Dim ModifiedOneCtrl As Boolean = False
                    Dim cr As Rectangle = ctrl.ClientRectangle
                    ' Shifts the button's client area into pnlOptions coordinates so it can be
                    ' compared with sibling positions.
                    cr.Offset(ctrl.Left, ctrl.Top)
                    For i As Integer = 0 To Me.pnlOptions.Controls.Count - 1
                        ' Each move shortens the panel's list, so the scan ends at its new end.
                        If i >= Me.pnlOptions.Controls.Count Then Exit For
                        Dim wControl As Control = Me.pnlOptions.Controls.Item(i)
                        Dim wRect As Rectangle = wControl.ClientRectangle()
                        wRect.Offset(wControl.Location)
                        If cr.Contains(wRect.X, wRect.Y) AndAlso cr.Contains(wRect.Right, wRect.Bottom) Then
                            With wControl
                                ' Makes the position relative to the new parent: a button at
                                ' (10,20), 100x40, covers (10,20)-(110,60); a label at (30,25),
                                ' 50x20, fits inside and becomes (20,5) inside the button.
                                wControl.Left -= cr.Left
                                wControl.Top -= cr.Top
                            End With
                            util_AddControlToFlatButton(ctrl, wControl)
                            ModifiedOneCtrl = True
                            ' After the removal the next control moves into the same slot, so the
                            ' index steps back to read it.
                            i -= 1
                        End If
                    Next
                    If ModifiedOneCtrl Then
                        ' False here means scan again, because the list has just changed.
                        LoopAgain = False
                        Exit For
                    End If
                End If
            Next
        Loop While LoopAgain = False

    End Sub

    Private Sub util_AddControlToFlatButton(ByVal destCtrl As ctrlFlatButton, ByRef srcCtrl As Control)
        With Me.pnlOptions.Controls
            ' The control is taken off the panel before AddChildControl gives it its new parent.
            .Remove(srcCtrl)

            destCtrl.AddChildControl(srcCtrl)
        End With
    End Sub

    Private Sub frmEAMExport_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        If e.KeyValue = 27 Then   '27= Esc
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' MP3 and M4A entries are added only when their encoders are present, and the InStr checks
    ''' stop a second click from adding them twice. M4A goes first and MP3 last, which shifts the
    ''' 1-based index of the other entries, so GetFilterIndex reads the chosen pattern from the
    ''' filter text rather than relying on the index alone.
    ''' </summary>
    Private Sub btnExpAudio_Click(ByVal sender As Object) Handles btnExpAudio.Clicked
        If GFEnvironment.IsLAMEPresent Then
            If InStr(Me.ExportDialog.Filter, "*.mp3", CompareMethod.Text) < 1 Then
                Me.ExportDialog.Filter &= "|MP3 file|*.mp3"
            End If
        End If
        If GFEnvironment.IsAACEncoderPresent Then
            If InStr(Me.ExportDialog.Filter, "*.m4a", CompareMethod.Text) < 1 Then
                Me.ExportDialog.Filter = "MP4 Audio file|*.m4a|" & Me.ExportDialog.Filter
            End If
        End If

        Try
            ' If restoring the last chosen filter fails, the error is ignored and the dialog keeps
            ' its default.
            ExportDialog.FilterIndex = GlobalSettings.MainWindow.LastSelectedExportFilter
        Catch ex As Exception

        End Try
        ' An empty title tag falls back to the project's file name without its extension, e.g.
        ' C:\mix\song.prj gives "song".
        If Me.wProject.ExportTagSettings.tagTitle = "" Then
            Me.wProject.ExportTagSettings.tagTitle = IO.Path.GetFileNameWithoutExtension(Me.wProject.FileName)
        End If

        If ExportDialog.ShowDialog(Me) = DialogResult.OK Then
            GlobalSettings.MainWindow.LastSelectedExportFilter = ExportDialog.FilterIndex

            Dim eIndex As AudioFormatEnum = GetFilterIndex(ExportDialog.FilterIndex, ExportDialog.Filter)
            Dim frm As New frmExport
            ' Tag settings go through a shared member of Project.Export, not through the export
            ' call's arguments.
            Project.Export.ProjectTagINFO = Me.wProject.ExportTagSettings
            Dim ApplyLimitations As Boolean = Not CheckRegistrationClass.IsFullVersion
            If Project.Export.ExportToAudio(Me.wProject, ExportDialog.FileName, eIndex, Me, True, frm, ApplyLimitations) = True Then
                If eIndex = AudioFormatEnum.Mp4 Then
                    wProject.FileChanged = True
                End If
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the dialog's 1-based filter index into an audio format by reading pattern slot 2n-1
    ''' of the pipe-separated filter. With "MP4 Audio file|*.m4a|Wave|*.wav" and index 2, Split
    ''' gives four items and slot 3 is "*.wav", so Wave is returned. The match ignores case, and an
    ''' unknown pattern returns the enum's zero value.
    ''' </summary>
    Private Function GetFilterIndex(ByVal FilterNumber As String, ByVal FilterString As String) As AudioFormatEnum
        Dim Res As AudioFormatEnum
        Dim arr() As String
        arr = Split(FilterString, "|")
        Dim i As Integer = CInt(FilterNumber * 2 - 1)
        Dim ext As String
        ext = LCase(arr(i))

        If ext = "*.m4a" Then Return AudioFormatEnum.Mp4
        If ext = "*.mp3" Then Return AudioFormatEnum.Mp3

        If ext = "*.wav" Then Return AudioFormatEnum.Wave
        If ext = "*.wma" Then Return AudioFormatEnum.Wma
        Return Res
    End Function

    Private Sub btnBrowseImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseImage.Click
        If Me.ImageDialog.ShowDialog(Me) = DialogResult.OK Then
            LoadVideoImage(Me.ImageDialog.FileName, True)
        End If
    End Sub

    ''' <summary>
    ''' When the image fails to load, nothing changes: the preview, the saved path and the button
    ''' state all stay as they were. On success the path is saved in the project's export settings
    ''' so the panel can reload it next time, and creating a video is allowed.
    ''' </summary>
    Private Sub LoadVideoImage(ByVal ImagePath As String, ByVal ShowErrorMessage As Boolean)
        Dim Img As Image
        Try
            Img = Image.FromFile(ImagePath)
        Catch ex As Exception
            If ShowErrorMessage Then
                MsgBox("Error loading image", MsgBoxStyle.Exclamation, "Error")
            End If
            Return
        End Try
        wProject.Settings.ExportSettings.LastStillImagePath = ImagePath
        lblImageFile.Text = IO.Path.GetFileName(ImagePath)
        lblImageFile.Visible = True
        Me.picPreview.Image = Img

        Me.btnCreateStillVideo.Enabled = True


    End Sub

    Private Sub pnlExpStillVideo_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlExpStillVideo.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim Arr() As String = e.Data.GetData(DataFormats.FileDrop)
            ' When several files are dropped, only the first one is used.
            LoadVideoImage(Arr(0), True)
        End If
    End Sub

    Private Sub pnlExpStillVideo_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pnlExpStillVideo.DragEnter
        ' DragDrop fires only when DragEnter sets an effect other than None, so only file drops
        ' are accepted.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub


    Private Sub btnExpVideoStill_Click(ByVal sender As Object) Handles btnExpVideoStill.Clicked
        Me.pnlOptions.Visible = False
        ' Centres the panel in the client area: a width of 600 and a panel of 400 give Left = 100.
        Me.pnlExpStillVideo.Left = Me.ClientRectangle.Width / 2 - Me.pnlExpStillVideo.Width / 2
        Me.pnlExpStillVideo.Top = Me.ClientRectangle.Height / 2 - Me.pnlExpStillVideo.Height / 2
        Me.pnlExpStillVideo.Visible = True
        ' A remembered image loads without an error box; if it has gone missing, the panel just
        ' stays empty.
        If wProject.Settings.ExportSettings.LastStillImagePath <> "" Then
            LoadVideoImage(wProject.Settings.ExportSettings.LastStillImagePath, False)
        End If
    End Sub

    ''' <summary>
    ''' Range that custom video bitrates are clamped to in GetVideoSettings.
    ''' </summary>
    Public Const minValidKbps As Integer = 512
    Public Const maxValidKbps As Integer = 20000



    ''' <summary>
    ''' Fixed bitrates for still-image videos on the WMF path.
    ''' </summary>
    Public Const stilImage_Videokbps As Integer = 1024
    ''' <summary>
    ''' 20000 bytes per second × 8 / 1000 = 160 kbps, the same value as
    ''' AAC_AvgBytesPerSecondEnum.kbps160.
    ''' </summary>
    Public Const stilImage_AudioBytesPerSecond As Integer = 20000

    Private Const combo2DefaultIndex As Integer = 1

    ''' <summary>
    ''' When the WMF encoder isn't ready, the DirectShow path is taken: there is no save dialog
    ''' here, and the video tool asks for the output file and waits for the user to start. Otherwise
    ''' the output file is chosen first, and the tool starts at once with the fixed still-image
    ''' bitrates.
    ''' </summary>
    Private Sub btnCreateStillVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateStillVideo.Click
        If picPreview.Image Is Nothing Then
            MsgBox("Please load an image", MsgBoxStyle.Exclamation, "Create video")
            Return
        End If

        Dim UseDshow As Boolean = Not RuntimeSettings.wmfObj.ReadyToUse(True)
        Dim OutFilePath As String
        If Not UseDshow Then
            If SaveMP4Dialog.ShowDialog(Me) <> DialogResult.OK Then Return

            OutFilePath = SaveMP4Dialog.FileName
        End If
        ' The image is written as a BMP to a temp path, which becomes the tool's video source.
        Dim tImagePath As String = System.IO.Path.GetTempFileName & ".bmp"
        If Not SaveImgAsBMP(Me.picPreview.Image, tImagePath) Then
            MsgBox("Error creating temporary image", MsgBoxStyle.Critical, "Error")
            Return
        End If
        ' Saved before the parameters are built, because OptionPlayVideoFile is read from this
        ' global setting.
        GlobalSettings.MainWindow.Encode_CheckPlayVideo = Me.chkPlayVideoStill.Checked

        Dim Pars As New vtParameters
            Pars.Mode = vtParameters.ModeEnum.Encode
        If UseDshow Then
            With Pars.EncodeOptions
                .GetBitrateFromSource = False
                .OutputFile = ""
                .ReadOnlyTextBoxes = True
                .SourceVideo = tImagePath
                .BrowseOutputFileOnLoad = True
                .StartWhenLoaded = False
                .CloseWhenFinished = True
                .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo
            End With

        Else
             
            With Pars.EncodeOptions
                .GetBitrateFromSource = False
                .OutputFile = OutFilePath
                .ReadOnlyTextBoxes = True
                .SourceVideo = tImagePath
                .BrowseOutputFileOnLoad = False
                .StartWhenLoaded = True
                .CloseWhenFinished = True
                .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo
                .WMF_VideoKbps = stilImage_Videokbps
                .WMF_AudioBytesPerSec = stilImage_AudioBytesPerSecond    '128 kbps = 16000 bytes per sec
            End With
        End If
        utilRunVideoTools(Pars, True)
        Me.Close()

        ' OutFilePath is assigned only on the WMF path, so after a DirectShow encode, which picks
        ' its own output, nothing is opened here.
        If GlobalSettings.MainWindow.Encode_CheckPlayVideo Then
            If OutFilePath <> "" Then
                Try
                    Process.Start(OutFilePath)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub


    ''' <summary>
    ''' DirectShow fallback for mixing with the project's video: the tool chooses the output file
    ''' itself and waits for the user to start.
    ''' </summary>
    Private Sub encodeDShow()
        Dim Pars As New vtParameters
        Pars.Mode = vtParameters.ModeEnum.Encode
        With Pars.EncodeOptions
            .GetBitrateFromSource = False
            .OutputFile = ""
            .ReadOnlyTextBoxes = True
            .SourceVideo = wProject.Video.VideoFile
            .BrowseOutputFileOnLoad = True
            .StartWhenLoaded = False
            .CloseWhenFinished = True
            .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo
        End With

        utilRunVideoTools(Pars, True)
    End Sub

    ''' <summary>
    ''' Renders the project mix to a temp WAV, adds it to Pars as the audio source, and writes Pars
    ''' to a temp file whose quoted path is the tool's only argument. While the tool runs, the form
    ''' is disabled and pumps messages every 100 ms, so it keeps painting but its buttons can't
    ''' start another export. When ProcessResult is True, the results the tool wrote back to the
    ''' same file are read, and only the play-video choice is kept. The form closes at the end
    ''' whether or not the export succeeded.
    ''' </summary>
    Private Sub utilRunVideoTools(ByRef Pars As vtParameters, ByVal ProcessResult As Boolean)

        Dim tmpAudio As String = IO.Path.GetTempFileName & ".wav"
        Dim frm As New frmExport
        Dim ApplyLimitations As Boolean = Not CheckRegistrationClass.IsFullVersion
        ' ApplyLimitations is True for non-full versions, the same as in the audio-only export.
        If Project.Export.ExportToAudio(Me.wProject, tmpAudio, AudioFormatEnum.Wave, Me, False, frm, ApplyLimitations) = True Then
            Dim tmpFile As String = IO.Path.GetTempFileName
            Pars.Mode = vtParameters.ModeEnum.Encode
            Pars.EncodeOptions.SourceAudio = tmpAudio
            If Not Util.SerializeOBJ_ToFile(tmpFile, Pars) Then
                MsgBox("Error passing parameters", MsgBoxStyle.Critical, "Create video files")
            End If
            Dim Proc As New Process
            Try
                Proc.StartInfo.UseShellExecute = False
                Proc.StartInfo.FileName = Util.GetAbsolutePath(GlobalSettings.VideoToolsExe, False)
                Proc.StartInfo.CreateNoWindow = True
                Proc.StartInfo.Arguments = ControlChars.Quote & tmpFile & ControlChars.Quote
                Proc.Start()
                ' Disabling the form stops clicks from re-entering handlers while DoEvents runs.
                Me.Enabled = False
                While Proc.HasExited = False
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(100)
                End While
                Me.Enabled = True
                Try
                    Me.Focus()
                Catch ex As Exception

                End Try
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "VideoTools app")
                ' A failed launch means no results come back, so the read-back below is skipped.
                ProcessResult = False
            End Try

            If ProcessResult Then
                If Util.DeSerializeOBJ_FromFile(tmpFile, Pars) Then
                    GlobalSettings.MainWindow.Encode_CheckPlayVideo = Pars.Result.OptionPlayVideoFile
                End If
            End If

            Try
                ' The parameter file is only needed for this exchange, so it is removed once
                ' results are read.
                IO.File.Delete(tmpFile)
            Catch ex As Exception

            End Try

        End If

        Try
            System.IO.File.Delete(tmpAudio)
        Catch ex As Exception

        End Try

        ' Callers also call Close after this method returns.
        Me.Close()
    End Sub

    Private Sub btnExpAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private panelborderPen As Pen


    ''' <summary>
    ''' The rectangle is one pixel smaller than the client area so the right and bottom edges stay
    ''' visible: a width of 200 draws x from 0 to 199.
    ''' </summary>
    Private Sub pnlExpStillVideo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExpStillVideo.Paint
        Try
            Dim ctrl As Control = DirectCast(sender, Control)
            With ctrl.ClientRectangle
                e.Graphics.DrawRectangle(Me.panelborderPen, 0, 0, .Width - 1, .Height - 1)
            End With
        Catch ex As Exception

        End Try

    End Sub

    Private Sub radioEnc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioEnc2.CheckedChanged, radioEnc1.CheckedChanged
        ' The custom-settings panel shows only in custom mode, and Invalidate redraws or removes
        ' the bracket drawn in pnlExportToVideo_Paint.
        pnlEncSettings.Visible = radioEnc2.Checked
        pnlExportToVideo.Invalidate()
    End Sub

    ''' <summary>
    ''' Without a ready WMF encoder, the settings panel is skipped and the DirectShow tool opens
    ''' straight away.
    ''' </summary>
    Private Sub btnExpVideoMix_Click(ByVal sender As Object) Handles btnExpVideoMix.Clicked
        If Not RuntimeSettings.wmfObj.ReadyToUse(True) Then
            encodeDShow()
            Me.Close()
            Return
        End If

        Me.pnlOptions.Visible = False
        Me.pnlExportToVideo.Left = Me.ClientRectangle.Width / 2 - Me.pnlExportToVideo.Width / 2
        Me.pnlExportToVideo.Top = Me.ClientRectangle.Height / 2 - Me.pnlExportToVideo.Height / 2
        ' Stored settings are loaded before the panel is made visible, so it first appears already
        ' filled in.
        Me.LoadPreviousWMFSettings()
        Me.pnlExportToVideo.Visible = True
    End Sub

    ''' <summary>
    ''' In custom mode, draws a bracket from the middle of radioEnc2 around pnlEncSettings, with
    ''' DPI-scaled offsets, and then draws the panel border through the still-video handler with
    ''' this panel as sender.
    ''' </summary>
    Private Sub pnlExportToVideo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlExportToVideo.Paint
        If radioEnc2.Checked Then
            Dim r As Rectangle
            r.Y = radioEnc2.Top + radioEnc2.Height / 2
            r.X = radioEnc1.Left - DPI.ScaleX(8)
            Dim Rx As Integer = pnlEncSettings.Right + DPI.ScaleX(1)
            Dim Ry As Integer = pnlEncSettings.Bottom + DPI.ScaleY(1)
            r.Width = Rx - r.X
            r.Height = Ry - r.Y
            e.Graphics.DrawRectangle(Me.panelborderPen, r)
        End If
        pnlExpStillVideo_Paint(Me.pnlExportToVideo, e)
    End Sub

    ''' <summary>
    ''' Video index 0 means the encoder default and is sent as -1. Any other entry has "kbps"
    ''' removed, must be numeric, and is clamped with the text rewritten, e.g. "300 kbps" becomes
    ''' 512 and shows "512 kbps". The audio index maps to bytes per second: 0 gives 16000, 1 gives
    ''' 20000, 2 gives 24000.
    ''' </summary>
    Private Function GetVideoSettings(ByRef AudioBytesPerSec As Integer, ByRef VideoKbps As Integer) As Boolean
        If Me.ComboBox1.SelectedIndex = 0 Then
            VideoKbps = -1
        Else
            Dim t As String = Me.ComboBox1.Text
            t = Replace(t, "kbps", "", 1, -1, CompareMethod.Text)
            If Not IsNumeric(Trim(t)) Then
                MsgBox("Please select a Video setting", MsgBoxStyle.Exclamation, Me.Text)
                Return False
            Else
                ' The implicit string-to-integer conversion is guarded by the IsNumeric check
                ' above.
                VideoKbps = t
                VideoKbps = Util.FixBound(VideoKbps, minValidKbps, maxValidKbps)
                If VideoKbps < minValidKbps Then VideoKbps = minValidKbps
                ComboBox1.Text = VideoKbps & " kbps"
            End If
        End If


        If Me.ComboBox2.SelectedIndex = -1 Then
            MsgBox("Please select an Audio setting", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        Select Case Me.ComboBox2.SelectedIndex
            Case 0
                AudioBytesPerSec = AAC_AvgBytesPerSecondEnum.kbps128
            Case 1
                AudioBytesPerSec = AAC_AvgBytesPerSecondEnum.kbps160
            Case 2
                AudioBytesPerSec = AAC_AvgBytesPerSecondEnum.kbps192
        End Select

        Return True
    End Function

    ''' <summary>
    ''' The output file is chosen before the settings are validated, so invalid settings return only
    ''' after the dialog has been shown.
    ''' </summary>
    Private Sub btnCreateVideoMix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateVideoMix.Click
        Dim AudioBytesPerSec, VideoKbps As Integer
        If SaveMP4Dialog.ShowDialog(Me) <> DialogResult.OK Then Return
        Dim OutFile As String

        OutFile = SaveMP4Dialog.FileName

        If Not GetVideoSettings(AudioBytesPerSec, VideoKbps) Then Return
        ' Default mode stores -1 for both rates; LoadPreviousWMFSettings chooses what to show from
        ' WMF_UseDefaultSettings.
        With wProject.Settings.ExportSettings
            If Me.radioEnc1.Checked Then
                .WMF_UseDefaultSettings = True
                .WMF_VideoKbps = -1
                .WMF_AudioBytesPerSec = -1
            Else
                .WMF_UseDefaultSettings = False
                .WMF_VideoKbps = VideoKbps
                .WMF_AudioBytesPerSec = AudioBytesPerSec
            End If
        End With

        GlobalSettings.MainWindow.Encode_CheckPlayVideo = Me.chkPlayVideo.Checked

        Dim Pars As New vtParameters
        Pars.Mode = vtParameters.ModeEnum.Encode
        With Pars.EncodeOptions
            .WMF_AudioBytesPerSec = AudioBytesPerSec
            .WMF_VideoKbps = VideoKbps
            .GetBitrateFromSource = False
            .OutputFile = OutFile
            .ReadOnlyTextBoxes = True
            .SourceVideo = wProject.Video.VideoFile
            .BrowseOutputFileOnLoad = False
            .StartWhenLoaded = True
            .CloseWhenFinished = True
            .OptionPlayVideoFile = GlobalSettings.MainWindow.Encode_CheckPlayVideo


        End With

        ' False means the tool's results aren't read back, so the checkbox choice saved above
        ' stays.
        utilRunVideoTools(Pars, False)

        Me.Close()

        If GlobalSettings.MainWindow.Encode_CheckPlayVideo Then
            If OutFile <> "" Then
                Try
                    ' Opens the output with whatever the shell associates with its file type.
                    Process.Start(OutFile)
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' In custom mode, -1 selects the first video item; any other rate is typed into the combo
    ''' text, e.g. "1500 kbps", with no item selected. Default mode selects the first video item and
    ''' the 160 kbps audio item.
    ''' </summary>
    Private Sub LoadPreviousWMFSettings()
        With wProject.Settings.ExportSettings
            If Not .WMF_UseDefaultSettings Then

                Me.radioEnc2.Checked = True
                If .WMF_VideoKbps = -1 Then
                    ComboBox1.SelectedIndex = 0
                Else
                    Dim n As Integer
                    n = (n = Util.FixBound(.WMF_VideoKbps, minValidKbps, maxValidKbps))
                    ComboBox1.SelectedIndex = -1
                    ComboBox1.Text = .WMF_VideoKbps & " kbps"
                End If
                Try
                    ' A stored value that can't convert to the unsigned enum, such as -1, ends in
                    ' the Catch and selects index 1.
                    Select Case CType(.WMF_AudioBytesPerSec, frmEAMExport.AAC_AvgBytesPerSecondEnum)
                        Case AAC_AvgBytesPerSecondEnum.kbps128
                            ComboBox2.SelectedIndex = 0
                        Case AAC_AvgBytesPerSecondEnum.kbps160
                            ComboBox2.SelectedIndex = 1
                        Case AAC_AvgBytesPerSecondEnum.kbps192
                            ComboBox2.SelectedIndex = 2
                        Case Else
                            ComboBox2.SelectedIndex = 1
                    End Select
                Catch ex As Exception
                    Me.ComboBox2.SelectedIndex = 1
                End Try

            Else
                Me.radioEnc1.Checked = True
                Me.ComboBox1.SelectedIndex = 0
                Me.ComboBox2.SelectedIndex = 1
            End If
        End With

    End Sub
    ''' <summary>
    ''' Values are AAC bytes per second, i.e. kbps × 1000 / 8: 128 kbps gives 16000.
    ''' </summary>
    Public Enum AAC_AvgBytesPerSecondEnum As UInteger
        kbps96 = 12000
        kbps128 = 16000
        kbps160 = 20000
        kbps192 = 24000
    End Enum
    ''' <summary>
    ''' Images smaller than 80 pixels on a side, or with a side not divisible by 4, are centred on a
    ''' black canvas at least 80x80 with both sides rounded up to multiples of 4. Other images are
    ''' saved unchanged. For 250x75 the canvas is 252x80 and the image is drawn at x 1 and y 2.5,
    ''' which rounds to 2.
    ''' </summary>
    Private Function SaveImgAsBMP(ByVal srcImg As Image, ByVal outfilepath As String) As Boolean
        Dim reqWidth_Height As Integer = 80
        Dim ImgBMP As Bitmap
        Dim Width, Height As Integer
        Dim DoConvert As Boolean = False
        ImgBMP = Nothing

        With srcImg.Size
            Width = .Width : Height = .Height
        End With
        DoConvert = (Width < reqWidth_Height Or Height < reqWidth_Height)
        DoConvert = DoConvert Or (Width Mod 4 <> 0)
        DoConvert = DoConvert Or (Height Mod 4 <> 0)

        If DoConvert Then
            Dim w, h As Integer
            w = Width : h = Height
            If w < reqWidth_Height Then w = reqWidth_Height
            If h < reqWidth_Height Then h = reqWidth_Height

            ' Rounds up to the next multiple of 4: 250 mod 4 = 2, so 2 is added to give 252.
            If w Mod 4 <> 0 Then w = (4 - w Mod 4) + w
            If h Mod 4 <> 0 Then h = (4 - h Mod 4) + h
            ImgBMP = New Bitmap(w, h, Imaging.PixelFormat.Format32bppRgb)
            With Graphics.FromImage(ImgBMP)
                .FillRectangle(Brushes.Black, 0, 0, w, h)
                Dim r As New Rectangle((w / 2 - srcImg.Width / 2), (h / 2 - srcImg.Height / 2), srcImg.Width, srcImg.Height)
                .DrawImage(srcImg, r)

                Dim Saved As Boolean = False
                Try
                    ImgBMP.Save(outfilepath, Imaging.ImageFormat.Bmp)
                    Saved = True
                Catch ex As Exception

                End Try
                ' Only the Graphics object and the canvas made here are disposed; the source image
                ' stays in picPreview.
                .Dispose()
                ImgBMP.Dispose()
                Return Saved
            End With
        End If

        Try
            ' No conversion is needed, so the source image is written straight to BMP.
            srcImg.Save(outfilepath, Imaging.ImageFormat.Bmp)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


End Class
