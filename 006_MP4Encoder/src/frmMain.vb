' Converts a WAV file to an AAC-encoded MP4 file with tags from a form, and can be driven by a
' parameter file named on the command line. The start button opens the source with WaveFileReader,
' configures MP4Encoder and runs StartEncode on the UI thread; the encoder's Start and Progress
' events drive the progress bar, and their DoEvents calls let the cancel button set CancelEncoding
' during the run. When the run is not cancelled, MP4Writer gets the encoded data, sizes, bitrate,
' duration and tags, then writes the output file. A parameter file loaded at startup fills the
' controls, stores its path in SaveParsPath so the form values are written back after a successful
' encode, and can ask for the form to close afterwards.
Imports System.IO

Partial Public Class frmMain
    Public SaveParsPath As String
    Private WithEvents mp4EncoderObj As MP4Encoder
    Private CloseWhenDone As Boolean

    ''' <summary>
    ''' Takes the first space-separated word of the selected item as a number, e.g. "160 kbps" gives
    ''' 160 and so kbps160; any other number falls back to kbps128. The implicit string-to-Int32
    ''' conversion throws if that word is not numeric.
    ''' </summary>
    Private Function GetSelectedBitRate() As MP4Encoder.AAC_AvgBytesPerSecondEnum
        ' Selects index 1 when nothing is selected, so the ToString call below always has an item.
        If ComboBitrate.SelectedItem Is Nothing Then ComboBitrate.SelectedIndex = 1
        Dim strValue As String = ComboBitrate.SelectedItem.ToString()
        Dim arrValues() As String = Split(strValue, " ")
        Dim bitrate As Int32 = arrValues(0)
        If bitrate = 96 Then
            Return MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps96
        ElseIf bitrate = 128 Then
            Return MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps128
        ElseIf bitrate = 160 Then
            Return MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps160
        ElseIf bitrate = 192 Then
            Return MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps192
        End If
        Return MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps128
    End Function

    Private Sub btnStartEncode_Click(sender As Object, e As EventArgs) Handles btnStartEncode.Click
        Dim SrcFilePath, DestFilePath As String
        SrcFilePath = txtSrcFile.Text
        DestFilePath = txtDestFile.Text
        'Test source file
        Dim ReaderObj As WaveFileReader
        ' Opening the reader checks the source file first; a failure leaves the click handler
        ' before any button state changes.
        Try
            ReaderObj = New WaveFileReader(SrcFilePath)
        Catch ex As Exception
            Throw ex
        End Try
        ' DoEvents repaints the button changes before the blocking encode starts.
        btnCancel.Visible = True
        btnStartEncode.Enabled = False
        Application.DoEvents()
        'Start encoding
        mp4EncoderObj = New MP4Encoder
        mp4EncoderObj.AvgBytesPerSecond = GetSelectedBitRate()
        mp4EncoderObj.WaveInputStream = ReaderObj
        ' Returns only when encoding ends or is cancelled; during the call the Progress handler's
        ' DoEvents lets btnCancel_Click run.
        mp4EncoderObj.StartEncode()

        'Write output file
        If mp4EncoderObj.CancelEncoding = False Then
            Dim mp4File As New MP4Writer
            mp4File.AACData = mp4EncoderObj.outputData
            mp4File.AACDataBlockSize_List = mp4EncoderObj.RawDataBlockSize_List
            ' LastByteWrittenPos is handed over as the AAC data size, with the block size list, so
            ' the writer knows how much of outputData to use.
            mp4File.AACDataSizeBytes = mp4EncoderObj.LastByteWrittenPos
            ' Turns the enum into bits per second, e.g. kbps160 becomes 160000; a value outside
            ' these four cases leaves AverageBitrate unset.
            Select Case mp4EncoderObj.AvgBytesPerSecond
                Case MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps96
                    mp4File.AverageBitrate = 96000
                Case MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps128
                    mp4File.AverageBitrate = 128000
                Case MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps160
                    mp4File.AverageBitrate = 160000
                Case MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps192
                    mp4File.AverageBitrate = 192000
            End Select
            ' Taking the smaller of the encoder position and the source sample count keeps the
            ' stored duration within the source length.
            mp4File.DurationInSamples = Math.Min(mp4EncoderObj.CurSamplePos, ReaderObj.TotalSamples)
            'Set tags
            SetWriterTags(mp4File)
            'Save file
            mp4File.WriteToFile(DestFilePath)
            ' Writes the form values back to the parameter file the program was started with,
            ' flagged as finished, only after the output file has been written.
            If Me.SaveParsPath <> "" Then SaveDataToFile(Me.SaveParsPath, True)
            MsgBox("Done !")
        Else
            MsgBox("Cancelled")
        End If
        btnStartEncode.Enabled = True
        btnCancel.Visible = False
        ProgressBar1.Value = 0
        ' Closes only after an uncancelled run and only when the parameter file set CloseWhenDone.
        If mp4EncoderObj.CancelEncoding = False AndAlso Me.CloseWhenDone Then Me.Close()
    End Sub
    Private Sub SetWriterTags(ByVal writer As MP4Writer)
        With writer.Tags

            .tagTitle = txtTitle.Text
            .tagArtist = txtArtist.Text
            .tagAlbum = txtAlbum.Text
            .tagYear = txtYear.Text
            .tagGenre = txtGenre.Text
            .tagComment = txtComment.Text
            ' "3/12" gives track 3 of 12 (a third part is ignored); a non-numeric part leaves that
            ' value 0 because its conversion error is swallowed. A single value sets only the
            ' track number, and non-numeric text, empty included, leaves it untouched.
            Dim trackItems() As String = Split(txtTrack.Text, "/")
            If trackItems.Count > 1 Then
                Dim TrackN, TotalTracks As Int32
                Try
                    TrackN = trackItems(0)
                Catch ex As Exception
                End Try
                Try
                    TotalTracks = trackItems(1)
                Catch ex As Exception
                End Try
                .tagTrackN = TrackN
                .tagTotalTracks = TotalTracks
            Else
                Try
                    .tagTrackN = txtTrack.Text
                Catch ex As Exception
                End Try
            End If
        End With

    End Sub
    Private Sub SetControlsStatus(ByVal Enabled As Boolean)
        ' The Nothing checks let this run before the text boxes exist; every control placed
        ' directly on TabPage1 gets the same state.
        If txtSrcFile Is Nothing = False Then txtSrcFile.Enabled = Enabled
        If txtDestFile Is Nothing = False Then txtDestFile.Enabled = Enabled

        For Each Control As Control In TabPage1.Controls
            Control.Enabled = Enabled
        Next
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://mfnet.sourceforge.net/")
    End Sub


#Region "Save/Load state parameters"
    ''' <summary>
    ''' Returns False after a message when LoadFromFile gives Nothing; otherwise fills every field.
    ''' The "disabled" Tag marks boxes locked by the file, and "&lt;br&gt;" is turned back into line
    ''' breaks, matching case-insensitively.
    ''' </summary>
    Public Function LoadDataFromParameterFile(ByVal FilePath As String) As Boolean
        Dim PropList As PropertyListClass
        PropList = PropertyListClass.LoadFromFile(FilePath)
        If PropList Is Nothing Then
            MsgBox("Error loading parameters")
            Return False
        End If
        txtSrcFile.Text = PropList("Input file")
        txtDestFile.Text = PropList("Output file")
        If PropList.PropertyExists("Disable Input Box") Then
            If PropList.GetPropertyObj("Disable Input Box").BooleanValue = True Then
                txtSrcFile.Enabled = False
                txtSrcFile.Tag = "disabled"
            End If
        End If
        If PropList.PropertyExists("Disable Output Box") Then
            If PropList.GetPropertyObj("Disable Output Box").BooleanValue = True Then
                txtDestFile.Enabled = False
                txtDestFile.Tag = "disabled"
            End If
        End If
        txtTitle.Text = PropList("Title")
        txtArtist.Text = PropList("Artist")
        txtAlbum.Text = PropList("Album")
        txtTrack.Text = PropList("Track")
        txtYear.Text = PropList("Year")
        txtGenre.Text = PropList("Genre")
        txtComment.Text = Replace(PropList("Comment"), "<br>", vbCrLf, , , vbTextCompare)
        Dim BitRateIff As String = PropList("Bitrate")
        ' Index 3 is the default when the file has no bitrate or none of the items matches.
        ComboBitrate.SelectedIndex = 3
        If BitRateIff = "" = False Then
            Dim BitRateItems() As String = Split(BitRateIff, " ")
            Dim SearchBitRate As String = BitRateItems(0)
            With ComboBitrate
                ' The first item whose text contains the stored value's first word wins, e.g. "192
                ' kbps" searches for "192".
                For I As Integer = 0 To .Items.Count - 1
                    If .Items(I).ToString.Contains(SearchBitRate) Then
                        .SelectedIndex = I
                        Exit For
                    End If
                Next
            End With
        End If
        If PropList.PropertyExists("CloseWhenDone") Then CloseWhenDone = PropList.GetPropertyObj("CloseWhenDone").BooleanValue
        Return True
    End Function
    ''' <summary>
    ''' Writes the tag fields, the bitrate text and, when asked, an EncodingFinished flag; input and
    ''' output paths and the disable flags are not written.
    ''' </summary>
    Public Sub SaveDataToFile(ByVal FilePath As String, ByVal AddEncodingFinished As Boolean)
        Dim PropList As New PropertyListClass
        PropList.Add("Title", txtTitle.Text)
        PropList.Add("Artist", txtArtist.Text)
        PropList.Add("Album", txtAlbum.Text)
        PropList.Add("Track", txtTrack.Text)
        PropList.Add("Year", txtYear.Text)
        PropList.Add("Genre", txtGenre.Text)
        ' CRLF is replaced before lone CR and LF, so one Windows line break becomes one "<br>"
        ' rather than two.
        Dim Comments As String = Replace(txtComment.Text, vbCrLf, "<br>")
        Comments = Replace(Comments, vbCr, "<br>")
        Comments = Replace(Comments, vbLf, "<br>")
        PropList.Add("Comment", Comments)
        If AddEncodingFinished Then PropList.Add("EncodingFinished", True)
        If ComboBitrate.SelectedItem Is Nothing = False Then
            PropList.Add("Bitrate", ComboBitrate.SelectedItem.ToString)
        End If

        PropList.SaveToFile(FilePath)
    End Sub
