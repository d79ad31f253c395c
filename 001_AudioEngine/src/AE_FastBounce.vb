' Renders the engine's output faster than real time into a 16-bit stereo PCM file, through a BASS
' push stream with an ACM file encoder attached. Init pins a buffer for each device, creates the
' push stream at SampleFreq and starts the encoder. Start then drives the engine's bufferSwitch in
' a loop. For each block it converts and interleaves the first two output devices into outArray,
' optionally inserts periodic silence, downsamples when SampleRate differs from SampleFreq, and
' feeds the block to the stream. Stop ends the encoder and Free unpins the buffers and releases
' the stream, so calls run Init, Start, Stop, Free.
Imports System.IO
Imports BriteRel.MDSP
Imports AudioEngine.Bass
Imports AudioEngine.AE
Imports System.Runtime.InteropServices

Public Class AE_FastBounce
    Public AudioEngine As AE

    Public FilePath$
    Public Format As FormatEnum = FormatEnum.Wave
    Public ErrorStr$

    Private waveformatHeader As bassEnc.WAVEFORMATEX
    Private bassenc_Handle%
    Private outStream%
    ''' <summary>
    ''' Two consecutive interleaved stereo source blocks for the resampler: the previous block in
    ''' the first half and the newest in the second, so interpolation can reach back across a block
    ''' boundary.
    ''' </summary>
    Private BufferCopy As Short()
    Private Resample As Boolean = True
    Public SampleFreq% = 44100
    ''' <summary>
    ''' Output-to-source rate ratio, set in Init; 1.0 means no resampling and values below 1 mean
    ''' downsampling.
    ''' </summary>
    Private ResampleFactor As Double = SampleRate
    ''' <summary>
    ''' Running count of output frames produced by ResampleBuffer; divided by ResampleFactor it
    ''' gives the global source position of the next output frame.
    ''' </summary>
    Private ResampleBufferIndex As Long
    ''' <summary>
    ''' Global source frame index at which the newest block in BufferCopy starts; it advances by one
    ''' block per ResampleBuffer call.
    ''' </summary>
    Private SrcBufferIndex As Long

    Public SilenceSamples As Boolean
    Public Const SilenceDistanceSecs% = 15
    Public Const SilenceLengthSecs As Double = 0.5
    ''' <summary>
    ''' Length of the render in engine sample positions; Start loops until PlaybackSamplePos reaches
    ''' it, and Init refuses zero.
    ''' </summary>
    Public TotalSamples As Long

    Function Init(SamplePosition%) As Boolean
        ' Resets progress and resampler positions so a repeated bounce starts again from source
        ' frame zero.
        prevPercentage = 0
        ResampleBufferIndex = 0
        SrcBufferIndex = 0
        ErrorStr = ""
        If TotalSamples = 0 Then
            ErrorStr = "TotalSamples is zero"
            Return False
        End If

        ' Only downsampling is allowed because ResampleBuffer writes its result back into
        ' outArray, which holds one source block, so output frames may not outnumber input frames;
        ' e.g. a 48000 engine rate bounced at 44100 gives a factor of 0.91875.
        If SampleRate < SampleFreq Then
            Throw New Exception("Bounce: Unsupported Sample Frequency")
        End If
        ResampleFactor = SampleFreq / SampleRate

        'outStream: Output stream
        If Not outStream = 0 Then
            Bass.BassModule.BASS_StreamFree(outStream)
        End If
        ' Decode-only push stream: nothing plays it, and data put into it is pulled out again in
        ' PutDataToStream, which feeds the attached encoder.
        outStream = Bass.BassModule.BASS_StreamCreate(SampleFreq, 2, BASS_STREAM_DECODE, STREAMPROC_PUSH, 0)
        If outStream = 0 Then
            ErrorStr = "StreamCreate: " & Bass.BassModule.BASS_ErrorGetCode()
            Return False
        End If

        Dim OutputNumber%

        ' Every device gets a pinned array whose two halves back ASIO_Buffer(0) and
        ' ASIO_Buffer(1); the handles stay allocated until Free.
        For fasii = 1 To 2 'fasii=1:input fasii=2:output
            Dim devs As List(Of DeviceID)
            If fasii = 1 Then
                devs = ASIOInputs
            Else
                devs = ASIOOutputs
            End If
            For Each dev In devs
                If Not dev.isInput Then
                    If dev.WDM_BufferArrayINT16 Is Nothing Then
                        ' VB bounds are inclusive, so this gives 2*ASIO_BufferSize+1 elements,
                        ' enough for both halves.
                        dev.WDM_BufferArrayINT16 = New Short(ASIO_BufferSize * 2) {}
                    End If
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayINT16, GCHandleType.Pinned)
                    'first half:
                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, 0)
                    'second half:
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayINT16, ASIO_BufferSize)
                Else
                    If dev.WDM_BufferArrayFLOAT Is Nothing Then
                        dev.WDM_BufferArrayFLOAT = New Single(ASIO_BufferSize * 2) {}
                    Else
                        Array.Clear(dev.WDM_BufferArrayFLOAT, 0, dev.WDM_BufferArrayFLOAT.Count)
                    End If
                    dev.WDM_GCHandle = GCHandle.Alloc(dev.WDM_BufferArrayFLOAT, GCHandleType.Pinned)
                    'first half:
                    dev.ASIO_Buffer(0) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, 0)
                    'second half:
                    dev.ASIO_Buffer(1) = Marshal.UnsafeAddrOfPinnedArrayElement(dev.WDM_BufferArrayFLOAT, ASIO_BufferSize)
                    dev.AsioInputOBJ.Init(ASIO_BufferSize)
                End If
            Next
        Next

        ' Only outputs with a positive ReferenceCounter are marked Initialized and counted;
        ' OutputNumber ends as that count minus one, so -1 means none are in use.
        For Each dev In ASIOOutputs
            If dev.AsioOutputOBJ.ReferenceCounter > 0 Then
                dev.Initialized = True
                OutputNumber += 1
            End If
        Next
        OutputNumber -= 1
        ' Holds one interleaved stereo block, with left at even and right at odd indices, and
        ' after resampling the shorter resampled block.
        ReDim outArray(ASIO_BufferSize * 2)
        'Init Encoder:
        If Not OutputNumber = -1 Then
            Return InitEncoder()
        Else
            ErrorStr = "No outputs"
            Return False
        End If
    End Function
    Private Function InitEncoder() As Boolean
        pvSetWaveFormat()
        ' An empty path fails without setting ErrorStr.
        If FilePath = "" Then
            Return False
        End If

        'create a file encoding stream on the encoder
        bassenc_Handle = bassEnc.BASS_Encode_StartACMFile(outStream, waveformatHeader, 0, FilePath)

        ' Only three BASS error codes get a message; any other code returns False with ErrorStr
        ' left empty.
        If bassenc_Handle = 0 Then
            Dim temp As Integer = Bass.BassModule.BASS_ErrorGetCode
            If temp = 5 Then
                ErrorStr = " [Invalid input handle]"
            ElseIf temp = 33 Then
                ErrorStr = " [Error creating file]"
            ElseIf temp = 37 Then
                ErrorStr = " [Invalid format]"
            End If
            Return False
        End If
        Return True
    End Function
    Private Sub pvSetWaveFormat()
        waveformatHeader.nSamplesPerSec = SampleFreq
        waveformatHeader.nChannels = 2
        waveformatHeader.wBitsPerSample = 16
        waveformatHeader.wCompFormatTag = WAVE_FORMAT_PCM
        ' For 16-bit stereo, nBlockAlign = 16/8*2 = 4 bytes per frame; at 44100 Hz,
        ' nAvgBytesPerSec = 176400.
        waveformatHeader.nBlockAlign = waveformatHeader.wBitsPerSample / 8 * waveformatHeader.nChannels
        waveformatHeader.nAvgBytesPerSec = waveformatHeader.nSamplesPerSec * waveformatHeader.nBlockAlign
        waveformatHeader.cbSize = 0
    End Sub

    Public Function Free() As Boolean
        For fasii = 1 To 2 'fasii=1:input fasii=2:output
            Dim devs As List(Of DeviceID)
            If fasii = 1 Then
                devs = ASIOInputs
            Else
                devs = ASIOOutputs
            End If
            For Each dev In devs
                ' Devices whose handle was never allocated are skipped.
                If dev.WDM_GCHandle.IsAllocated Then
                    dev.WDM_GCHandle.Free()
                End If
            Next
        Next
        Bass.BassModule.BASS_StreamFree(outStream)
        outStream = Nothing
        Return True
    End Function
    Public Function Start() As Boolean
        Me.AudioEngine.ASYNCMode = False
        ' Silence timing is counted in buffers: ms per buffer is
        ' ASIO_BufferSize/(SampleFreq/1000). With 512 frames at 44100 Hz that is about 11.61 ms,
        ' which rounds to 1292 buffers for 15 s and 43 for 0.5 s.
        Dim SilenceDistanceSamples% = SilenceDistanceSecs * 1000 / (ASIO_BufferSize / (SampleFreq / 1000))
        Dim Sildist2% = SilenceLengthSecs * 1000 / (ASIO_BufferSize / (SampleFreq / 1000))
        Dim SilenceCounter% = 0

        Do While Me.AudioEngine.PlaybackSamplePos < TotalSamples
            ' Progress is taken before this block is rendered; the loop ends only once
            ' PlaybackSamplePos reaches TotalSamples.
            Dim percentage% = Me.AudioEngine.PlaybackSamplePos / TotalSamples * 100
            ' Renders one engine block synchronously; InterleaveOutArray then reads half 0 of the
            ' output buffers.
            Me.AudioEngine.bufferSwitch(0, 1)
            InterleaveOutArray(0)

            If SilenceSamples Then
                ' Once the counter passes the distance, each buffer is zeroed until it passes it
                ' by Sildist2 more, and then the counter restarts. With the numbers above, counter
                ' values 1293 through 1336 are silenced, which is 44 buffers or about 0.51 s.
                If SilenceCounter > SilenceDistanceSamples Then
                    SilenceOutArray()
                    If SilenceCounter - Sildist2 > SilenceDistanceSamples Then
                        SilenceCounter = 0
                    End If
                End If
                SilenceCounter += 1
            End If
            PutDataToStream(False)

            ' Events and DoEvents run only when the whole percentage changes, roughly a hundred
            ' times per bounce rather than on every block.
            If Not percentage = prevPercentage Then
                RaiseEvent UpdateStatus(percentage)
                prevPercentage = percentage
                Application.DoEvents()
            End If
        Loop
        ' A final call flushes frames the resampler held back; without resampling it returns at
        ' once.
        PutDataToStream(True)
        Me.AudioEngine.ASYNCMode = True
        ' 1000 lies outside the 0 to 100 progress range and marks completion.
        RaiseEvent UpdateStatus(1000)
        Return True
    End Function
    Public Function [Stop]() As Boolean
        ' Ends the encoder on the stream; it belongs before Free, which releases that stream.
        bassEnc.BASS_Encode_Stop(bassenc_Handle)
        Return True
    End Function

    Private outArray As Short()
    Private Sub InterleaveOutArray(ByVal BufferIndex%)
        ' Last source index of the chosen half: BufferIndex 0 covers 0 to ASIO_BufferSize-1.
        Dim SrcCounter% = ASIO_BufferSize * (BufferIndex + 1) - 1
        ' In ASIO mode the INT16 buffer is first converted from the engine's float output, filling
        ' only indices 0 to ASIO_BufferSize-1; otherwise it is read as it stands.
        If DriverMode = DriverMode_Enum.ASIO Then
            Asio_FillWDMArray(0, ASIOOutputs(0))
        End If
        ' Output device 0 becomes the left channel and device 1 the right, so at least two outputs
        ' must exist.
        Dim buf As Short() = ASIOOutputs(0).WDM_BufferArrayINT16
        Dim asiocounter%
        asiocounter = 0
        For i% = ASIO_BufferSize * BufferIndex To SrcCounter
            outArray(asiocounter) = buf(i)
            asiocounter += 2
        Next

        If DriverMode = DriverMode_Enum.ASIO Then
            Asio_FillWDMArray(1, ASIOOutputs(1))
        End If
        buf = ASIOOutputs(1).WDM_BufferArrayINT16
        asiocounter = 1
        For i% = ASIO_BufferSize * BufferIndex To SrcCounter
            outArray(asiocounter) = buf(i)
            asiocounter += 2
        Next
    End Sub
    Private Sub Asio_FillWDMArray(ByVal ChannelN%, ByVal dev As DeviceID)
        Dim ASIO_BufferSize% = AE.ASIO_BufferSize
        Dim tempbuffer(ASIO_BufferSize - 1) As Single
        Dim temp%

        If (dev.WDM_BufferArrayINT16 Is Nothing) OrElse (dev.WDM_BufferArrayINT16.Count < ASIO_BufferSize) Then
            ReDim dev.WDM_BufferArrayINT16(ASIO_BufferSize)
        End If

        ' Channel N's block sits at offset ASIO_BufferSize*N in OutputChannels(0).Buffer.
        Array.Copy(Me.AudioEngine.OutputChannels(0).Buffer, ASIO_BufferSize * ChannelN, tempbuffer, 0, ASIO_BufferSize)
        For n% = 0 To ASIO_BufferSize - 1
            ' NaN becomes silence. Each value is scaled by 32767, rounded by the Integer
            ' assignment and clamped to the Int16 range; e.g. 1.2 gives 39320, clipped to 32767.
            If Single.IsNaN(tempbuffer(n)) Then tempbuffer(n) = 0
            temp = tempbuffer(n) * 32767.0F
            If temp > 32767 Then temp = 32767
            If temp < -32768 Then temp = -32768

            dev.WDM_BufferArrayINT16(n) = temp
        Next
    End Sub
    Private Sub SilenceOutArray()
        Array.Clear(outArray, 0, ASIO_BufferSize * 2)
    End Sub
    Private Sub PutDataToStream(ByVal LastCall As Boolean)
        ' Without resampling each block was already pushed whole, so the last call has nothing to
        ' add.
        If ResampleFactor = 1.0 And LastCall Then Exit Sub
        ' One 16-bit stereo frame is 4 bytes.
        Dim bytes% = ASIO_BufferSize * 4
        If Resample And Not ResampleFactor = 1.0 Then
            If LastCall Then
                ' On the last call a zero block is resampled, so frames near the end of the
                ' previous block, which needed samples from a following block, are still emitted.
                Array.Clear(outArray, 0, outArray.Count - 1)
            End If
            ' The byte count follows the resampled frame count, e.g. 467 frames give 1868 bytes.
            bytes = ResampleBuffer(ASIO_BufferSize) * 4
        End If
        Dim GC_Buffer As GCHandle = GCHandle.Alloc(outArray, GCHandleType.Pinned)
        Bass.BassModule.BASS_StreamPutData(outStream, Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), bytes)
        ' Reading the decode stream pulls the pushed data through to the encoder; the read
        ' overwrites outArray, which the next block refills anyway.
        Bass.BassModule.BASS_ChannelGetData(outStream, Marshal.UnsafeAddrOfPinnedArrayElement(outArray, 0), bytes)
        GC_Buffer.Free()
    End Sub
    ''' <summary>
    ''' Linear downsampler working in place on outArray. Output frame k maps to source position
    ''' (ResampleBufferIndex+k)/ResampleFactor; the whole part picks a frame in BufferCopy and the
    ''' fraction blends towards the next frame. It stops once that frame is within 4 of the newest
    ''' block's end. E.g. with 512-frame blocks at 0.91875 from zero, frame 467 maps to 508.3, so
    ''' 467 frames come out.
    ''' </summary>
    Private Function ResampleBuffer(ByVal SrcBufferSize%) As Integer
        If BufferCopy Is Nothing Then
            ReDim BufferCopy((SrcBufferSize * 2) * 2)
        End If
        ' Slides the previous newest block into the first half before the new block is copied into
        ' the second.
        Array.Copy(BufferCopy, SrcBufferSize * 2, BufferCopy, 0, SrcBufferSize * 2)
        Array.Copy(outArray, 0, BufferCopy, SrcBufferSize * 2, SrcBufferSize * 2)

        Dim RawIndex%, RawDeciPart#
        Dim RawIndexInt#

        RawIndex = 0
        Dim firstSrcBufferIndex = SrcBufferIndex
        Do
            RawDeciPart = (ResampleBufferIndex + RawIndex) / ResampleFactor
            RawIndexInt = Int(RawDeciPart)

            If RawIndexInt + 4 >= SrcBufferIndex + SrcBufferSize OrElse RawIndex >= SrcBufferSize Then Exit Do

            ' Frame RawIndexInt - firstSrcBufferIndex + SrcBufferSize lands in the second half for
            ' the newest block and in the first for the previous one; *2 selects left with +2 its
            ' next sample, and +1 and +3 are the right pair.
            Dim temp_l = Interpolate(RawDeciPart, BufferCopy((RawIndexInt - firstSrcBufferIndex + SrcBufferSize) * 2), BufferCopy((RawIndexInt - firstSrcBufferIndex + SrcBufferSize) * 2 + 2))
            Dim temp_r = Interpolate(RawDeciPart, BufferCopy((RawIndexInt - firstSrcBufferIndex + SrcBufferSize) * 2 + 1), BufferCopy((RawIndexInt - firstSrcBufferIndex + SrcBufferSize) * 2 + 3))
            ' Clamped to ±32767, so -32768 never comes out of the resampler.
            outArray(RawIndex * 2) = FixIntBounds(temp_l, 32767)
            outArray(RawIndex * 2 + 1) = FixIntBounds(temp_r, 32767)

            RawIndex += 1
        Loop
        ' Both counters are global, so fractional positions carry over between blocks.
        ResampleBufferIndex += RawIndex
        SrcBufferIndex += SrcBufferSize

        Return RawIndex
    End Function
    Private Function Interpolate(ByVal DecimalPart#, ByVal Val1#, ByVal Val2#) As Double
        ' Only the fractional part weights the blend: a position of 2.25 between 100 and 200 gives
        ' 125.
        DecimalPart -= Int(DecimalPart)
        Dim dblTemp# = (Val2 - Val1) * DecimalPart + Val1
        Return dblTemp
    End Function
    Private Function FixIntBounds(ByVal value#, ByVal MaxValue#) As Double
        If value < MaxValue * -1 Then
            Return MaxValue * -1
        ElseIf value > MaxValue Then
            Return MaxValue
        End If
        Return value
    End Function

    Public Enum FormatEnum
        Wave
        WMA
    End Enum

    Private prevPercentage%
    ''' <summary>
    ''' Raised with 0 to 100 during Start and with 1000 at the end.
    ''' </summary>
    Public Event UpdateStatus(ByVal Percentage%)
End Class
