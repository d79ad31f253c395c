''' <summary>
''' Adapts a single source to this connector's two-channel, separate-block float format at the
''' engine rate. RequestData pulls the source once per sample position and deinterleaves it if
''' needed. It resamples by linear interpolation when the rates differ, and converts between mono
''' and stereo when the channel counts differ. Init must run first: it fixes the rate ratio,
''' allocates Buffer, TempBuffer and ResampleBuffer, and sets the flag that RequestData checks; Free
''' clears that flag again. Sample format and bit depth must already match, because only rate and
''' channel layout are converted here.
''' </summary>
Public Class GeneralConnector
    Inherits DataFlow_ParentClass

    Public InputObj As DataFlow_ParentClass

    Private SampleRateFactor As Double
    Private BufferRequestSize_BYTES As Integer
    Private BufferSize As Integer
    Private TempBuffer() As Single, ResampleBuffer() As Single
    Public Sub New(ByVal SampleRate As Integer)
        MyBase.New()
        wIsConnector = True
        ObjectID = AE.IDCounter
        With DataInfo
            .BitsPerSamples = 32
            .DataMode = DataInfo_Struct.DataMode_Enum.Separate
            .Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
            .SampleDataMode = SampleDataMode_Enum.Float
            .SampleRate = SampleRate
        End With
        TotalChannels = 2
    End Sub
    ''' <summary>
    ''' When a source is connected, its type is reported, so the connector takes on the identity of
    ''' what it wraps.
    ''' </summary>
    Public Overrides Property ObjectType() As AudioDataFlow_ObjEnum
        Get
            If InputObj IsNot Nothing Then
                ObjectType = InputObj.ObjectType
            Else
                Return MyBase.ObjectType
            End If
        End Get
        Set(ByVal Value As AudioDataFlow_ObjEnum)
            MyBase.ObjectType = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by Init and cleared by Free. While it is False, RequestData returns InitNotCalled.
    ''' </summary>
    Private initialized As Boolean
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        If initialized = False Then
            Return DataFlow_ParentClass.RequestDataResult.InitNotCalled
        End If

        ' A repeated request for the same position returns Valid without asking the source again,
        ' and Buffer stays as it was.
        If SampleNumber = LastRequestedSample Then
            Return DataFlow_ParentClass.RequestDataResult.Valid
        End If
        Dim ChannelConversionResult As Boolean = False


        Dim RequestResult As DataFlow_ParentClass.RequestDataResult
        Dim ResampleRequiredSamples As Integer
        With InputObj
            Dim IsInterleaved As Boolean = (.DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Interleave)
            ' Fast path: equal rate, sample format and bit depth need no resampling.
            If .DataInfo.SampleRate = Me.DataInfo.SampleRate AndAlso _
            .DataInfo.SampleDataMode = Me.DataInfo.SampleDataMode AndAlso _
            .DataInfo.BitsPerSamples = Me.DataInfo.BitsPerSamples Then

                RequestResult = InputObj.RequestData(SampleNumber, RequestedSamples)
                If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then
                    If IsInterleaved Then
                        AudioDataConversion.DeInterleave_Buffer(InputObj.Buffer, TempBuffer, InputObj.TotalChannels, RequestedSamples)
                    Else
                        ' In separate mode, TempBuffer refers to the source's own array instead of
                        ' a copy of it.
                        TempBuffer = InputObj.Buffer
                    End If
                Else
                    Return RequestResult
                End If

            Else
                ' Only the sample rate may differ on this path; any difference in sample format or
                ' bit depth raises an exception.
                If .DataInfo.SampleDataMode <> Me.DataInfo.SampleDataMode OrElse .DataInfo.BitsPerSamples <> Me.DataInfo.BitsPerSamples Then
                    Throw New Exception("GeneralConnector::RequestData" & vbCrLf & _
                    "Input Channel should handle bit conversion")
                End If
                ' Source samples needed: the rounded scaled count plus two, so that interpolation
                ' can read one sample past the last position. For example, 44100 Hz into a 48000
                ' Hz engine gives a factor of 0.91875. Then 512 requested samples need
                ' Round(470.4) + 2 = 472 source samples, starting at Int(SampleNumber * 0.91875).
                ResampleRequiredSamples = CInt(Math.Round(RequestedSamples * SampleRateFactor) + 2)
                RequestResult = InputObj.RequestData(CInt(Int(SampleNumber * SampleRateFactor)), ResampleRequiredSamples)
                If RequestResult <> DataFlow_ParentClass.RequestDataResult.Valid Then
                    Return RequestResult
                Else
                    If RequestResult = DataFlow_ParentClass.RequestDataResult.Valid Then
                        If IsInterleaved Then
                            AudioDataConversion.DeInterleave_Buffer(InputObj.Buffer, ResampleBuffer, InputObj.TotalChannels, ResampleRequiredSamples)
                        Else
                            ResampleBuffer = InputObj.Buffer
                        End If
                    Else
                        Return RequestResult
                    End If
                End If
                ' Resampled data goes straight into Buffer, and the flag records that Buffer, not
                ' TempBuffer, now holds the result.
                ReSample(ResampleBuffer, Buffer, SampleNumber, RequestedSamples, ResampleRequiredSamples)
                ChannelConversionResult = True
            End If
        End With
        With InputObj
            If .TotalChannels <> TotalChannels Then
                If ChannelConversionResult Then
                    ' After resampling, Buffer is copied back to TempBuffer, so the channel
                    ' converters below read from TempBuffer and write to Buffer, the same as on
                    ' the fast path.
                    Array.Copy(Buffer, TempBuffer, RequestedSamples * .TotalChannels)
                End If
                ' Only 2-to-1 and 1-to-2 conversions exist; any other mismatch in channel count
                ' throws.
                If .TotalChannels = 2 And TotalChannels = 1 Then
                    ConvertStereoToMono(TempBuffer, Buffer)
                ElseIf .TotalChannels = 1 And TotalChannels = 2 Then
                    ConvertMonoToStereo(TempBuffer, Buffer, RequestedSamples)
                Else
                    Throw New Exception("GeneralConnector::RequestData" & vbCrLf & _
                    "Channel Conversion not supported")
                End If
            Else
                If ChannelConversionResult = False Then
                    ' When channel counts match, Buffer is pointed at TempBuffer, which may be the
                    ' source's own array.
                    Buffer = TempBuffer
                End If
            End If
        End With
        LastRequestedSample = SampleNumber
        Return RequestResult
    End Function

    ''' <summary>
    ''' Linear interpolation per channel. bSample is the output position mapped into source samples,
    ''' measured from the first source sample fetched. For example, with factor 0.5 and SampleNumber
    ''' 10, the fetch starts at source 5, and output sample 1 maps to 11 * 0.5 - 5 = 0.5, halfway
    ''' between InputBuffer(0) and InputBuffer(1). Channel blocks are RequestedSamples long in the
    ''' output and RequestedSrcSamples long in the input.
    ''' </summary>
    Private Sub ReSample(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single, ByVal SampleNumber As Long, ByVal RequestedSamples As Integer, ByVal RequestedSrcSamples As Integer)
        Dim Sample As Integer
        Dim Channel As Integer
        Dim LastRequestedSrcSampleN As Long = CInt(Int(SampleNumber * Me.SampleRateFactor))
        Dim MaxSampleN As Integer = RequestedSamples - 1
        Dim MaxChannel As Integer = InputObj.TotalChannels - 1
        For Sample = 0 To MaxSampleN
            If Sample = MaxSampleN Then Sample = Sample
            Dim bSample As Double = (Sample + SampleNumber) * Me.SampleRateFactor - LastRequestedSrcSampleN
            For Channel = 0 To MaxChannel
                Dim OutputBufferStartN As Integer = Channel * RequestedSamples
                Dim InputBufferStartN As Integer = Channel * RequestedSrcSamples
                Dim dSample As Double = bSample - Int(bSample)
                Dim iSample As Integer = CInt(Int(bSample))
                Dim Sample1 As Double = InputBuffer(iSample + InputBufferStartN)
                ' Reads one sample past iSample, which is why the caller requests two extra source
                ' samples.
                Dim Sample2 As Double = InputBuffer(iSample + InputBufferStartN + 1)
                Dim OutSample As Double = (Sample2 - Sample1) * dSample + Sample1

                OutputBuffer(Sample + OutputBufferStartN) = CSng(OutSample)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sums the two blocks without scaling. The block length comes from BufferSize set in Init, not
    ''' from the request size, so the right channel is read from index BufferSize onward.
    ''' </summary>
    Private Sub ConvertStereoToMono(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single)
        Dim Sample As Integer
        For Sample = 0 To BufferSize - 1
            OutputBuffer(Sample) = InputBuffer(Sample) + InputBuffer(BufferSize + Sample)
        Next
    End Sub
    ''' <summary>
    ''' Copies the mono block into both output channel blocks, which start RequestedSamples apart.
    ''' </summary>
    Private Sub ConvertMonoToStereo(ByRef InputBuffer() As Single, ByRef OutputBuffer() As Single, ByVal RequestedSamples As Integer)
        Dim Sample As Integer
        For Sample = 0 To RequestedSamples - 1
            OutputBuffer(Sample) = InputBuffer(Sample)
            OutputBuffer(Sample + RequestedSamples) = InputBuffer(Sample)
        Next
    End Sub

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        If InputObj IsNot Nothing Then
            Dim Res As Boolean
            If InitializeInputs = True Or InitNextChildObj Then
                Res = InputObj.Init(StartSampleN, BufferSize_Samples, EngineSampleRate, InitNextChildObj)
            Else
                Res = True
            End If

            ' Ratio of source rate to engine rate. A value above 1 means more source samples are
            ' read than output samples are written.
            SampleRateFactor = CDbl(Me.InputObj.DataInfo.SampleRate) / CDbl(EngineSampleRate)
            ReDim Buffer(0 To BufferSize_Samples * TotalChannels - 1)
            ReDim TempBuffer(0 To BufferSize_Samples * TotalChannels - 1)
            If SampleRateFactor <> 1 Then
                ' Sized for the scaled block plus a margin for the extra interpolation samples.
                ' When the rates match it is never used for resampling, so two elements are
                ' enough.
                ReDim ResampleBuffer(0 To CInt(BufferSize_Samples * TotalChannels * SampleRateFactor) + 8)
            Else
                ReDim ResampleBuffer(0 To 1)
            End If
            Me.BufferSize = BufferSize_Samples
            Me.ErrorString = InputObj.ErrorString
            ' Set even when the source's Init returned False; the caller learns of the failure
            ' through the returned Res and ErrorString.
            initialized = True
            Return Res
        Else
            Throw New Exception("GeneralConnector::Init - Set InputOBJ")
        End If
    End Function
    Public Overrides Function Start() As Boolean
        If InputObj IsNot Nothing Then
            InputObj.Start()
        End If
        Me.LastRequestedSample = -1
        Return True
    End Function
    ''' <summary>
    ''' Without a source, the function returns the default value, False.
    ''' </summary>
    Public Overrides Function [Stop]() As Boolean
        If InputObj IsNot Nothing Then
            Return InputObj.Stop()
        End If
    End Function
    ''' <summary>
    ''' Without a source, the function returns the default value, False. Clearing initialized makes
    ''' RequestData return InitNotCalled until Init runs again.
    ''' </summary>
    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        If InputObj IsNot Nothing Then
            Free = InputObj.Free(TemporaryRelease)
        End If
        If TemporaryRelease Then
            TempBuffer = Nothing
            Buffer = Nothing
        End If
        initialized = False
    End Function
End Class