#End Region
    ''' <summary>
    ''' Writes a parameter file of fixed sample values for trying the command-line path, beeping
    ''' first.
    ''' </summary>
    Private Sub dbgCreateTestParFile(ByVal FilePath As String, ByVal blockInFile As Boolean, ByVal BlockOutFile As Boolean)
        Beep()
        Dim PropList As New PropertyListClass
        If blockInFile Then PropList.Add("Disable Input Box", True)
        If BlockOutFile Then PropList.Add("Disable Output Box", True)
        PropList.Add("CloseWhenDone", True)
        PropList.Add("Input File", "d:\temp\mp4src.wav")
        PropList.Add("Output File", "d:\temp\mp4conv.m4a")
        PropList.Add("Title", "Song title")
        PropList.Add("Artist", "Sweet Cebada")
        PropList.Add("Album", "Whiskey and Roll")
        PropList.Add("Track", "1/12")
        PropList.Add("Year", "2016")
        PropList.Add("Genre", "Hard rock")
        PropList.Add("Comment", "Hi<br>How are you ?")
        PropList.Add("BitRate", 192)
        PropList.SaveToFile(FilePath)
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Debug.Print(Environment.CommandLine)
        'Get first argument if exits
        If Environment.GetCommandLineArgs.Count > 1 Then
            ' Argument 0 is the program itself, so index 1 is the first user argument; it is used
            ' only when it names an existing file.
            Dim LoadFilePath As String = Environment.GetCommandLineArgs(1)
            If IO.File.Exists(LoadFilePath) Then
                If LoadDataFromParameterFile(LoadFilePath) Then
                    If txtArtist.Text = "" Then
                        MsgBox("Please fill the file information", MsgBoxStyle.Information, "Convert to MP4")
                    End If
                    ' SaveParsPath is set only after a successful load, which is what enables the
                    ' write-back after encoding.
                    SaveParsPath = LoadFilePath
                End If
            End If
        End If
    End Sub

    Private Sub mp4EncoderObj_Finished(ByVal Cancelled As Boolean) Handles mp4EncoderObj.Finished

    End Sub

    Private Sub mp4EncoderObj_Progress(ByVal CurSample As Integer) Handles mp4EncoderObj.Progress
        ' Clamping keeps the value within Maximum, since ProgressBar rejects values above it.
        If CurSample > ProgressBar1.Maximum Then CurSample = ProgressBar1.Maximum
        ProgressBar1.Value = CurSample
        Application.DoEvents()
    End Sub

    Private Sub mp4EncoderObj_Start(ByVal TotalSamples As Integer) Handles mp4EncoderObj.Start
        ProgressBar1.Value = 0
        ' Maximum is set here before any Progress event, so progress is measured in samples.
        ProgressBar1.Maximum = TotalSamples
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Sets the flag the running encoder checks; the Try absorbs the error raised when no
        ' encoder has been created yet.
        Try
            mp4EncoderObj.CancelEncoding = True
        Catch ex As Exception

        End Try
    End Sub
End Class
