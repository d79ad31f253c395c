' Turns a video file into a series of small JPEG snapshots and a WAV file of its audio, with a
' live preview and progress bars while it runs. When mainModule.wmfObj is initialized,
' WMFExtractData reads the file through clsSourceReader, whose BufferReady event hands each audio
' or video sample to the two callback objects. Otherwise VideoExtractFrames and then
' VideoExtractAudio each build a DirectShow graph (source, sample grabber, null renderer) and pump
' its events until playback completes, with the grabber calling the same callbacks. The callbacks
' are held in wVideoCallback and wAudioCallback, which the preview timer, Panel1_Paint and the
' start handlers also read. LoadParameters must run before the form is shown so that Shown can
' apply the snapshot interval and optionally start and close by itself.
Imports System.Runtime.InteropServices
Imports DirectShowLib

Public Class frmVideoExtract

#Region "WMF"
    ''' <summary>
    ''' Recreated on each WMFExtractData call; WithEvents lets wmf_reader_BufferReady receive its
    ''' samples.
    ''' </summary>
    Private WithEvents wmf_reader As clsSourceReader
#End Region

    ''' <summary>
    ''' Set only by LoadParameters; while Nothing, audio and video are both extracted, snapshots get
    ''' no file prefix and no result is reported.
    ''' </summary>
    Private vtPars As vtParameters
    ''' <summary>
    ''' Replaced on every paint of Panel1 by a fresh copy of the latest frame.
    ''' </summary>
    Private PreviewBitmap As Bitmap

    ''' <summary>
    ''' Writes incoming audio buffers to a WAV file. OutputFile opens the stream and Format must be
    ''' set before the first BufferCB, because that call writes the header from Format; Dispose then
    ''' patches the two size fields and closes the file.
    ''' </summary>
    Private Class AudioCallbackClass
        Implements ISampleGrabberCB, IDisposable

#Region "Constants"
        ' Waveformat
        Public Const WAVE_FORMAT_UNKNOWN = 0
        ''' <summary>
        ''' FormatSupported accepts tags 1 to 3, which covers these three values.
        ''' </summary>
        Public Const WAVE_FORMAT_PCM = 1
        Public Const WAVE_FORMAT_ADPCM = 2
        Public Const WAVE_FORMAT_IEEE_FLOAT = &H3
#End Region

#Region "Structures"
        ''' <summary>
        ''' Five 32-bit fields, so 20 bytes: RIFF tag, RIFF size, WAVE tag, fmt tag and the length
        ''' of the fmt chunk that follows.
        ''' </summary>
        Private Structure WAVRIFF_FileHeader
            Dim lRiff As Integer
            Dim lFileSize As Integer
            Dim lWave As Integer
            Dim lFormat As Integer
            Dim lFormatLength As Integer
        End Structure

        ''' <summary>
        ''' Two shorts, two integers and two shorts, 16 bytes with no padding, which is the length
        ''' written into lFormatLength.
        ''' </summary>
        Private Structure WavFile_Header
            Dim wCompFormatTag As Short
            Dim nChannels As Short
            Dim nSamplesPerSec As Integer
            Dim nAvgBytesPerSec As Integer
            Dim nBlockAlign As Short
            Dim wBitsPerSample As Short
        End Structure

#End Region

#Region "Member Variables"

        ''' <summary>
        ''' Scratch buffers reused across callbacks and grown when a larger buffer arrives.
        ''' ByteArray holds raw input and, in CloseFile, the 4 bytes of each size patch.
        ''' </summary>
        Private ByteArray() As Byte = New Byte(100) {}
        Private ByteArray2() As Byte = New Byte(100) {}
        ''' <summary>
        ''' FloatArray and IntArray hold one element per sample during the conversion to float;
        ''' ByteArray2 holds the resulting float bytes for writing.
        ''' </summary>
        Private FloatArray() As Single = New Single(100) {}
        Private IntArray() As Int32 = New Int32(100) {}


        Private wStream As System.IO.FileStream
        ''' <summary>
        ''' Makes sure the header is written exactly once, just before the first data.
        ''' </summary>
        Private HeaderWriten As Boolean
        ''' <summary>
        ''' Stream offset of the data chunk's size field, 40 with the 20 + 16 + 4 byte header
        ''' layout; CloseFile writes the final size there.
        ''' </summary>
        Private wStream_DataSizeOffset As Integer
        ''' <summary>
        ''' Counts only sample bytes written after the header, which is the value of the data chunk
        ''' size.
        ''' </summary>
        Private TotalBytesWritten As Integer
        Private wOutputFile As String
        ''' <summary>
        ''' Time of the last buffer in seconds; the progress loop in VideoExtractAudio divides it by
        ''' the duration.
        ''' </summary>
        Public CurPos As Double
