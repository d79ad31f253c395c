Imports System.Diagnostics
Imports System.IO
Imports MP4_Encoder

''' <summary>
''' The MP4 Encoder's jobs: its parameter file, the AAC encode loop and the .m4a writer. ffmpeg and
''' ffprobe read the files back.
''' </summary>
Public Class MP4EncoderTests

    Private Shared Function TempPath(ByVal Extension As String) As String
        ' Each call gives a new GUID-named file in the temp folder, and the caller deletes it.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Extension)
    End Function

    ''' <summary>A canonical 44-byte-header WAV, 44100 Hz stereo 16-bit, 440 Hz at amplitude 8000.</summary>
    Private Shared Function MakeWave(ByVal Frames As Integer) As String
        ' The channel argument is ignored, so both channels carry the same 440 Hz sine. Its RMS is
        ' 8000/√2, about 5657.
        Return EngineTests.MakeWave(TempPath(".wav"), Frames, 2, Function(c, i) CShort(8000 * Math.Sin(2 * Math.PI * 440 * i / 44100)))
    End Function

    Private Shared Function Run(ByVal Tool As String, ByVal Arguments As String) As Byte()
        Dim wInfo As New ProcessStartInfo(Tool, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(wInfo), m As New MemoryStream
            ' All of stdout is copied before WaitForExit, so a large output cannot fill the pipe
            ' and stall the child while the test waits.
            p.StandardOutput.BaseStream.CopyTo(m)
            p.WaitForExit()
            Return m.ToArray()
        End Using
    End Function

    ''' <summary>The RMS of 16-bit samples over Count values: silence around the audio adds nothing.</summary>
    Private Shared Function RmsOf(ByVal Pcm As Byte(), ByVal Count As Integer) As Double
        Dim wSum As Double = 0
        ' Each pair of bytes is read as one 16-bit sample, which matches the s16le output
        ' requested from ffmpeg.
        For i As Integer = 0 To Pcm.Length - 2 Step 2
            Dim v As Double = BitConverter.ToInt16(Pcm, i)
            wSum += v * v
        Next
        ' The sum is divided by Count, not by the number of decoded samples. Extra silent samples
        ' from encoder delay or padding add zero and do not lower the result.
        Return Math.Sqrt(wSum / Count)
    End Function

    ''' <summary>Offset of the box at a path such as "moov/trak/mdia", searched from the file's top.</summary>
    Private Shared Function FindBox(ByVal Data As Byte(), ByVal BoxPath As String) As Integer
        ' Every box starts with a 4-byte big-endian size and a 4-byte type. The search scans
        ' siblings between wStart and wLimit, stepping by each box's size.
        Dim wStart As Integer = 0, wLimit As Integer = Data.Length, wFound As Integer = -1
        For Each wName As String In BoxPath.Split("/"c)
            wFound = -1
            Dim o As Integer = wStart
            Do While o < wLimit
                If Text.Encoding.ASCII.GetString(Data, o + 4, 4) = wName Then wFound = o : Exit Do
                o += ReadUInt32(Data, o)
            Loop
            ' If any name on the path is missing, the whole search returns -1.
            If wFound < 0 Then Return -1
            ' To go one level down, children start after the 8-byte header and end at the box's
            ' start plus its size.
            wStart = wFound + 8 : wLimit = wFound + ReadUInt32(Data, wFound)
        Next
        Return wFound
    End Function
    Private Shared Function ReadUInt32(ByVal Data As Byte(), ByVal Offset As Integer) As Integer
        ' The four bytes are combined big-endian, as box sizes and table entries are stored.
        Return (CInt(Data(Offset)) << 24) Or (CInt(Data(Offset + 1)) << 16) Or (CInt(Data(Offset + 2)) << 8) Or Data(Offset + 3)
    End Function

    <Fact>
    Public Sub EncodesWaveIntoTaggedM4aAtTheSourceLevel()
        ' 66150 frames is 1.5 s at 44100 Hz.
        Dim wWave As String = MakeWave(66150)
        Dim wOut As String = TempPath(".m4a")
        Dim wReader As New WaveFileReader(wWave)
        Dim wEncoder As New MP4Encoder With {.WaveInputStream = wReader, .AvgBytesPerSecond = MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps160}
        wEncoder.StartEncode()
        ' Nine 8192-frame buffers give 72 frames, plus the encoder's delay: none is lost at the end.
        Assert.True(wEncoder.RawDataBlockSize_List.Count >= 72)

        Dim wWriter As New MP4Writer With {.AACData = wEncoder.outputData, .AACDataBlockSize_List = wEncoder.RawDataBlockSize_List,
            .AACDataSizeBytes = wEncoder.LastByteWrittenPos, .AverageBitrate = 160000,
            .DurationInSamples = Math.Min(wEncoder.CurSamplePos, wReader.TotalSamples)}
        With wWriter.Tags
            ' A non-ASCII title checks that the text is stored and read back intact. Track 7 of 12
            ' comes back as "7/12".
            .tagTitle = "Canción" : .tagArtist = "Artist" : .tagGenre = "Hard rock" : .tagTrackN = 7 : .tagTotalTracks = 12
        End With
        wWriter.WriteToFile(wOut)
        wReader.Dispose()

        ' With nw=1, ffprobe prints bare key=value lines, and the format tags carry the "TAG:"
        ' prefix.
        Dim wProbe As String = Text.Encoding.UTF8.GetString(Run("ffprobe", "-v error -show_entries format=duration:format_tags:stream=codec_name,sample_rate,channels -of default=nw=1 """ & wOut & """"))
        Assert.Contains("codec_name=aac", wProbe)
        Assert.Contains("sample_rate=44100", wProbe)
        Assert.Contains("channels=2", wProbe)
        Assert.Contains("duration=1.500000", wProbe)
        Assert.Contains("TAG:title=Canción", wProbe)
        Assert.Contains("TAG:track=7/12", wProbe)
        Assert.Contains("TAG:genre=Hard rock", wProbe)

        Dim wDecoded As Byte() = Run("ffmpeg", "-v error -i """ & wOut & """ -f s16le -")
        Dim wSourceRms As Double = 8000 / Math.Sqrt(2)
        ' 66150 × 2 = 132300 values is the source's sample count. The decoded level must be within
        ' ±0.5 dB of the source RMS.
        Assert.InRange(20 * Math.Log10(RmsOf(wDecoded, 66150 * 2) / wSourceRms), -0.5, 0.5)
        File.Delete(wWave) : File.Delete(wOut)
    End Sub

    <Fact>
    Public Sub AnInputOfExactlyEightInputBuffersGetsNoExtraSilentBufferNorLosesItsTail()
        ' 65536 is exactly 8 × 8192 frames, which is 64 AAC frames of 1024.
        Dim wWave As String = MakeWave(65536)
        Using wReader As New WaveFileReader(wWave)
            Dim wEncoder As New MP4Encoder With {.WaveInputStream = wReader, .AvgBytesPerSecond = MP4Encoder.AAC_AvgBytesPerSecondEnum.kbps160}
            wEncoder.StartEncode()
            ' 64 frames of 1024 plus the encoder's delay; a ninth 8192-frame buffer would make 72 or more.
            Assert.InRange(wEncoder.RawDataBlockSize_List.Count, 64, 68)
        End Using
        File.Delete(wWave)
    End Sub

    <Fact>
    Public Sub WritesChunkTablesThatCoverEveryBlockAndEndsWithTheData()
        ' 10 blocks fit one chunk; 50 blocks make chunks of 21, 21 and 8.
        For Each wBlocks As Integer In {10, 50}
            Dim wOut As String = TempPath(".m4a")
            ' These are dummy 100-byte blocks of 1024 samples each. Only the tables and offsets
            ' are checked, not the audio.
            Dim wWriter As New MP4Writer With {.AACData = New Byte(wBlocks * 100 - 1) {}, .AACDataSizeBytes = wBlocks * 100, .DurationInSamples = wBlocks * 1024}
            wWriter.AACDataBlockSize_List.AddRange(Enumerable.Repeat(100, wBlocks))
            wWriter.WriteToFile(wOut)
            Dim d As Byte() = File.ReadAllBytes(wOut)
            File.Delete(wOut)

            ' The ftyp box must be 28 bytes long.
            Assert.Equal(28, ReadUInt32(d, FindBox(d, "ftyp")))
            Dim wMdat As Integer = FindBox(d, "mdat")
            ' mdat must be the last box, ending exactly at the end of the file.
            Assert.Equal(d.Length, wMdat + ReadUInt32(d, wMdat))
            Dim wStco As Integer = FindBox(d, "moov/trak/mdia/minf/stbl/stco")
            ' In stco, the size, type and version/flags fields take 12 bytes. The chunk count is
            ' at +12 and the offsets start at +16. (wBlocks+20)\21 rounds up: 10 gives 1 and 50
            ' gives 3.
            Dim wChunks As Integer = ReadUInt32(d, wStco + 12)
            Assert.Equal((wBlocks + 20) \ 21, wChunks)
            ' The first chunk starts right after mdat's 8-byte header.
            Assert.Equal(wMdat + 8, ReadUInt32(d, wStco + 16))
            ' Each full chunk holds 21 × 100 = 2100 bytes. For 50 blocks, the third offset is
            ' therefore the mdat start + 8 + 4200.
            Assert.Equal(wMdat + 8 + (wChunks - 1) * 2100, ReadUInt32(d, wStco + 12 + 4 * wChunks))

            ' Each stsc entry runs up to the next entry's first chunk, the last one to the end.
            Dim wStsc As Integer = FindBox(d, "moov/trak/mdia/minf/stbl/stsc")
            ' Each stsc entry is 12 bytes: first chunk at +16, blocks per chunk at +20, and the
            ' next entry's first chunk at +28.
            Dim wEntries As Integer = ReadUInt32(d, wStsc + 12)
            Dim wCovered As Integer = 0
            For i As Integer = 0 To wEntries - 1
                Dim wFirst As Integer = ReadUInt32(d, wStsc + 16 + 12 * i)
                ' Chunk numbers start at 1, so the last entry runs up to wChunks + 1.
                Dim wNext As Integer = If(i < wEntries - 1, ReadUInt32(d, wStsc + 28 + 12 * i), wChunks + 1)
                Assert.True(wNext > wFirst)
                ' For example, entries (1, 21) and (3, 8) for 50 blocks cover (3−1)×21 + (4−3)×8 =
                ' 50.
                wCovered += (wNext - wFirst) * ReadUInt32(d, wStsc + 20 + 12 * i)
            Next
            Assert.Equal(wBlocks, wCovered)
        Next
    End Sub

    <Fact>
    Public Sub LoadsTheParameterFileAndWritesBackEncodingFinished()
        Dim wPar As String = TempPath(".par")
        Dim wList As New MP4_Encoder.PropertyListClass
        wList.Add("Title", "Título") : wList.Add("Artist", "Artist") : wList.Add("Track", "7/12")
        ' The comment uses "<br>" for a line break, which the form turns into CRLF on load and
        ' back into "<br>" on save.
        wList.Add("Comment", "Hi<br>there") : wList.Add("Bitrate", "160 Kbps") : wList.Add("Input File", "in.wav")
        ' Disable Input Box is stored as a boolean and is expected to disable the source-file box.
        wList.Add("Disable Input Box", True) : wList.Add("CloseWhenDone", True)
        wList.SaveToFile(wPar)

        Using wForm As New MP4_Encoder.frmMain
            Assert.True(wForm.LoadDataFromParameterFile(wPar))
            Dim wCombo As ComboBox = CType(wForm.Controls.Find("ComboBitrate", True)(0), ComboBox)
            ' "160 Kbps" selects the third bitrate, index 2.
            Assert.Equal(2, wCombo.SelectedIndex)
            Assert.False(wForm.Controls.Find("txtSrcFile", True)(0).Enabled)
            Assert.Equal("Hi" & vbCrLf & "there", wForm.Controls.Find("txtComment", True)(0).Text)
            ' Passing True records EncodingFinished in the file, alongside the form's fields.
            wForm.SaveDataToFile(wPar, True)
        End Using

        Dim wBack As MP4_Encoder.PropertyListClass = MP4_Encoder.PropertyListClass.LoadFromFile(wPar)
        File.Delete(wPar)
        ' The flag is saved as lowercase "true".
        Assert.Equal("true", wBack("EncodingFinished"))
        Assert.Equal("Título", wBack("Title"))
        Assert.Equal("7/12", wBack("Track"))
        ' The CRLF shown in the box is written back as "<br>", so the comment makes a full round
        ' trip.
        Assert.Equal("Hi<br>there", wBack("Comment"))
        Assert.Equal("160 Kbps", wBack("Bitrate"))
    End Sub

End Class
