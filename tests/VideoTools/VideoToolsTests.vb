Imports System.Diagnostics
Imports System.IO
Imports VideoTools

''' <summary>
''' VideoTools' jobs: extracting a video's audio and snapshots from a job file, and encoding a
''' video or a still image with a WAV into an .mp4. ffmpeg makes the sources; ffprobe and ffmpeg
''' read the results back.
''' </summary>
Public Class VideoToolsTests

    Private Shared Function TempPath(ByVal Extension As String) As String
        Return Path.Combine(Path.GetTempPath(), "vt" & Guid.NewGuid().ToString("N") & Extension)
    End Function

    Private Shared Function Run(ByVal Tool As String, ByVal Arguments As String) As String
        Dim wInfo As New ProcessStartInfo(Tool, "-v error " & Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(wInfo)
            Dim wOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return wOutput
        End Using
    End Function

    ''' <summary>Red above, blue below, so an upside-down frame shows.</summary>
    Private Const Picture As String = "color=red:s=64x48:r=25,drawbox=y=24:h=24:color=blue:t=fill"

    ''' <summary>A 3 s H.264 clip, with a 44.1 kHz stereo tone when WithAudio.</summary>
    Private Shared Function MakeClip(ByVal WithAudio As Boolean) As String
        Dim wPath As String = TempPath(".mp4")
        Run("ffmpeg", "-f lavfi -i """ & Picture & """" & If(WithAudio, " -f lavfi -i sine=sample_rate=44100 -ac 2 -c:a aac", "") &
            " -t 3 -c:v libx264 -pix_fmt yuv420p """ & wPath & """")
        Return wPath
    End Function

    Private Shared Function MakeWave(ByVal Seconds As Double) As String
        Dim wPath As String = TempPath(".wav")
        Run("ffmpeg", "-f lavfi -i sine=frequency=330:sample_rate=44100 -t " & Seconds.ToString(Globalization.CultureInfo.InvariantCulture) & " -ac 2 """ & wPath & """")
        Return wPath
    End Function

    ''' <summary>The colour of the top and the bottom row's middle pixel.</summary>
    Private Shared Sub AssertUpright(ByVal Frame As Bitmap)
        Dim wTop As Color = Frame.GetPixel(Frame.Width \ 2, 2)
        Dim wBottom As Color = Frame.GetPixel(Frame.Width \ 2, Frame.Height - 3)
        Assert.True(wTop.R > 150 AndAlso wTop.B < 100, "top " & wTop.ToString())
        Assert.True(wBottom.B > 150 AndAlso wBottom.R < 100, "bottom " & wBottom.ToString())
    End Sub

    Private Shared Sub AssertFirstFrameUpright(ByVal VideoFile As String)
        Dim wFrame As String = TempPath(".png")
        Run("ffmpeg", "-i """ & VideoFile & """ -frames:v 1 """ & wFrame & """")
        Using wImage As New Bitmap(wFrame)
            AssertUpright(wImage)
        End Using
    End Sub

    ''' <summary>An extract job as the main program writes it: started when loaded, closed when done.</summary>
    Private Shared Function ExtractJob(ByVal Video As String, ByVal Folder As String, ByVal Wave As String) As vtParameters
        Dim wPars As New vtParameters With {.Mode = vtParameters.ModeEnum.Extract}
        With wPars.ExtractOptions
            .SourceVideo = Video : .SnapshotsFolder = Folder : .OutputAudioFile = Wave
            .FrameIntervalSecs = 1 : .SnapFilesPrefix = "v" : .ReadOnlyTextBoxes = True
            .StartWhenLoaded = True : .CloseWhenFinished = True
        End With
        Return wPars
    End Function

    ''' <summary>The program started with the job file as the main program starts it; the result is read back from the file.</summary>
    <Fact>
    Public Sub ExtractJobFileWritesTheWaveAndOneSnapshotPerInterval()
        Dim wFolder As String = TempPath("")
        Directory.CreateDirectory(wFolder)
        Dim wWave As String = TempPath(".wav")
        Dim wJob As String = TempPath(".xml")
        Assert.True(Util.SerializeOBJ_ToFile(wJob, ExtractJob(MakeClip(True), wFolder, wWave)))
        Dim wStart As New ProcessStartInfo("mono", """" & GetType(vtParameters).Assembly.Location & """ """ & wJob & """") With {.UseShellExecute = False}
        Using p As Process = Process.Start(wStart)
            Assert.True(p.WaitForExit(120000), "VideoTools did not end")
        End Using
        Dim wRead As Object = New vtParameters
        Assert.True(Util.DeSerializeOBJ_FromFile(wJob, wRead))
        Dim wPars As vtParameters = wRead

        Assert.Equal(0, wPars.Result.ExitCode)
        ' Snapshots at 0, 1 and 2 s: TotalSnaps is the last one's number.
        Assert.Equal(2, wPars.Result.TotalSnaps)
        Assert.Equal({"v0.jpg", "v1.jpg", "v2.jpg"}, Directory.GetFiles(wFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
        Using wSnap As New Bitmap(Path.Combine(wFolder, "v1.jpg"))
            Assert.Equal(New Size(120, 80), wSnap.Size)
            AssertUpright(wSnap)
        End Using
        Assert.Equal("pcm_s16le" & vbLf & "44100" & vbLf & "2", EngineTests.Probe(wWave, "stream=codec_name,sample_rate,channels"))
        Assert.InRange(EngineTests.Seconds(wWave), 2.9, 3.1)
    End Sub

    ''' <summary>The form as Main shows it, with Media Foundation started.</summary>
    <Fact>
    Public Sub ExtractFromVideoWithoutAudioReportsNoAudio()
        Dim wFolder As String = TempPath("")
        Directory.CreateDirectory(wFolder)
        Dim wWave As String = TempPath(".wav")
        CType(GetType(vtParameters).Assembly.GetType("VideoTools.mainModule").GetField("wmfObj").GetValue(Nothing), clsWMF).Initialize()
        Dim wPars As vtParameters = ExtractJob(MakeClip(False), wFolder, wWave)
        Using wForm As New frmVideoExtract
            wForm.LoadParameters(wPars)
            wForm.ShowDialog()
        End Using

        Assert.Equal(-2, wPars.Result.ExitCode)
        Assert.False(File.Exists(wWave))
        Assert.Equal(2, wPars.Result.TotalSnaps)

        ' A source that is no video: its error is shown, and the job still gets its result.
        Dim wNoVideo As String = TempPath(".mp4")
        File.WriteAllText(wNoVideo, "no video")
        wPars = ExtractJob(wNoVideo, wFolder, wWave)
        Using H As New MainWindowHarness, wForm As New frmVideoExtract
            H.OnMessageBox("OK")
            wForm.LoadParameters(wPars)
            ' What the form's Shown does for a job started when loaded.
            MainWindowHarness.Run(wForm, "btnStart_Click", wForm, EventArgs.Empty)
            Assert.Equal(0, H.Unanswered)
        End Using
        Assert.Equal(-2, wPars.Result.ExitCode)
    End Sub

    ''' <summary>
    ''' The preview as the Media Foundation path feeds it (BGRA rows): a red frame, then half a
    ''' second later a blue one into the same buffer.
    ''' </summary>
    <Fact>
    Public Sub PreviewKeepsTheFrameItWasTakenFrom()
        Dim wCallback As Object = Activator.CreateInstance(GetType(frmVideoExtract).GetNestedType("VideoCallbackClass", Reflection.BindingFlags.NonPublic), True)
        wCallback.Width = 4 : wCallback.Height = 2 : wCallback.BitmapStride = 16 : wCallback.Flip = True
        wCallback.BitmapFormat = Imaging.PixelFormat.Format32bppRgb
        Dim wFrame(31) As Byte
        Dim wHandle As Runtime.InteropServices.GCHandle = Runtime.InteropServices.GCHandle.Alloc(wFrame, Runtime.InteropServices.GCHandleType.Pinned)
        Try
            For i As Integer = 0 To 31 Step 4 : wFrame(i + 2) = 255 : wFrame(i + 3) = 255 : Next
            wCallback.BufferCB(0.0, wHandle.AddrOfPinnedObject(), 32)
            Using wPreview As Bitmap = wCallback.GetImage()
                For i As Integer = 0 To 31 Step 4 : wFrame(i) = 255 : wFrame(i + 2) = 0 : Next
                wCallback.BufferCB(0.5, wHandle.AddrOfPinnedObject(), 32)
                Assert.Equal(Color.FromArgb(255, 255, 0, 0), wPreview.GetPixel(1, 1))
            End Using
        Finally
            wHandle.Free()
        End Try
    End Sub

    ''' <summary>What the mix form's start button does: Init, then WriteLoop.</summary>
    Private Shared Function Encode(ByVal Video As String, ByVal Wave As String, ByVal Output As String) As Boolean
        Using wWriter As New clsReaderWriter With {.AAC_kbps = WMFUtil.AAC_AvgBytesPerSecondEnum.kbps160}
            wWriter.Video_OutAvgBitRate = 600000
            Assert.True(wWriter.Init(Video, Wave, Output))
            Return wWriter.WriteLoop()
        End Using
    End Function

    <Fact>
    Public Sub EncodeMixesVideoAndWaveIntoMp4()
        Dim wOut As String = TempPath(".mp4")
        Assert.True(Encode(MakeClip(True), MakeWave(4), wOut))

        ' The clip's own audio is replaced by the WAV, which is longer than the video.
        Assert.Equal("h264" & vbLf & "Main" & vbLf & "video" & vbLf & "64" & vbLf & "48" & vbLf & "aac" & vbLf & "LC" & vbLf & "audio",
                     EngineTests.Probe(wOut, "stream=codec_name,profile,width,height,codec_type"))
        Assert.Equal("48000" & vbLf & "2", EngineTests.Probe(wOut, "stream=sample_rate,channels -select_streams a"))
        Assert.InRange(EngineTests.Seconds(wOut), 3.95, 4.1)
        AssertFirstFrameUpright(wOut)
    End Sub

    <Fact>
    Public Sub EncodeStillImageLastsAsLongAsTheWave()
        Dim wImage As String = TempPath(".png")
        Run("ffmpeg", "-f lavfi -i """ & Picture.Replace("64x48", "65x49") & """ -frames:v 1 """ & wImage & """")
        Dim wOut As String = TempPath(".mp4")
        Assert.True(Encode(wImage, MakeWave(2.5), wOut))

        Assert.Equal("h264" & vbLf & "aac", EngineTests.Probe(wOut, "stream=codec_name"))
        Assert.InRange(EngineTests.Seconds(wOut, "stream=duration -select_streams v"), 2.45, 2.6)
        Assert.InRange(EngineTests.Seconds(wOut), 2.45, 2.6)
        AssertFirstFrameUpright(wOut)
    End Sub

    <Fact>
    Public Sub WriteLoopEndsWhenAReadFails()
        Dim wVideo As String = MakeClip(False)
        Using wWriter As New clsReaderWriter
            Assert.True(wWriter.Init(wVideo, MakeWave(2), TempPath(".mp4")))
            File.Delete(wVideo)
            Dim wResult As Boolean = True
            Dim wLoop As New Threading.Thread(Sub() wResult = wWriter.WriteLoop())
            wLoop.Start()
            Assert.True(wLoop.Join(60000), "the write loop did not end")
            Assert.False(wResult)
        End Using
    End Sub

End Class