#End Region
        ''' <summary>
        ''' Describes the incoming samples. BufferCB reads it for width and tag, and WriteHeader
        ''' derives the file's format from it.
        ''' </summary>
        Public Format As WaveFormatEx
        ' The source's channel count when Format was relabelled as stereo; 0 otherwise.
        Public SourceChannels As Integer

        ''' <summary>
        ''' Only the first assignment while no stream is open creates the file, truncating any
        ''' existing one; later assignments are ignored until CloseFile clears the stream.
        ''' </summary>
        Public Property OutputFile As String
            Get
                Return wOutputFile
            End Get
            Set(value As String)
                If wStream Is Nothing Then
                    wOutputFile = value
                    wStream = New IO.FileStream(wOutputFile, IO.FileMode.Create)
                End If
            End Set
        End Property


        ''' <summary>
        ''' Called once per audio buffer, either by the DirectShow grabber or by
        ''' wmf_reader_BufferReady with the time in seconds. It copies the buffer, drops extra
        ''' channels, converts integer samples wider than 16 bits to float, and appends the result
        ''' to the file.
        ''' </summary>
        Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer Implements ISampleGrabberCB.BufferCB
            ' With no output file open, buffers are dropped and 0 is returned.
            If wStream Is Nothing Then Exit Function

            Dim Tmp As Double
            Dim ByteCount As Integer

            CurPos = SampleTime

            Dim TmpDur As Double
            TmpDur = BufferLen / Format.nAvgBytesPerSec

            ' The header is delayed until the first buffer so that Format, including any stereo
            ' relabelling, is final.
            If HeaderWriten = False Then
                WriteHeader()
                HeaderWriten = True
            End If

            ' Grows only when the buffer does not fit, with 1000 bytes of slack so slightly larger
            ' buffers don't each cause another allocation.
            If BufferLen > ByteArray.GetUpperBound(0) Then ReDim ByteArray(BufferLen + 1000)
            Marshal.Copy(pBuffer, ByteArray, 0, BufferLen)

            ' A multichannel source still delivers all its channels, so only the first two of
            ' each frame are kept, as the header says.
            If SourceChannels > Format.nChannels Then
                ' For 6-channel 16-bit audio relabelled as stereo, SampleBytes is 4 \ 2 = 2 and
                ' each source frame is 2 × 6 = 12 bytes. The first 4 bytes of frame F go to offset
                ' F × 4. The copy can be done in place because the destination never passes the
                ' source position.
                Dim SampleBytes As Integer = Format.nBlockAlign \ Format.nChannels
                Dim Frames As Integer = BufferLen \ (SampleBytes * SourceChannels)
                For F As Integer = 0 To Frames - 1
                    Buffer.BlockCopy(ByteArray, F * SampleBytes * SourceChannels, ByteArray, F * Format.nBlockAlign, Format.nBlockAlign)
                Next
                ' A partial frame at the end of the buffer is dropped, so the byte count stays a
                ' whole number of stereo frames.
                BufferLen = Frames * Format.nBlockAlign
            End If

            ' Samples wider than 16 bits always leave as 32-bit float, to match the header: float
            ' input passes through and integer input is scaled.
            If Format.wBitsPerSample > 16 Then
                If Format.wFormatTag = WAVE_FORMAT_IEEE_FLOAT Then
                    'Just write the data
                    wStream.Write(ByteArray, 0, BufferLen)
                    TotalBytesWritten = TotalBytesWritten + BufferLen
                Else
                    'Convert to float
                    Dim NI As Integer
                    ' NI counts samples, not frames; 1200 bytes of 24-bit audio give 400 samples,
                    ' which become 1600 float bytes.
                    NI = BufferLen / (Format.wBitsPerSample \ 8)
                    ' The three arrays grow together because each is indexed by the same sample
                    ' count; ByteArray2 needs 4 bytes per float.
                    If NI > FloatArray.GetUpperBound(0) Then
                        ReDim FloatArray(NI + 100)
                        ReDim IntArray(NI + 100)
                        ReDim ByteArray2(NI * 4 + 100)
                    End If
                    Dim i As Integer
                    Dim I2 As Integer
                    If Format.wBitsPerSample = 24 Then
                        For I2 = 0 To NI - 1
                            Dim Ai As Integer
                            ' Builds an unsigned value from three little-endian bytes, low byte
                            ' first.
                            Ai = ByteArray(ByteCount) + ByteArray(ByteCount + 1) * 256 + ByteArray(ByteCount + 2) * 65536

                            ' Sign extension: a value with bit 23 set is negative, so 2^24 is
                            ' subtracted. Bytes 00 00 80 give 8388608, which becomes -8388608 and
                            ' then -1.0.
                            If Ai > 8388607 Then
                                Ai = -16777216 + Ai
                            End If
                            ' Dividing by 2^23 maps the 24-bit range onto -1.0 up to just under
                            ' 1.0.
                            FloatArray(I2) = Ai / 8388608
                            ByteCount = ByteCount + 3
                        Next
                        Buffer.BlockCopy(FloatArray, 0, ByteArray2, 0, NI * 4)
                        wStream.Write(ByteArray2, 0, NI * 4)
                        TotalBytesWritten = TotalBytesWritten + (NI * 4)
                    ElseIf Format.wBitsPerSample = 32 Then
                        ' BlockCopy reinterprets the raw bytes as Int32 samples; dividing by 2^31
                        ' gives the same -1.0 to 1.0 range.
                        Buffer.BlockCopy(ByteArray, 0, IntArray, 0, BufferLen)
                        For i = 0 To NI - 1
                            FloatArray(i) = IntArray(i) / 2147483648
                        Next
                        Buffer.BlockCopy(FloatArray, 0, ByteArray2, 0, NI * 4)
                        wStream.Write(ByteArray2, 0, NI * 4)
                        TotalBytesWritten = TotalBytesWritten + (NI * 4)
                    Else
                        ' Only 24 and 32-bit integer input can be converted; any other width above
                        ' 16 bits raises here.
                        Throw New Exception("Sample format not supported")
                    End If
                End If
            Else
                'Just write the data
                wStream.Write(ByteArray, 0, BufferLen)
                TotalBytesWritten = TotalBytesWritten + BufferLen
            End If
        End Function
        ''' <summary>
        ''' Builds the 44-byte WAV header in unmanaged memory: the 20-byte RIFF part, the 16-byte
        ''' fmt body at offset 20, the data tag at offset 36 and a zero data size at offset 40. Both
        ''' sizes are left for CloseFile to fill in.
        ''' </summary>
        Private Sub WriteHeader()
            'Write the header
            Dim Header As WAVRIFF_FileHeader
            Dim WavFormatHeader As WavFile_Header
            With Header
                .lRiff = &H46464952 'RIFF TAG
                ' The RIFF size is unknown until the stream ends; CloseFile overwrites it.
                .lFileSize = 0
                .lWave = &H45564157 'WAVE tag
                .lFormat = &H20746D66 'FMT
                .lFormatLength = Len(WavFormatHeader)
            End With

            With WavFormatHeader
                .nChannels = Format.nChannels
                ' Sources above 16 bits are stored as 32-bit float, matching the conversion in
                ' BufferCB; all others are declared as PCM of the source's own width, as BufferCB
                ' writes them unchanged.
                If Format.wBitsPerSample > 16 Then
                    .wBitsPerSample = 32
                    .wCompFormatTag = WAVE_FORMAT_IEEE_FLOAT
                Else
                    .wBitsPerSample = Format.wBitsPerSample
                    .wCompFormatTag = WAVE_FORMAT_PCM
                End If
                ' The block is bytes per sample times channels: 4 for 16-bit stereo, 8 for float
                ' stereo.
                .nBlockAlign = .wBitsPerSample / 8 * .nChannels
                .nSamplesPerSec = Format.nSamplesPerSec
                ' For example, 48000 Hz × 8 gives 384000 bytes per second for float stereo.
                .nAvgBytesPerSec = .nSamplesPerSec * .nBlockAlign
            End With

            'Copy the structures to a buffer
            Dim p As IntPtr = Marshal.AllocHGlobal(100)
            Dim Pos As Integer
            Pos = Len(Header)
            Marshal.StructureToPtr(Header, p, True)
            Marshal.StructureToPtr(WavFormatHeader, New IntPtr(p.ToInt64 + Pos), True)
            Pos = Len(Header) + Len(WavFormatHeader)
            Marshal.WriteInt32(p, Pos, &H61746164) 'DATA tag


            ' Only 40 bytes are copied into buf, so bytes 40 to 43 stay zero; writing Pos + 8 = 44
            ' bytes emits them as the placeholder data size.
            Dim buf() As Byte = New Byte(100) {}
            Marshal.Copy(p, buf, 0, Pos + 4)
            wStream.Write(buf, 0, Pos + 8)

            ' After the 44-byte write the position is 44, so the size field sits at 40.
            wStream_DataSizeOffset = wStream.Position - 4
            Marshal.FreeHGlobal(p)
        End Sub

        ''' <summary>
        ''' The grabbers are registered with callback type 1, which selects BufferCB, so no data
        ''' arrives through this method.
        ''' </summary>
        Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB
            Exit Function
        End Function

        ''' <summary>
        ''' Fills in both sizes before closing. For 1,000,000 data bytes the file is 1,000,044 bytes
        ''' long, so offset 40 gets 1,000,000 and offset 4 gets 1,000,036, which is the length minus
        ''' the 8-byte RIFF tag and size.
        ''' </summary>
        Private Sub CloseFile()
            If wStream Is Nothing Then Exit Sub
            wStream.Position = wStream_DataSizeOffset
            IntArray(0) = TotalBytesWritten
            Buffer.BlockCopy(IntArray, 0, ByteArray, 0, 4)
            wStream.Write(ByteArray, 0, 4)

            wStream.Position = 4
            Dim FileSize As Integer
            FileSize = wStream.Length - 8
            IntArray(0) = FileSize
            Buffer.BlockCopy(IntArray, 0, ByteArray, 0, 4)
            wStream.Write(ByteArray, 0, 4)


            wStream.Close()
            wStream = Nothing
        End Sub
        ''' <summary>
        ''' True for tags 1 to 3 or &amp;HFFFE, with at most two channels; any other tag or more
        ''' channels gives False, as does a missing Format.
        ''' </summary>
        Public Function FormatSupported() As Boolean
            If Format Is Nothing Then Return False
            ' VideoExtractAudio calls this twice, before and after relabelling a multichannel
            ' format as stereo.
            If (Format.wFormatTag >= 1 And Format.wFormatTag <= 3) OrElse Format.wFormatTag = &HFFFES Then
                If Format.nChannels <= 2 Then
                    Return True
                End If
            End If
            Return False
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The file is closed only on an explicit Dispose. Because disposedValue is set
            ' afterwards, any further Dispose call does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    'Close file
                    CloseFile()
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Receives decoded video frames. It keeps a copy of a recent frame in Buffer for the preview,
    ''' and saves a scaled JPEG each time the sample time enters a new FrameIntervalSecs interval.
    ''' Lock serializes BufferCB against GetImage, which the paint handler calls.
    ''' </summary>
    Private Class VideoCallbackClass
        Implements ISampleGrabberCB
        ''' <summary>
        ''' Shared by every instance; frmVideoExtract_Shown overwrites it from the parameters before
        ''' any extraction starts.
        ''' </summary>
        Public Shared FrameIntervalSecs As Double = 2
        Public Width As Integer
        Public Height As Integer
        ''' <summary>
        ''' False means the rows arrive bottom-up, so each bitmap is flipped vertically before use.
        ''' </summary>
        Public Flip As Boolean = False
        ''' <summary>
        ''' Starts with one element; the first BufferCB resizes it to the frame size.
        ''' </summary>
        Public Buffer() As Byte = New Byte(0) {}
        Public SavePath As String
        Public Duration As Double
        Public CurPos As Double
        ''' <summary>
        ''' Starts far below any interval index, so the first frame, index 0 at time 0, is always
        ''' saved.
        ''' </summary>
        Private PrevShot As Double = -1000
        ''' <summary>
        ''' Starts far in the past, so the first frame is always copied for the preview.
        ''' </summary>
        Private PrevSampleTime As Double = -1000

        Public BitmapFormat As System.Drawing.Imaging.PixelFormat = System.Drawing.Imaging.PixelFormat.Format24bppRgb
        ''' <summary>
        ''' Zero means the stride is derived from the buffer length and Height.
        ''' </summary>
        Public BitmapStride As Integer
        Public FilePrefix As String 'Snap file name prefix (*.jpeg)
        ''' <summary>
        ''' Snapshots are always this size; the frame is fitted inside and the rest is filled with
        ''' black.
        ''' </summary>
        Public OutputWidth As Integer = 120
        Public OutputHeight As Integer = 80

        ''' <summary>
        ''' Index of the most recent snapshot, -1 before any; the start handlers report it as
        ''' TotalSnaps.
        ''' </summary>
        Public LastShot As Integer = -1
        Public Lock As New Object
        ''' <summary>
        ''' Set after the first BufferCB so that GetImage returns Nothing until a frame has been
        ''' copied.
        ''' </summary>
        Private ValidData As Boolean

        Public Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer Implements ISampleGrabberCB.BufferCB
            SyncLock (Lock)
                Dim Retake As Boolean
                Retake = False

                ' Keeps the upper bound equal to BufferLen; without a BitmapStride the stride used
                ' below is therefore BufferLen \ Height. For 320x240 RGB24, 230400 \ 240 gives 960.
                If Buffer.GetUpperBound(0) <> BufferLen Then
                    ReDim Buffer(BufferLen)
                End If

                CurPos = SampleTime

                ' Throttles the preview copy to samples more than 0.25 s after the last copy; at
                ' 30 fps roughly one frame in eight is copied.
                If SampleTime - PrevSampleTime > 0.25 Then
                    Marshal.Copy(pBuffer, Buffer, 0, BufferLen)
                    PrevSampleTime = SampleTime
                    Retake = True
                End If

                If SavePath <> "" Then
                    Dim Tmp As Double
                    ' Interval index: at 7.3 s with a 2 s interval, Int(3.65) gives 3. A snapshot
                    ' is saved on the first frame whose index exceeds the last one, so files are
                    ' numbered by index, and an index with no frame is skipped.
                    Tmp = Int(SampleTime / FrameIntervalSecs)
                    If Tmp > PrevShot Then
                        PrevShot = Tmp
                        ' A copy made just above for the preview is the same frame, so it is not
                        ' copied again.
                        If Retake = False Then
                            Marshal.Copy(pBuffer, Buffer, 0, BufferLen)
                        End If
                        Dim handle As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
                        Dim Stride As Integer
                        Stride = BitmapStride
                        If Stride = 0 Then
                            Stride = Buffer.GetUpperBound(0) \ Height
                        End If

                        ' The bitmap wraps the pinned Buffer directly, without its own pixel copy.
                        Dim bmp As New Bitmap(Width, Height, Stride, BitmapFormat, handle.AddrOfPinnedObject())
                        If Flip = False Then
                            bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                        End If
                        ' The bitmap reads Buffer itself, so the buffer stays pinned until the
                        ' snapshot is saved.
                        SaveSnap(bmp, Tmp)
                        handle.Free()
                    End If
                End If
                ValidData = True
            End SyncLock
            Return 0
        End Function

        ''' <summary>
        ''' Fits the frame inside OutputWidth × OutputHeight with its aspect kept, centres it on
        ''' black and saves it as a JPEG. For 1920x1080 into 120x80: SH = 120 / 1920 × 1080 = 67.5,
        ''' which rounds to 68, and YOffset = 40 - 34 = 6. For 640x480: SH = 90 exceeds 80, so SH =
        ''' 80, SW = 107 and XOFfset = 60 - 53.5 = 6.5, which rounds to 6.
        ''' </summary>
        Private Sub SaveSnap(ByVal bmp As Bitmap, ByVal Number As Integer)
            Dim SH As Integer
            Dim SW As Integer
            SW = OutputWidth
            SH = OutputWidth / Width * Height
            If SH > OutputHeight Then
                SH = OutputHeight
                SW = OutputHeight / Height * Width
            End If

            'Calculate offsets
            Dim XOFfset As Integer
            XOFfset = OutputWidth / 2 - SW / 2
            Dim YOffset As Integer
            YOffset = OutputHeight / 2 - SH / 2

            Dim bmp2 As New Bitmap(OutputWidth, OutputHeight)
            Dim gh As Graphics
            gh = Graphics.FromImage(bmp2)
            With gh
                .FillRectangle(Brushes.Black, 0, 0, OutputWidth, OutputHeight)
                .InterpolationMode = Drawing2D.InterpolationMode.High
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .DrawImage(bmp, New RectangleF(XOFfset, YOffset, SW, SH))
            End With
            gh.Dispose()
            ' File name is the folder, the prefix and the snapshot number, for example prefix snap
            ' and number 3 give snap3.jpg.
            ' Saved through a FileStream, whose path the runtime maps on every system.
            Using wFile As New IO.FileStream(SavePath & "\" & FilePrefix & Number & ".jpg", IO.FileMode.Create)
                bmp2.Save(wFile, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
            ' Records the index, not a count; snapshots 0 to 3 leave LastShot at 3.
            LastShot = Number
        End Sub

        Public Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer Implements ISampleGrabberCB.SampleCB
            Return 0
        End Function

        ''' <summary>
        ''' Returns a copy of the latest preview frame that the caller owns, flipped when Flip is
        ''' False, or Nothing before the first frame. The lock keeps BufferCB from resizing or
        ''' overwriting Buffer during the copy.
        ''' </summary>
        Public Function GetImage() As Bitmap
            SyncLock (Lock)
                If ValidData = True Then
                    Dim handle As GCHandle = GCHandle.Alloc(Buffer, GCHandleType.Pinned)
                    ' The frame is copied out of Buffer, which BufferCB goes on overwriting once
                    ' the lock is released.
                    Dim Frame As New Bitmap(Width, Height, If(BitmapStride = 0, Buffer.GetUpperBound(0) \ Height, BitmapStride), BitmapFormat, handle.AddrOfPinnedObject())
                    ' New Bitmap(Frame) copies the pixels into memory of its own, which is why the
                    ' pin can be released before returning.
                    Dim bmp As New Bitmap(Frame)
                    Frame.Dispose()
                    If Flip = False Then
                        bmp.RotateFlip(RotateFlipType.RotateNoneFlipY)
                    End If
                    handle.Free()
                    Return bmp
                End If
            End SyncLock
            Return Nothing
        End Function

    End Class
    ''' <summary>
    ''' Fills the three path boxes from the extract options, optionally locks them, and keeps Pars
    ''' for the Shown and start handlers. DoEvents lets the form repaint with the new values.
    ''' </summary>
    Public Sub LoadParameters(ByVal Pars As vtParameters)
        With Pars.ExtractOptions
            txtSourceVideo.Text = .SourceVideo
            txtSnapshotsFolder.Text = .SnapshotsFolder
            txtAudioFile.Text = .OutputAudioFile

            If .ReadOnlyTextBoxes = True Then
                txtAudioFile.ReadOnly = True
                txtSnapshotsFolder.ReadOnly = True
                txtSourceVideo.ReadOnly = True
            End If
            vtPars = Pars
        End With
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' The callbacks of the current or last run. The extraction methods set them; the timer, paint
    ''' handler and start handlers read them.
    ''' </summary>
    Private wVideoCallback As VideoCallbackClass
    Private wAudioCallback As AudioCallbackClass
    Private Const S_OK = 0

