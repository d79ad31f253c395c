' Encodes 16-bit stereo 44100 Hz PCM from a WaveFileReader into AAC blocks through a Media
' Foundation transform, and keeps the encoded bytes in memory. StartEncode gives the transform a
' PCM input type and an AAC output type, then loops. Each pass reads 8192 sample frames into a
' queued InputBuffer, stamps its time, feeds it to the transform, and pulls every ready output
' sample through CreateOutputSample and CopyBufferDataToOutput. The encoded bytes collect in
' outputData up to LastByteWrittenPos, and RawDataBlockSize_List records each output sample's
' length in the same order, so together they mark out the blocks. Start, Progress and Finished are
' raised from inside StartEncode on the calling thread, and CancelEncoding is polled before each
' input buffer.
Imports MediaFoundation
Imports MediaFoundation.Misc
Imports MediaFoundation.MFAttributesClsid
Imports System.Runtime.InteropServices
Imports MediaFoundation.Transform

Public Class MP4Encoder
    ''' <summary>
    ''' Average output rate in bytes per second, written into the AAC output type by
    ''' SetAACMediaType.
    ''' </summary>
    Public AvgBytesPerSecond As AAC_AvgBytesPerSecondEnum
    ''' <summary>
    ''' Each member is its kbps label times 1000 divided by 8, e.g. 128 kbps gives 128000 / 8 =
    ''' 16000.
    ''' </summary>
    Public Enum AAC_AvgBytesPerSecondEnum As UInteger
        kbps96 = 12000UI
        kbps128 = 16000UI
        kbps160 = 20000UI
        kbps192 = 24000UI
    End Enum
    ''' <summary>
    ''' Sample frames per input buffer; with 2 channels of 16 bits that is 8192 * 2 * 2 = 32768
    ''' bytes, about 186 ms at 44100 Hz.
    ''' </summary>
    Const InputBufferSamples As Integer = 8192
    ''' <summary>
    ''' Number of input buffers kept alive at once; when a sixth is queued, the oldest is disposed.
    ''' </summary>
    Const MaxBufferQueue As Integer = 5
    ''' <summary>
    ''' HRESULT compared against ProcessOutput's result; the output loop treats it as a request for
    ''' the next input buffer rather than an error.
    ''' </summary>
    Const MF_E_TRANSFORM_NEED_MORE_INPUT As Integer = &HC00D6D72
    Dim wAudioChannels As Integer
    Dim wSampleRate As Integer
    Dim CLSID_AACMFTEncoder As Guid
    Dim mft As IMFTransform
    ''' <summary>
    ''' Frame position of the next input buffer; it advances by InputBufferSamples per buffer, so
    ''' after the last buffer it can pass TotalSamples.
    ''' </summary>
    Dim wCurSamplePos As Long
    Public Event Start(ByVal TotalSamples As Integer)
    Public Event Progress(ByVal CurSample As Integer)
    Public Event Finished(ByVal Cancelled As Boolean)
    Public ReadOnly Property CurSamplePos As Long
        Get
            Return wCurSamplePos
        End Get
    End Property
    Public ReadOnly Property LastByteWrittenPos As Long
        Get
            Return outputData_BytePos
        End Get
    End Property
    ''' <summary>
    ''' One entry per encoded output sample, in the order its bytes were appended to outputData;
    ''' cleared at the start of each StartEncode.
    ''' </summary>
    Public RawDataBlockSize_List As List(Of Integer)
    ''' <summary>
    ''' Grows in steps and keeps slack past the data, so only the first LastByteWrittenPos bytes are
    ''' encoded output.
    ''' </summary>
    Public outputData As Byte()
    Dim outputData_BytePos As Long
    Public WaveInputStream As WaveFileReader
    ''' <summary>
    ''' Polled at the top of each input iteration; once set, no more input is fed, no drain is sent,
    ''' and Finished reports True.
    ''' </summary>
    Public CancelEncoding As Boolean

    ''' <summary>
    ''' The input format is the only one WaveFileReader admits: stereo, 44100 Hz.
    ''' </summary>
    Public Sub New()
        ' The same CLSID is used to look up the transform with MFTGetInfo and to create it in
        ' CreateMFT.
        CLSID_AACMFTEncoder = New Guid("93AF0C51-2275-45d2-A35B-F2BA21CAED00")
        wAudioChannels = 2
        wSampleRate = 44100
        RawDataBlockSize_List = New List(Of Integer)
    End Sub

    ''' <summary>
    ''' Wraps one Media Foundation sample that holds one memory buffer of 16-bit PCM, with the
    ''' sample's duration and time stamp set in 100-ns units derived from frame counts.
    ''' </summary>
    Private Class InputBuffer
        Implements IDisposable

        Public wSAMPLE As IMFSample
        Public wBuffer As IMFMediaBuffer
        Dim wSampleRate As Integer
        Dim wBufferSize As Integer
        Dim wBufferSizeBytes As Integer
        Public ReadOnly Property BufferSizeBytes As Integer
            Get
                Return wBufferSizeBytes
            End Get
        End Property
        Public Sub New(ByVal AudioChannels As Integer, ByVal BufferSizeSamples As Integer, ByVal SampleRate As Integer)
            wBufferSize = BufferSizeSamples
            ' Two bytes per 16-bit sample per channel: 8192 frames * 2 channels * 2 = 32768 bytes.
            wBufferSizeBytes = BufferSizeSamples * AudioChannels * 2
            wBuffer = CreateInputBuffer(AudioChannels, wBufferSize)

            Dim hr As Integer = MFExtern.MFCreateSample(wSAMPLE)
            MFError.ThrowExceptionForHR(hr)
            hr = wSAMPLE.AddBuffer(wBuffer)
            MFError.ThrowExceptionForHR(hr)
            wSampleRate = SampleRate
            ' Duration in 100-ns units, truncated by integer division: 8192 * 10000000 \ 44100 =
            ' 1857596.
            Dim wSampleDuration As Long = (BufferSizeSamples * 10000000L) \ wSampleRate
            hr = wSAMPLE.SetSampleDuration(wSampleDuration)
        End Sub
        Public Sub SetSamplePosition(ByVal SamplePos As Long)
            ' The time is computed from the absolute frame position rather than by summing
            ' durations, so truncation error does not build up; frame 16384 gives 3715192.
            Dim wSamplePosDuration As Long = (SamplePos * 10000000L) \ wSampleRate
            wSAMPLE.SetSampleTime(wSamplePosDuration)
        End Sub
        Public Sub ZeroBuffer()
            Dim wTargetBufferLen As Integer = wBufferSizeBytes
            Dim hr As Integer

            Dim AudioData As IntPtr
            Dim wBuffer_SHORTARRAY As Byte()
            Dim ActualSize As Integer = 0
            ' Lock writes the buffer's maximum length back into wTargetBufferLen, which equals the
            ' size allocated in CreateInputBuffer.
            hr = wBuffer.Lock(AudioData, wTargetBufferLen, ActualSize)
            MFError.ThrowExceptionForHR(hr)

            ''Zero the buffer
            ReDim wBuffer_SHORTARRAY(wTargetBufferLen)
            ' Writes zero bytes over the whole buffer, then marks all of it as valid data through
            ' SetCurrentLength.
            Marshal.Copy(wBuffer_SHORTARRAY, 0, AudioData, wTargetBufferLen)

            wBuffer.Unlock()
            wBuffer.SetCurrentLength(wTargetBufferLen)
        End Sub
        Public Sub FillBuffer(ByVal data As Int16())
            Dim wTargetBufferLen As Integer = wBufferSizeBytes
            Dim hr As Integer
            Dim AudioData As IntPtr
            Dim ActualSize As Integer = 0
            hr = wBuffer.Lock(AudioData, wTargetBufferLen, ActualSize)
            MFError.ThrowExceptionForHR(hr)

            ' Copies bytes \ 2 Int16 values, which is 16384 for 32768 bytes; data must hold at
            ' least that many values or Marshal.Copy throws.
            Marshal.Copy(data, 0, AudioData, wTargetBufferLen \ 2)

            wBuffer.Unlock()
            ' A new memory buffer starts with a current length of 0, so without this call the
            ' transform would not see the copied samples.
            wBuffer.SetCurrentLength(wTargetBufferLen)
        End Sub


        Private Function CreateInputBuffer(ByVal InputChannels As Integer, ByVal BufferSize As Integer) As IMFMediaBuffer
            Dim buffer As IMFMediaBuffer
            Dim hr As Integer = MFExtern.MFCreateMemoryBuffer((BufferSize * InputChannels * 2), buffer)
            MFError.ThrowExceptionForHR(hr)
            Return buffer
        End Function
