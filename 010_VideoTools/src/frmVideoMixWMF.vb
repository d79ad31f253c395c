' Muxes a source video file and a separate audio file into an MP4 output through clsReaderWriter,
' whose Init and WriteLoop run on the UI thread. A caller may pass vtParameters through
' LoadParameters before the form loads; the Load handler then applies the stored encoder settings,
' may open the save dialog at once, and may start encoding through a timer. During WriteLoop the
' writer raises SampleProcessed, and the handler moves the progress bar and pumps pending events
' so a Cancel click can be handled. The writer and LastTimeStampMS fields are shared by the start,
' progress and cancel handlers.
Imports System.IO

Public Class frmVideoMixWMF
    Protected Pars As VideoTools.vtParameters

    ''' <summary>
    ''' Clears all three paths, then fills and applies ReadOnly only to those given as non-empty.
    ''' Pars is stored last, so it must be called before Load for the options to take effect.
    ''' </summary>
    Sub LoadParameters(ByVal Pars As vtParameters)
        With Pars.EncodeOptions
            txtSourceVideo.Text = ""
            txtSourceAudio.Text = ""
            txtOutputVideo.Text = ""
            If (.SourceVideo <> "") Then
                txtSourceVideo.Text = .SourceVideo
                txtSourceVideo.ReadOnly = .ReadOnlyTextBoxes
            End If
            If (.SourceAudio <> "") Then
                txtSourceAudio.Text = .SourceAudio
                txtSourceAudio.ReadOnly = .ReadOnlyTextBoxes
            End If

            If (.OutputFile <> "") Then
                txtOutputVideo.Text = .OutputFile
                txtOutputVideo.ReadOnly = .ReadOnlyTextBoxes
            End If
        End With
        Me.Pars = Pars
    End Sub

    ''' <summary>
    ''' Returns the dialog result so the Load handler can close the form when the user cancels. When
    ''' it runs as a click handler, the return value is ignored.
    ''' </summary>
    Private Function btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) As System.Windows.Forms.DialogResult Handles btnBrowse.Click
        SaveFileDialog1.DefaultExt = "mp4"
        SaveFileDialog1.Filter = "MPEG4 Video file |*.mp4"

        If SaveFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtOutputVideo.Text = SaveFileDialog1.FileName
            Return Windows.Forms.DialogResult.OK
        Else
            Return Windows.Forms.DialogResult.Cancel
        End If
    End Function

    Private Sub frmVideoMixWMF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Defaults: the first video item, which GetVideoSettings turns into -1, and the second
        ' audio item, which is 20000 bytes per second. Stored parameters may override both.
        ComboBox1.SelectedIndex = 0
        ComboBox2.SelectedIndex = 1
        If (Pars Is Nothing) Then
            txtOutputVideo.Text = ""
            txtSourceAudio.Text = ""
            txtSourceVideo.Text = ""
        End If
        LoadEncoderSettingsFromPars()
        If (Not Pars Is Nothing) AndAlso (Pars.EncodeOptions.BrowseOutputFileOnLoad) Then
            ' Calls the browse handler directly. Cancelling the save dialog closes the form.
            If (btnBrowse_Click(Nothing, Nothing) = Windows.Forms.DialogResult.Cancel) Then
                Close()
            End If
        End If

        If (Not Pars Is Nothing) AndAlso (Pars.EncodeOptions.StartWhenLoaded) Then
            ' Starting from a timer lets Load return and the form appear before the blocking
            ' encode begins.
            tmrStartEnc.Enabled = True
        End If

    End Sub


    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        ' Video_OutBytesPerSec receives GetVideoSettings' first argument, the audio bytes per
        ' second, which is then passed to AAC_kbps.
        Dim Video_OutBytesPerSec, Video_OutAvgBitRate As Integer

        If (Not GetVideoSettings(Video_OutBytesPerSec, Video_OutAvgBitRate)) Then Exit Sub

        Dim SourceVideo As String = txtSourceVideo.Text
        If (Not File.Exists(SourceVideo)) Then
            MsgBox("Source video file does not exist.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        Dim SourceAudio As String = txtSourceAudio.Text
        If (Not File.Exists(SourceAudio)) Then
            MsgBox("Source Audio file does not exist.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error")
            Exit Sub
        End If

        btnStart.Enabled = False
        ComboBox1.Enabled = False
        ComboBox2.Enabled = False

        writer = New clsReaderWriter()
        Dim delVideo As Boolean = False
        AddHandler writer.SampleProcessed, AddressOf SampleProcessedHandler
        writer.AAC_kbps = Video_OutBytesPerSec
        ' Converts kbps to bits per second, for example 2000 becomes 2000000. The default -1
        ' becomes -1000.
        writer.Video_OutAvgBitRate = Video_OutAvgBitRate * 1000
        If (writer.Init(SourceVideo, SourceAudio, txtOutputVideo.Text)) Then
            ' The bar counts milliseconds, so SampleProcessedHandler can assign time stamps
            ' directly.
            ProgressBar1.Maximum = writer.DurationMS
            util_SetControlStatus(True)

            LastTimeStampMS = 0
            ' Blocks until done or cancelled. Progress and the Cancel button work only through the
            ' DoEvents call in SampleProcessedHandler.
            writer.WriteLoop()
            delVideo = True
            If (Not writer.CancelEncoding) Then
                MsgBox("Done", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Me.Text)
            Else
                MsgBox("Cancelled", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Me.Text)
            End If
            util_SetControlStatus(False)
        Else
            MsgBox(MediaFoundation.Misc.MFError.GetErrorText(writer.hr), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "Error creating file")
        End If
        ' The writer is disposed whether Init succeeded or failed, and the inputs are re-enabled
        ' afterwards.
        writer.Dispose()
        writer = Nothing
        btnStart.Enabled = True
        ComboBox1.Enabled = True
        ComboBox2.Enabled = True

        If (Not Pars Is Nothing) AndAlso (Pars.EncodeOptions.CloseWhenFinished) Then
            Pars.Result.OptionPlayVideoFile = Pars.EncodeOptions.OptionPlayVideoFile
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' True disables path editing and shows the progress bar, label and Cancel button. False
    ''' restores the idle layout.
    ''' </summary>
    Private Sub util_SetControlStatus(ByVal RenderMode As Boolean)
        txtOutputVideo.Enabled = Not RenderMode
        txtSourceAudio.Enabled = Not RenderMode
        txtSourceVideo.Enabled = Not RenderMode
        btnBrowse.Enabled = Not RenderMode
        ProgressBar1.Visible = RenderMode
        lblEncoding.Visible = RenderMode
        btnCancel.Visible = RenderMode
    End Sub

    Dim writer As clsReaderWriter
    Dim LastTimeStampMS As Double
    Private Sub SampleProcessedHandler(ByVal TimeStampMS As Double)
        ' Throttles UI work to media-time steps over 250 ms. For example, stamps 0, 100 and 260
        ' update the bar only at 260. LastTimeStampMS is reset to 0 before each run.
        If (TimeStampMS - LastTimeStampMS > 250) Then
            Dim i As Integer = System.Math.Round(TimeStampMS)
            ' Clamps to the maximum in case a sample stamp passes DurationMS.
            If (i > ProgressBar1.Maximum) Then i = ProgressBar1.Maximum
            ProgressBar1.Value = i
            LastTimeStampMS = TimeStampMS
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        End If
    End Sub


    Const minValidKbps As Integer = 512
    Const maxValidKbps As Integer = 20000

    ''' <summary>
    ''' Returns False after a message when the input is invalid. Video index 0 yields -1. Otherwise
    ''' the combo text, with "kbps" removed case-insensitively, is parsed and bounded to 512..20000.
    ''' For example, "3000 kbps" gives 3000, and the text is rewritten in normalized form.
    ''' </summary>
    Private Function GetVideoSettings(ByRef AudioBytesPerSec As Integer, ByRef VideoKbps As Integer) As Boolean
        If (ComboBox1.SelectedIndex = 0) Then
            VideoKbps = -1
        Else
            Dim s As String = ComboBox1.Text
            s = Replace(s, "kbps", "", , , CompareMethod.Text)
            If (Not IsNumeric(Trim(s))) Then
                MsgBox("Please select a Video setting", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return False
            Else
                VideoKbps = s
                VideoKbps = Util.FixBound(VideoKbps, minValidKbps, maxValidKbps)
                ' Ensures the minimum holds even after FixBound.
                If (VideoKbps < minValidKbps) Then VideoKbps = minValidKbps
                ComboBox1.Text = CStr(VideoKbps) & " kbps"
            End If
        End If
        If (ComboBox2.SelectedIndex = -1) Then
            MsgBox("Please select an Audio setting", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
            Return False
        End If
        Select Case ComboBox2.SelectedIndex
            Case 0
                AudioBytesPerSec = 16000  '128kbps /8
            Case 1
                AudioBytesPerSec = 20000  '160kbps /8
            Case 2
                AudioBytesPerSec = 24000 '192kbps /8
        End Select
        Return True
    End Function


    Const combo2DefaultIndex As Integer = 1
    ''' <summary>
    ''' Disables itself first so the automatic start runs only once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrStartEnc.Tick
        tmrStartEnc.Enabled = False
        btnStart_Click(Nothing, Nothing)
    End Sub
    Private Sub LoadEncoderSettingsFromPars()
        'This load is not occurring by default, nor it is intended to do so.
        If (Pars Is Nothing) Then Exit Sub
        With Pars.EncodeOptions
            If (.WMF_VideoKbps = -1) Then
                ComboBox1.SelectedIndex = 0
            Else
                Dim i As Integer
                i = (i = Util.FixBound(.WMF_VideoKbps, minValidKbps, maxValidKbps))
                ComboBox1.SelectedIndex = -1
                ComboBox1.Text = CStr(.WMF_VideoKbps) & " kbps"
            End If
            Try
                ' Audio values that match the enum select their item. Any other value, or a failed
                ' conversion caught below, falls back to index 1.
                Select Case CType(.WMF_AudioBytesPerSec, WMFUtil.AAC_AvgBytesPerSecondEnum)
                    Case WMFUtil.AAC_AvgBytesPerSecondEnum.kbps128
                        ComboBox2.SelectedIndex = 0
                    Case WMFUtil.AAC_AvgBytesPerSecondEnum.kbps160
                        ComboBox2.SelectedIndex = 1
                    Case WMFUtil.AAC_AvgBytesPerSecondEnum.kbps192
                        ComboBox2.SelectedIndex = 2
                    Case Else
                        ComboBox2.SelectedIndex = combo2DefaultIndex
                End Select
            Catch ex As Exception
                ComboBox2.SelectedIndex = combo2DefaultIndex
            End Try
        End With
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' writer is Nothing outside an encode, so clicks at other times do nothing. During
        ' WriteLoop the click arrives through DoEvents and sets only the flag.
        If Not writer Is Nothing Then writer.CancelEncoding = True
    End Sub
End Class