#Region "Wmf"
    ''' <summary>
    ''' Reads the whole file through the Media Foundation source reader, feeding audio to a WAV
    ''' writer and video frames to the snapshot callback through BufferReady. Returns S_OK when
    ''' ReadLoop succeeds, the reader's hr when it fails, or -1 when the file can't be loaded.
    ''' AudioFound becomes True only when an audio writer was set up.
    ''' </summary>
    Public Function WMFExtractData(ByVal VideoFile As String,
                                ByVal SnapsOutputDir As String,
                                ByVal SnapsFrameIntervalSecs As Double,
                                ByVal OutAudioFilePath As String, ByRef AudioFound As Boolean) As Integer

        Dim r As Integer = -1
        Dim AudioFormat As WaveFormatEx

        If OutAudioFilePath <> "" Then
            AudioFormat = New WaveFormatEx
            With AudioFormat
                ' Audio in this path is always described as 16-bit stereo PCM: a block of 2 bytes
                ' × 2 channels = 4.
                .wFormatTag = 1
                .wBitsPerSample = 16
                .nChannels = 2
                .nBlockAlign = 4
            End With
        End If

        wmf_reader = New clsSourceReader
        If wmf_reader.LoadFile(VideoFile) = True Then
            ' The bars count tenths of a millisecond, matching the ms × 10 values in
            ' wmf_reader_BufferReady; a 60 s file gives a maximum of 600000.
            ProgressBarVideo.Maximum = wmf_reader.DurarionMS * 10
            ProgressBarAudio.Maximum = wmf_reader.DurarionMS * 10
            ' Resets the throttle so the first sample of this file updates the UI at once.
            wmf_reader_BufferReady_PrevTimeMS = 0

            Dim AudioValid As Boolean = False
            If OutAudioFilePath <> "" Then
                AudioFormat.nSamplesPerSec = wmf_reader.Audio_SampleRate
                ' Four bytes per frame, so 44100 Hz gives 176400 bytes per second.
                AudioFormat.nAvgBytesPerSec = wmf_reader.Audio_SampleRate * 4
                ' A sample rate of -1 from the reader is treated as no audio, and no WAV file is
                ' created.
                If AudioFormat.nSamplesPerSec <> -1 Then
                    AudioValid = True
                End If
            End If
            If AudioValid = True Then
                wAudioCallback = New AudioCallbackClass
                wAudioCallback.Format = AudioFormat
                wAudioCallback.OutputFile = OutAudioFilePath
                AudioFound = True
            End If

            wVideoCallback = New VideoCallbackClass
            wVideoCallback.SavePath = SnapsOutputDir
            If vtPars IsNot Nothing Then wVideoCallback.FilePrefix = vtPars.ExtractOptions.SnapFilesPrefix
            wVideoCallback.Width = wmf_reader.Video_Width
            wVideoCallback.Height = wmf_reader.Video_Height
            ' The reader's stride sign gives the row order: positive marks top-down rows that need
            ' no flip; otherwise the frame is flipped for display and saving.
            wVideoCallback.BitmapStride = Math.Abs(wmf_reader.Video_Stride)
            wVideoCallback.BitmapFormat = Imaging.PixelFormat.Format32bppRgb
            If wmf_reader.Video_Stride > 0 Then
                wVideoCallback.Flip = True
            Else
                wVideoCallback.Flip = False
            End If

            ' ReadLoop delivers the samples through BufferReady before it returns, and its result
            ' chooses between S_OK and the reader's own hr.
            If wmf_reader.ReadLoop = True Then
                Return S_OK
            Else
                r = wmf_reader.hr
            End If
        End If
        wmf_reader.Dispose()
        Return r
    End Function

    ''' <summary>
    ''' Timestamps arrive in 100 ns units. The UI is refreshed only when more than 750 ms of media
    ''' time has passed since the last refresh. DoEvents and a 1 ms sleep let the form handle input
    ''' and paint while reading continues.
    ''' </summary>
    Private Sub wmf_reader_BufferReady(sampleMajorType As clsSourceReader.MajorType, timeStamp As Long, wMediaSample As MediaFoundation.IMFSample) Handles wmf_reader.BufferReady
        Dim ms As Double
        ms = timeStamp / 10000
        If ms - wmf_reader_BufferReady_PrevTimeMS > 750 Then
            wmf_reader_BufferReady_PrevTimeMS = ms
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)

            ' Progress is ms × 10, in the same tenths of a millisecond as the bar's maximum.
            ProgressBarVideo.Value = Util.FixBound(ms * 10, 0, ProgressBarVideo.Maximum)
            ProgressBarAudio.Value = ProgressBarVideo.Value

            ' The repaint pulls the latest frame through GetImage.
            Panel1.Invalidate()
        End If

        If sampleMajorType = clsSourceReader.MajorType.Audio Then
            Dim oMediaBuffer As MediaFoundation.IMFMediaBuffer
            ' A contiguous buffer gives a single pointer and length. The callback copies the data
            ' out before Unlock, so the pointer is not used after the buffer is released.
            Dim hr As Integer = wMediaSample.ConvertToContiguousBuffer(oMediaBuffer)
            If hr = 0 Then
                Dim pSampleBuffer As IntPtr
                Dim Max As Integer
                oMediaBuffer.Lock(pSampleBuffer, Nothing, Max)
                ' Dividing 100 ns units by 10^7 gives seconds: 25,000,000 becomes 2.5 s.
                wAudioCallback.BufferCB(timeStamp / (10000 * 1000), pSampleBuffer, Max)
                oMediaBuffer.Unlock()
                ReleaseCom(oMediaBuffer)
            End If
        ElseIf sampleMajorType = clsSourceReader.MajorType.Video Then
            Dim oMediaBuffer As MediaFoundation.IMFMediaBuffer
            Dim hr As Integer = wMediaSample.ConvertToContiguousBuffer(oMediaBuffer)
            If hr = 0 Then
                Dim pSampleBuffer As IntPtr
                Dim Max As Integer
                oMediaBuffer.Lock(pSampleBuffer, Nothing, Max)
                wVideoCallback.BufferCB(timeStamp / (10000 * 1000), pSampleBuffer, Max)
                oMediaBuffer.Unlock()
                ReleaseCom(oMediaBuffer)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds the graph source → RGB24 sample grabber → null renderer, runs it without a clock, and
    ''' polls for the completion event while showing progress. Frames reach wVideoCallback.BufferCB.
    ''' Returns S_OK, or the most recent hr if anything throws. The duration is stored on the
    ''' callback for progress and for the audio run that follows.
    ''' </summary>
    Public Function VideoExtractFrames(ByVal wFile As String, ByVal OutputDir As String, ByVal FrameIntervalSecs As Double) As Integer
        Dim filt As FilterGraph
        Dim hr As Integer
        Dim pGraph As IGraphBuilder
        Dim pControl As IMediaControl
        Dim evt As IMediaEvent
        Dim ImedaFilter As IMediaFilter
        Dim pPosition As IMediaSeeking
        Dim Result As Integer
        Try
            filt = New FilterGraph
            pGraph = CType(filt, IFilterGraph2)
            ImedaFilter = filt
            pControl = filt
            evt = filt

            'Source filter
            Dim pSource As IBaseFilter
            hr = pGraph.AddSourceFilter(wFile, "Source video", pSource)
            DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(pSource, "-- Source Pins")
            Dim SourceFilterPin As String = ""
            DSUtil.GetVideoPin(pSource, SourceFilterPin)

            'Video sample grabber
            Dim VideoGrabber As New DirectShowLib.SampleGrabber
            Dim VideoGrabberFilter As IBaseFilter = VideoGrabber
            Dim VideoGrabberInterface As ISampleGrabber = VideoGrabber
            hr = pGraph.AddFilter(VideoGrabberInterface, "SampleGrabber")
            If hr <> 0 Then DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(VideoGrabberFilter, "-- Grabber Pins")

            Dim VideoMediaType As New AMMediaType
            With VideoMediaType
                .majorType = MediaType.Video
                .subType = MediaSubType.RGB24
            End With

            VideoGrabberInterface.SetMediaType(VideoMediaType)
            VideoGrabberInterface.SetBufferSamples(False) 'True does not result an ISampleGrabberCB.BufferCB
            wVideoCallback = New VideoCallbackClass
            wVideoCallback.SavePath = OutputDir
            ' Callback type 1 makes the grabber call BufferCB with a pointer to each sample's
            ' data.
            VideoGrabberInterface.SetCallback(wVideoCallback, 1)
            If vtPars IsNot Nothing Then wVideoCallback.FilePrefix = vtPars.ExtractOptions.SnapFilesPrefix

            'NullRenderer
            Dim NullRenderer As New NullRenderer
            hr = pGraph.AddFilter(NullRenderer, "Null Renderer Video")
            DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(NullRenderer, "-- Null renderer Pins")

            'Connect filters
            hr = DSUtil.ConnectFilters(pGraph, pSource, SourceFilterPin, VideoGrabberFilter, "Input")
            hr = DSUtil.ConnectFilters(pGraph, VideoGrabberFilter, "Output", NullRenderer, "In")

            ' With no reference clock the graph is not paced to real time, so samples flow as fast
            ' as the filters can handle them.
            ImedaFilter.SetSyncSource(Nothing)

            pPosition = filt

            Dim Caps As Integer
            hr = pPosition.GetCapabilities(Caps)
            DsError.ThrowExceptionForHR(hr)

            'Get duration
            Dim CurPos As Long
            If (Caps And AMSeekingSeekingCapabilities.CanGetDuration) <> 0 Then
                hr = pPosition.GetDuration(CurPos)
                DsError.ThrowExceptionForHR(hr)
                ' Seeking durations are in 100 ns units, so dividing by 10^7 gives seconds.
                wVideoCallback.Duration = CurPos / 10000000
            Else
                ' hr is set to a fixed failure code before throwing, so the Catch returns that
                ' code rather than the last successful hr.
                hr = &H80040270
                Throw New Exception("Can't get duration of file")
            End If

            'Debug info
            DSUtil.DisplayGraphFilters(pGraph, "-- Filters")

            'Get image
            hr = VideoGrabberInterface.GetConnectedMediaType(VideoMediaType)
            DsError.ThrowExceptionForHR(hr)

            Dim VideoInfoHeader As New VideoInfoHeader
            Marshal.PtrToStructure(VideoMediaType.formatPtr, VideoInfoHeader)

            wVideoCallback.Width = VideoInfoHeader.BmiHeader.Width
            ' A negative bitmap height marks top-down rows, which need no flip.
            wVideoCallback.Height = Math.Abs(VideoInfoHeader.BmiHeader.Height)
            If VideoInfoHeader.BmiHeader.Height < 0 Then wVideoCallback.Flip = True

            hr = pControl.Run()
            DsError.ThrowExceptionForHR(hr)

            Dim StartTime As Integer
            StartTime = Environment.TickCount

            Dim prog As Integer
            tmrUpdatePreview.Enabled = True
            Do
                Dim EvCode As EventCode
                Dim Param1 As System.IntPtr
                Dim Param2 As System.IntPtr
                ' A timeout of 0 polls without waiting; any hr other than S_OK means no event was
                ' pending. Each event that was received has its parameters freed.
                hr = evt.GetEvent(EvCode, Param1, Param2, 0)
                If hr = S_OK Then
                    If EvCode = EventCode.Complete Then
                        ProgressBarVideo.Value = 100
                        evt.FreeEventParams(EvCode, Param1, Param2)
                        Exit Do
                    Else
                        evt.FreeEventParams(EvCode, Param1, Param2)
                    End If
                End If
                ' Percentage from the callback's last sample time: 30 s into 120 s gives 25, and
                ' the value is capped at 100.
                prog = wVideoCallback.CurPos / wVideoCallback.Duration * 100
                If prog > 100 Then
                    prog = 100
                End If
                ProgressBarVideo.Value = prog
                ' DoEvents and a 10 ms sleep keep the form responsive and let tmrUpdatePreview
                ' fire to refresh the preview.
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            tmrUpdatePreview.Enabled = False

            Result = S_OK
        Catch ex As Exception
            Result = hr
        End Try
        ' Runs on success and on failure, stopping the graph and releasing it.
        pControl.Stop()
        ReleaseCom(filt)
        Return Result
    End Function
    ''' <summary>
    ''' Same graph pattern as VideoExtractFrames, but with a PCM audio grabber writing to
    ''' OutputFile. After connection the negotiated format is read, and a multichannel format is
    ''' relabelled as stereo or the run is refused. An AudioDuration of 0 means the duration is
    ''' queried from the graph. Returns S_OK or the most recent hr.
    ''' </summary>
    Public Function VideoExtractAudio(ByVal wFile As String, ByVal OutputFile As String, ByVal AudioDuration As Double) As Integer
        Dim filt As FilterGraph
        Dim hr As Integer
        Dim pGraph As IGraphBuilder
        Dim pControl As IMediaControl
        Dim evt As IMediaEvent
        Dim ImedaFilter As IMediaFilter
        Dim pPosition As IMediaSeeking
        Dim Result As Integer
        Try
            filt = New FilterGraph
            pGraph = CType(filt, IFilterGraph2)
            ImedaFilter = filt
            pControl = filt
            evt = filt

            'Source filter
            Dim pSource As IBaseFilter
            hr = pGraph.AddSourceFilter(wFile, "Source video", pSource)
            DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(pSource, "-- Source Pins")
            Dim SourceFilterPin As String = ""
            DSUtil.GetAudioPin(pSource, SourceFilterPin)

            'Audio sample grabber
            Dim AudioGrabber As New DirectShowLib.SampleGrabber
            Dim AudioGrabberFilter As IBaseFilter = AudioGrabber
            Dim AudioGrabberInterface As ISampleGrabber = AudioGrabber
            pGraph.AddFilter(AudioGrabberInterface, "SampleGrabber")
            DSUtil.DisplayPins(AudioGrabberFilter, "-- Grabber Pins")

            Dim AudioMediaType As New AMMediaType
            With AudioMediaType
                .majorType = MediaType.Audio
                .subType = MediaSubType.PCM
            End With

            AudioGrabberInterface.SetMediaType(AudioMediaType)
            AudioGrabberInterface.SetBufferSamples(False)
            wAudioCallback = New AudioCallbackClass
            ' The output file is created here, before the graph connects.
            wAudioCallback.OutputFile = OutputFile

            AudioGrabberInterface.SetCallback(wAudioCallback, 1)

            'NullRenderer
            Dim NullRenderer As New NullRenderer
            hr = pGraph.AddFilter(NullRenderer, "Null Renderer Audio")
            DsError.ThrowExceptionForHR(hr)
            DSUtil.DisplayPins(NullRenderer, "-- Null renderer Pins")

            'Connect filters
            hr = DSUtil.ConnectFilters(pGraph, pSource, SourceFilterPin, AudioGrabberFilter, "Input")
            DsError.ThrowExceptionForHR(hr)

            hr = DSUtil.ConnectFilters(pGraph, AudioGrabberFilter, "Output", NullRenderer, "In")
            DsError.ThrowExceptionForHR(hr)

            ImedaFilter.SetSyncSource(Nothing)

            'Debug info
            DSUtil.DisplayGraphFilters(pGraph, "-- Filters")

            'Get AudioFormat of audio
            hr = AudioGrabberInterface.GetConnectedMediaType(AudioMediaType)
            DsError.ThrowExceptionForHR(hr)

            Dim AudioFormat As New WaveFormatEx
            ' Format must be set before Run, since the first BufferCB writes the header from it.
            Marshal.PtrToStructure(AudioMediaType.formatPtr, AudioFormat)
            wAudioCallback.Format = AudioFormat

            If wAudioCallback.FormatSupported = False Then
                With wAudioCallback.Format
                    ' Relabels a multichannel format as stereo and scales the rates to match:
                    ' 6-channel 16-bit audio at 48 kHz goes from 576000 to 192000 bytes per second
                    ' and from a block of 12 to 4. BufferCB keeps the first two channels.
                    If .nChannels > 2 Then
                        Dim Tmp As Integer
                        Tmp = .nChannels
                        wAudioCallback.SourceChannels = Tmp
                        .nChannels = 2
                        .nAvgBytesPerSec = .nAvgBytesPerSec / Tmp * 2
                        .nBlockAlign = .nBlockAlign / Tmp * 2
                    End If
                End With
                ' Still unsupported after relabelling, for example a tag outside the accepted set,
                ' so the run stops with a fixed failure code.
                If wAudioCallback.FormatSupported = False Then
                    hr = &H8004022F
                    DsError.ThrowExceptionForHR(hr)
                End If
            End If

            ' Zero means no duration was supplied by the frame run, so it is read from the graph.
            If AudioDuration = 0 Then
                pPosition = filt

                Dim Caps As Integer
                hr = pPosition.GetCapabilities(Caps)
                DsError.ThrowExceptionForHR(hr)

                'Get duration
                Dim CurPos As Long
                If (Caps And AMSeekingSeekingCapabilities.CanGetDuration) <> 0 Then
                    hr = pPosition.GetDuration(CurPos)
                    DsError.ThrowExceptionForHR(hr)
                    AudioDuration = CurPos / 10000000
                Else
                    hr = &H80040270
                    Throw New Exception("Can't get duration of file")
                End If
            End If

            hr = pControl.Run()
            DsError.ThrowExceptionForHR(hr)

            Dim StartTime As Integer
            StartTime = Environment.TickCount

            Dim prog As Integer
            tmrUpdatePreview.Enabled = True
            Do
                Dim EvCode As EventCode
                Dim Param1 As System.IntPtr
                Dim Param2 As System.IntPtr
                hr = evt.GetEvent(EvCode, Param1, Param2, 0)
                If hr = S_OK Then
                    If EvCode = EventCode.Complete Then
                        ProgressBarAudio.Value = 100
                        evt.FreeEventParams(EvCode, Param1, Param2)
                        Exit Do
                    Else
                        evt.FreeEventParams(EvCode, Param1, Param2)
                    End If
                End If
                ' Progress uses the audio callback's own clock against the duration supplied or
                ' queried above.
                prog = wAudioCallback.CurPos / AudioDuration * 100
                If prog > 100 Then
                    prog = 100
                End If
                ProgressBarAudio.Value = prog
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            tmrUpdatePreview.Enabled = False
            ' Dispose fills in the two WAV size fields and closes the file.
            wAudioCallback.Dispose()
            Result = S_OK
        Catch ex As Exception
            Result = hr
        End Try
        pControl.Stop()
        ReleaseCom(filt)
        Return Result
    End Function
    ''' <summary>
    ''' Media Foundation version of the start button, called from btnStart_Click. It checks the
    ''' paths, runs WMFExtractData with a 1 s interval argument, finishes the WAV file, and reports
    ''' ExitCode 0 only when audio was found.
    ''' </summary>
    Private Sub btnStartWMF_Click(sender As Object, e As EventArgs)
        If IO.Directory.Exists(txtSnapshotsFolder.Text) = False Then
            MsgBox("Snapshots folder doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If
        If IO.File.Exists(txtSourceVideo.Text) = False Then
            MsgBox("Source video doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If
        btnStart.Enabled = False

        Dim ExitSuccess As Boolean = True
        Dim AudioExit As Boolean = False
        Dim AudioExitSuccess As Boolean
        SetTextBoxStatus(False)

        lblOk1.Visible = False
        lblOK2.Visible = False
        ProgressBarVideo.Value = 0
        ProgressBarAudio.Value = 0

        Dim ValidAudio As Boolean = False
        If vtPars Is Nothing OrElse vtPars.ExtractOptions.ExtractAudioOnly = False Then
            ValidAudio = True
        End If

        Dim AudioFound As Boolean = False
        Dim r As Integer
        r = WMFExtractData(txtSourceVideo.Text,
                           txtSnapshotsFolder.Text, 1,
                           txtAudioFile.Text, AudioFound)

        If r = S_OK Then
            ' Disposing writes the final WAV sizes; the field is then cleared so a later run
            ' starts fresh.
            If wAudioCallback IsNot Nothing Then wAudioCallback.Dispose()
            wAudioCallback = Nothing

            ExitSuccess = True
            AudioExit = True
            AudioExitSuccess = AudioFound
        Else
            Try
                ' Converting the code to an exception gives a readable message for the dialog.
                MediaFoundation.Misc.MFError.ThrowExceptionForHR(r)
            Catch ex As Exception
                MsgBox("Error loading video file." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "Critical")
            End Try
        End If

        If vtPars IsNot Nothing Then
            With vtPars.Result
                If AudioExitSuccess = True Then
                    .ExitCode = 0
                Else
                    .ExitCode = -2
                End If
                If vtPars.ExtractOptions.ExtractAudioOnly = False AndAlso wVideoCallback IsNot Nothing Then
                    .TotalSnaps = wVideoCallback.LastShot
                End If
            End With
        End If
        ' Clearing the callback stops the timer and paint handlers from drawing a preview.
        wVideoCallback = Nothing
        btnStart.Enabled = True
        SetTextBoxStatus(True)
    End Sub

    ''' <summary>
    ''' Uses Media Foundation when it is initialized. Otherwise it extracts frames (unless the
    ''' options ask for audio only) and then audio, passing the duration found by the frame run.
    ''' ExitCode is 0 only when the audio run succeeds.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        If mainModule.wmfObj.Initialized = True Then
            btnStartWMF_Click(sender, e)
            Exit Sub
        End If

        If IO.Directory.Exists(txtSnapshotsFolder.Text) = False Then
            MsgBox("Snapshots folder doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If
        If IO.File.Exists(txtSourceVideo.Text) = False Then
            MsgBox("Source video doesn't exist", MsgBoxStyle.Critical)
            Exit Sub
        End If
        btnStart.Enabled = False

        Dim ExitSuccess As Boolean = True
        Dim AudioExit As Boolean = False
        Dim AudioExitSuccess As Boolean
        SetTextBoxStatus(False)
        Dim r As Integer

        lblOk1.Visible = False
        lblOK2.Visible = False
        ProgressBarVideo.Value = 0
        ProgressBarAudio.Value = 0

        Dim ValidAudio As Boolean = False
        If vtPars Is Nothing OrElse vtPars.ExtractOptions.ExtractAudioOnly = False Then
            r = VideoExtractFrames(txtSourceVideo.Text, txtSnapshotsFolder.Text, 1)
            If r = S_OK Then
                lblOk1.Visible = True
                ValidAudio = True
            Else
                Try
                    DirectShowLib.DsError.ThrowExceptionForHR(r)
                Catch ex As Exception
                    ' Answering No sets ExitSuccess to False, which skips the audio run.
                    If MsgBox("Error extracting video." & vbCrLf & ex.Message & vbCrLf & "Try to extract audio ?", MsgBoxStyle.Question Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "Error") = MsgBoxResult.No Then
                        ExitSuccess = False
                    End If
                End Try
            End If
        End If

        If ExitSuccess = True Then
            Dim Dur As Double
            ' A duration of 0 tells VideoExtractAudio to query it itself; -1 marks a missing
            ' duration, so audio is not attempted.
            If vtPars IsNot Nothing AndAlso vtPars.ExtractOptions.ExtractAudioOnly = True Then
                Dur = 0
            Else
                If wVideoCallback IsNot Nothing AndAlso wVideoCallback.Duration > 0 Then
                    Dur = wVideoCallback.Duration
                Else
                    Dur = -1
                End If
            End If

            If Dur > -1 Then
                r = VideoExtractAudio(txtSourceVideo.Text, txtAudioFile.Text, Dur)
                AudioExit = True
                If r <> S_OK Then
                    Try
                        DirectShowLib.DsError.ThrowExceptionForHR(r)
                    Catch ex As Exception
                        MsgBox("Error extracting Audio." & vbCrLf & ex.Message & vbCrLf, MsgBoxStyle.Exclamation, "Error")
                    End Try
                Else
                    lblOK2.Visible = True
                    AudioExitSuccess = True
                End If
            Else
                MsgBox("Error getting audio length", MsgBoxStyle.Critical, "Error")
            End If
        End If

        ' Callers reading vtPars.Result get -2 unless audio succeeded, and TotalSnaps only when
        ' frames were requested.
        If vtPars IsNot Nothing Then
            With vtPars.Result
                If AudioExitSuccess = True Then
                    .ExitCode = 0
                Else
                    .ExitCode = -2
                End If
                If vtPars.ExtractOptions.ExtractAudioOnly = False AndAlso wVideoCallback IsNot Nothing Then
                    .TotalSnaps = wVideoCallback.LastShot
                End If
            End With
        End If
        btnStart.Enabled = True
        SetTextBoxStatus(True)
    End Sub
    ''' <summary>
    ''' Disables the path boxes while an extraction runs and enables them again afterwards.
    ''' </summary>
    Private Sub SetTextBoxStatus(ByVal NewStatus As Boolean)
        txtAudioFile.Enabled = NewStatus
        txtSnapshotsFolder.Enabled = NewStatus
        txtSourceVideo.Enabled = NewStatus
    End Sub

    ''' <summary>
    ''' Marks the title when the Media Foundation path will be used. Exceptions are caught, so a
    ''' failure to read wmfObj doesn't stop the form from loading.
    ''' </summary>
    Private Sub frmVideoExtract_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If mainModule.wmfObj.Initialized = True Then
                Me.Text &= " (wmf)"
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enabled only during the DirectShow polling loops; each tick just requests a repaint.
    ''' </summary>
    Private Sub tmrUpdatePreview_Tick(sender As Object, e As EventArgs) Handles tmrUpdatePreview.Tick
        If wVideoCallback Is Nothing Then Exit Sub
        Panel1.Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the latest frame scaled to the panel's width, or to its height when that would
    ''' overflow, anchored at the top left. For a 400x300 panel and 1920x1080 video, Hg = 400 / 1920
    ''' × 1080 = 225, so the frame is drawn at 400x225.
    ''' </summary>
    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
        If wVideoCallback Is Nothing Then Exit Sub
        PreviewBitmap = wVideoCallback.GetImage
        If PreviewBitmap IsNot Nothing Then
            Dim Wd As Integer
            Dim Hg As Integer
            Wd = Panel1.Width
            Hg = Panel1.Width / wVideoCallback.Width * wVideoCallback.Height
            If Hg > Panel1.Height Then
                Hg = Panel1.Height
                Wd = Panel1.Height / wVideoCallback.Height * wVideoCallback.Width
            End If

            With e.Graphics
                .InterpolationMode = Drawing2D.InterpolationMode.High
                .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                .DrawImage(PreviewBitmap, New RectangleF(0, 0, Wd, Hg))
            End With
        End If
    End Sub


    ''' <summary>
    ''' The shared interval is applied before any callback exists. btnStart_Click runs the whole
    ''' extraction before returning, so Close happens only after it finishes.
    ''' </summary>
    Private Sub frmVideoExtract_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If vtPars IsNot Nothing Then
            With vtPars.ExtractOptions
                VideoCallbackClass.FrameIntervalSecs = .FrameIntervalSecs
                If .StartWhenLoaded Then
                    btnStart_Click(Nothing, Nothing)
                    If .CloseWhenFinished Then
                        Me.Close()
                    End If
                End If
            End With
        End If
    End Sub

#Region "WMF"
    ''' <summary>
    ''' Media time in ms of the last UI refresh in wmf_reader_BufferReady; reset to 0 at the start
    ''' of each WMFExtractData run.
    ''' </summary>
    Private wmf_reader_BufferReady_PrevTimeMS As Double
#End Region

End Class