#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' So detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Detaches the buffer from the sample before releasing the buffer's COM reference; a
            ' second call does nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    wSAMPLE.RemoveAllBuffers()
                    If Marshal.IsComObject(wBuffer) Then Marshal.ReleaseComObject(wBuffer)
                    wBuffer = Nothing
                    wSAMPLE = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Diese Routine wird von Visual Basic hinzugefügt, um die Möglichkeit für ein korrektes Dispose des Objekts zu bieten.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Geben Sie diesen Code nicht in die Dispose(ByVal disposing As Boolean)-Überladung ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region
    End Class


    ''' <summary>
    ''' Runs the whole encode synchronously and returns after Finished is raised. If a media type
    ''' cannot be built, it returns earlier without raising any event. It throws when
    ''' WaveInputStream is Nothing or a Media Foundation call fails.
    ''' </summary>
    Public Sub StartEncode()
        If Me.WaveInputStream Is Nothing Then
            Throw New Exception("WaveInputStream is empty")
        End If

        CancelEncoding = False


        Me.wCurSamplePos = 0
        ' The upper bound is 176400, so the array holds 176401 bytes, one second of 16-bit stereo
        ' 44100 Hz PCM; CopyBufferDataToOutput grows it as needed.
        ReDim Me.outputData(44100 * 2 * 2)
        Me.outputData_BytePos = 0
        Me.RawDataBlockSize_List.Clear()

        Dim hr As Integer
        Dim lDuration As Long = Me.WaveInputStream.TotalSamples
        Dim Val As IntPtr
        Dim Names As String
        Dim mFlags As Transform.MFTOutputStatusFlags


        ' A failing HRESULT throws before any transform is created; the returned name only goes to
        ' the debug output.
        hr = MFExtern.MFTGetInfo(CLSID_AACMFTEncoder, Names, Nothing, Nothing, Nothing, Nothing, Val)
        Debug.Print(Names)

        If hr <> 0 Then
            MFError.ThrowExceptionForHR(hr)
            Exit Sub
        End If

        mft = Me.CreateMFT(CLSID_AACMFTEncoder)


        Dim lastBuffer As InputBuffer
        Dim wInputType As IMFMediaType
        Dim wOutputType As IMFMediaType


        hr = MFExtern.MFCreateMediaType(wInputType)
        MFError.ThrowExceptionForHR(hr)
        'This MFT seems to work with 32bit float PCM or 16-bit integer PCM
        If Not Me.SetPCMAudioType(wInputType, Me.wSampleRate, 16, Me.wAudioChannels) Then Exit Sub


        hr = MFExtern.MFCreateMediaType(wOutputType)
        MFError.ThrowExceptionForHR(hr)
        If Not Me.SetAACMediaType(wOutputType, Me.wSampleRate, 16, Me.wAudioChannels, AvgBytesPerSecond) Then Exit Sub

        ' Flags 0 applies the type rather than only testing it, so a type the transform refuses
        ' throws here.
        hr = mft.SetInputType(0, wInputType, 0)
        MFError.ThrowExceptionForHR(hr)

        hr = mft.SetOutputType(0, wOutputType, 0)
        MFError.ThrowExceptionForHR(hr)

        Dim inputinfo As MFTInputStreamInfo
        Dim outputinfo As MFTOutputStreamInfo
        hr = mft.GetInputStreamInfo(0, inputinfo)
        MFError.ThrowExceptionForHR(hr)
        hr = mft.GetOutputStreamInfo(0, outputinfo)
        MFError.ThrowExceptionForHR(hr)

        ' Keeps each input buffer referenced until five newer buffers have been created.
        Dim wBufferQueue As New Queue(Of InputBuffer)

        RaiseEvent Start(lDuration)

        ' Streaming begins before the first ProcessInput; NotifyEndOfStream after the loop ends
        ' it, also after a cancel.
        mft.ProcessMessage(Transform.MFTMessageType.NotifyBeginStreaming, Nothing)

' Target of the GoTo in the output loop, so a NEED_MORE_INPUT result restarts the outer iteration,
' including its cancel and end checks.
InputSampleLoop:
        Do

            If Me.CancelEncoding = True Then
                Exit Do
            End If

            ' Raises Progress every sixth buffer because 49152 = 6 * 8192, i.e. at frames 0,
            ' 49152, 98304 and so on.
            If Me.wCurSamplePos Mod 49152L = 0 Then RaiseEvent Progress(Me.wCurSamplePos)
            ' Exits once the position reaches the total, so no buffer starts at or past
            ' TotalSamples.
            If Me.wCurSamplePos >= lDuration Then Exit Do

            Dim Buffer1 As InputBuffer = New InputBuffer(Me.wAudioChannels, Me.InputBufferSamples, Me.wSampleRate)
            wBufferQueue.Enqueue(Buffer1)
            ' With MaxBufferQueue at 5, the sixth enqueue disposes the oldest buffer, which was
            ' fed five iterations earlier.
            If wBufferQueue.Count > Me.MaxBufferQueue Then
                lastBuffer = wBufferQueue.Dequeue
                lastBuffer.Dispose()
                lastBuffer = Nothing
            End If

            Buffer1.SetSamplePosition(Me.wCurSamplePos)
            ' A full buffer is requested even near the end of the input, and the buffer is always
            ' sent with its full 32768-byte length.
            Buffer1.FillBuffer(Me.WaveInputStream.ReadData(Me.InputBufferSamples))

            ' Time and duration are set on the sample before this call, because ProcessInput takes
            ' them from the sample.
            hr = mft.ProcessInput(0, Buffer1.wSAMPLE, 0)
            MFError.ThrowExceptionForHR(hr)
            Me.wCurSamplePos += Me.InputBufferSamples
            ' After the last buffer the encoder is drained, so the output loop below also collects
            ' the frames it still holds.
            If Me.wCurSamplePos >= lDuration Then mft.ProcessMessage(Transform.MFTMessageType.CommandDrain, Nothing)

            Do
                hr = mft.GetOutputStatus(mFlags)
                MFError.ThrowExceptionForHR(hr)
                ' Only the exact SampleReady value enters this branch; any other status ends the
                ' pull and returns to feeding input.
                If mFlags = Transform.MFTOutputStatusFlags.SampleReady Then
                    Dim DataBuffer_ARRAY(1) As MFTOutputDataBuffer
                    Dim DataBuffer_COUNT As Integer = 0
                    ' A new output sample is made for each call, because the transform writes into
                    ' a sample supplied by the caller here.
                    Dim wOUTPUTSAMPLE As IMFSample = Me.CreateOutputSample()
                    Dim wRESULT As ProcessOutputStatus
                    Dim wBufferLength As Integer

                    With DataBuffer_ARRAY(DataBuffer_COUNT)
                        .dwStatus = 0
                        .dwStreamID = 0
                        .pEvents = Nothing
                        ' GetIUnknownForObject adds a COM reference for the native call; the
                        ' Release right after ProcessOutput hands it back whether or not the call
                        ' succeeded.
                        .pSample = Marshal.GetIUnknownForObject(wOUTPUTSAMPLE)
                    End With

                    hr = mft.ProcessOutput(0, 1, DataBuffer_ARRAY, wRESULT)
                    Marshal.Release(DataBuffer_ARRAY(DataBuffer_COUNT).pSample)
                    If hr = MF_E_TRANSFORM_NEED_MORE_INPUT Then
                        ' The unused output sample is dropped, and the outer loop exits at its top
                        ' if the position has already passed the total after a drain.
                        GoTo InputSampleLoop
                    Else
                        MFError.ThrowExceptionForHR(hr)
                    End If


                    Dim wOutputBuffer As IMFMediaBuffer
                    hr = wOUTPUTSAMPLE.GetBufferByIndex(0, wOutputBuffer)
                    MFError.ThrowExceptionForHR(hr)
                    hr = wOutputBuffer.GetCurrentLength(wBufferLength)
                    MFError.ThrowExceptionForHR(hr)
                    ' The length is recorded before the bytes are copied, which keeps the list and
                    ' outputData in step.
                    RawDataBlockSize_List.Add(wBufferLength)
                    Me.CopyBufferDataToOutput(wOutputBuffer, wBufferLength)
                Else
                    Exit Do
                End If
            Loop

        Loop
        mft.ProcessMessage(Transform.MFTMessageType.NotifyEndOfStream, Nothing)

        RaiseEvent Finished(Me.CancelEncoding)

    End Sub
    Private Sub CopyBufferDataToOutput(ByVal buffer As IMFMediaBuffer, ByVal BufferLength As Integer)
        ' Grows to the needed size plus one second of PCM-sized slack; e.g. at position 176000
        ' with 600 new bytes, the upper bound becomes 176000 + 600 + 176400 = 353000.
        If Me.outputData.Length < (Me.outputData_BytePos + BufferLength) Then
            ReDim Preserve Me.outputData(Me.outputData_BytePos + BufferLength + 44100 * 2 * 2)
        End If
        Dim MediaBuffer_ptr As System.IntPtr
        Dim maxLen As Integer
        Dim curLen As Integer
        buffer.Lock(MediaBuffer_ptr, maxLen, curLen)
        ' Copies BufferLength bytes, as the caller read from GetCurrentLength; the lengths that
        ' Lock reports are not checked.
        Marshal.Copy(MediaBuffer_ptr, Me.outputData, Me.outputData_BytePos, BufferLength)
        buffer.Unlock()
        ' This position is both the next write offset and the count of valid bytes in outputData.
        Me.outputData_BytePos += BufferLength
    End Sub
    Private Function CreateOutputSample() As IMFSample
        Dim hr As Integer
        Dim outputInfo As MFTOutputStreamInfo
        Dim wOutputBuffer As IMFMediaBuffer
        Dim wOutputSample As IMFSample
        hr = MFExtern.MFCreateSample(wOutputSample)
        MFError.ThrowExceptionForHR(hr)

        hr = mft.GetOutputStreamInfo(0, outputInfo)
        MFError.ThrowExceptionForHR(hr)


        ' Each output buffer holds the cbSize the transform reports plus 10 bytes, queried afresh
        ' for every sample.
        hr = MFExtern.MFCreateMemoryBuffer((outputInfo.cbSize + 10), wOutputBuffer)
        MFError.ThrowExceptionForHR(hr)

        hr = wOutputSample.AddBuffer(wOutputBuffer)
        MFError.ThrowExceptionForHR(hr)

        Return wOutputSample
    End Function

    Private Function SetAACMediaType(ByVal pType As IMFMediaType, ByVal sampleRate As UInteger, ByVal bitsPerSample As UInteger, ByVal cChannels As UInteger, ByVal AvgBytesPerSecond As AAC_AvgBytesPerSecondEnum) As Boolean
        Dim blockAlign As UInteger = CType((cChannels * (bitsPerSample / 8)), UInteger)
        Dim byteRate As UInteger = CType((blockAlign * sampleRate), UInteger)

        Dim hr As Integer

        Try
            hr = pType.SetGUID(MF_MT_MAJOR_TYPE, MFMediaType.Audio)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetGUID(MF_MT_SUBTYPE, MFMediaType.AAC)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_BITS_PER_SAMPLE, CType(bitsPerSample, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_SAMPLES_PER_SECOND, CType(sampleRate, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_NUM_CHANNELS, CType(cChannels, Integer))
            MFError.ThrowExceptionForHR(hr)
            ' The enum value becomes the output type's average bytes per second, e.g. kbps192 sets
            ' 24000.
            hr = pType.SetUINT32(MF_MT_AUDIO_AVG_BYTES_PER_SECOND, CType(AvgBytesPerSecond, Integer))
            MFError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            ' Any failing attribute shows a message box and returns False, which makes StartEncode
            ' return before raising Start.
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function
    Private Function SetPCMAudioType(ByVal pType As IMFMediaType, ByVal sampleRate As UInteger, ByVal bitsPerSample As UInteger, ByVal cChannels As UInteger) As Boolean
        Dim blockAlign As UInteger = CType((cChannels * (bitsPerSample / 8)), UInteger)
        Dim byteRate As UInteger = CType((blockAlign * sampleRate), UInteger)

        Dim hr As Integer

        Try
            hr = pType.SetGUID(MF_MT_MAJOR_TYPE, MFMediaType.Audio)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetGUID(MF_MT_SUBTYPE, MFMediaType.PCM)
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_NUM_CHANNELS, CType(cChannels, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_SAMPLES_PER_SECOND, CType(sampleRate, Integer))
            MFError.ThrowExceptionForHR(hr)
            hr = pType.SetUINT32(MF_MT_AUDIO_BITS_PER_SAMPLE, CType(bitsPerSample, Integer))
            MFError.ThrowExceptionForHR(hr)
            ' Marks every PCM sample as independent of the others.
            hr = pType.SetUINT32(MF_MT_ALL_SAMPLES_INDEPENDENT, 1)
            MFError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Creates the COM object for the CLSID; an unregistered CLSID throws. Where there is no COM
    ''' (Unix), the stand-in AAC encoder transform is created.
    ''' </summary>
    Public Function CreateMFT(ByRef wGuid As Guid) As IMFTransform
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return New AACEncoderMFT
        ' The cast throws when the created object does not implement IMFTransform.
        Dim newMFT As IMFTransform = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(wGuid)), IMFTransform)
        Return newMFT
    End Function

End Class
