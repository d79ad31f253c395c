''' <summary>
''' Fills Buffer with a sine tone at WaveFreq, computed from the absolute sample number so that
''' consecutive requests continue one waveform. Init must run first because it stores the engine
''' rate used for the tone and sizes Buffer.
''' </summary>
Public Class SinWaveGenerator
    Inherits DataFlow_ParentClass
    Dim wSampleRate As Integer
    Public WaveFreq As Double = 1000

    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult
        Dim WaveStep As Double
        Dim Phase As Double

        ' At 48000 Hz and 1000 Hz, WaveStep is 48 samples per cycle and Phase is 7.5 degrees per
        ' sample, so sample 12 gives 90 degrees and sin = 1.
        WaveStep = (wSampleRate / WaveFreq)
        Phase = 360 / WaveStep
        For i = 0 To RequestedSamples - 1
            Buffer(i) = Math.Sin((((i + SampleNumber) Mod WaveStep) * Phase) * Math.PI / 180)
        Next

        ' Stereo output uses the separate layout, so the first channel's samples are copied into
        ' the second half.
        If TotalChannels = 2 Then
            Array.Copy(Buffer, 0, Buffer, RequestedSamples, RequestedSamples) 'only for test
        End If

        Return DataFlow_ParentClass.RequestDataResult.Valid
    End Function

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        wSampleRate = EngineSampleRate
        ReDim Buffer(BufferSize_Samples * TotalChannels)
        Return True
    End Function

    Sub New(ByVal SampleRate As Integer)
        ObjectID = AE.IDCounter
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Separate
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = SampleRate
        TotalChannels = 2
    End Sub

    Sub New(ByVal SampleRate As Integer, ByVal WaveFreq As Double)
        MyClass.New(SampleRate)
        Me.WaveFreq = WaveFreq
    End Sub
End Class
