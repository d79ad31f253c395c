Namespace FxUtil
Public Class Functions

#Region "Value conversions"

    ''' <summary>
    ''' Normaliza un valor para ser utilizado en un objeto GFParameter
    ''' </summary>
    Public Shared Function NormalizeValue(ByVal Value As Single, ByVal MinValue As Single, ByVal MaxValue As Single) As Single
        ' Maps MinValue..MaxValue onto 0..1; for example, 100 in 0..200 gives 0.5. Equal bounds
        ' divide by zero and give NaN or infinity, not an exception.
        Return (Value - MinValue) / (MaxValue - MinValue)
    End Function

    ''' <summary>
    ''' Denormaliza un valor proveniente de un GFParameter
    ''' </summary>
    Public Shared Function DeNormalizeValue(ByVal Value As Single, ByVal MinValue As Single, ByVal MaxValue As Single) As Single
        ' Inverse of NormalizeValue; for example, 0.5 in -12..12 gives 0.
        Return (Value) * (MaxValue - MinValue) + MinValue
    End Function


#End Region

#Region "Others"

    ''' <summary>
    ''' Suma el contenido de un buffer de audio a otro
    ''' </summary>
    ''' <param name="MulFactor">Factor de amplificación de las muestras en Buffer 1</param>
    Public Shared Sub SumBuffers(ByRef Buffer1() As Single, ByRef Buffer2() As Single, ByVal TotalSamples As Integer, Optional ByVal MulFactor As Single = 1)
        Dim LastSample As Integer = TotalSamples - 1
        Dim Cnt1 As Integer

        For Cnt1 = 0 To LastSample
            ' Buffer2 accumulates and Buffer1 is only read. Both arrays need at least TotalSamples
            ' elements, and 0 samples does nothing.
            Buffer2(Cnt1) += (Buffer1(Cnt1) * MulFactor)
        Next

    End Sub

    Public Shared Sub SumBuffers(ByRef Buffer1() As Single, ByRef Buffer2() As Single, ByVal TotalSamples As Integer, ByVal FactorBuffer1 As Single, ByVal FactorBuffer2 As Single)
        Dim LastSample As Integer = TotalSamples - 1
        Dim Cnt1 As Integer

        For Cnt1 = 0 To LastSample
            ' Buffer2 is scaled as well; factors 0.5 and 0.5 leave the average of both buffers.
            Buffer2(Cnt1) = (Buffer2(Cnt1) * FactorBuffer2) + (Buffer1(Cnt1) * FactorBuffer1)
        Next

    End Sub

#End Region

End Class

''' <summary>
''' Each call computes the value from the sample counter alone, with no stored phase.
''' </summary>
Public Class TriangleLFO
    'Represents a triangle oscillator signal
    'With LFOValue you get the current oscillator value between 0 and 1

    'A tipical value that I use is the number of samples that the signal needs to fo through a complete period
    '512 or 1024 for example

    ''' <summary>
    ''' Number of samples that the triangle signal needs to go through to complete a period
    ''' </summary>
    Public SamplesPerPeriod As Integer = 1200

    'SetPeriodInHz
    ''' <summary>
    ''' Given the number of periods per second, calculates the number of samples per period of the triangle signal
    ''' </summary>
    Public Sub SetPeriodInHz(Hz As Double, SampleRate As Integer)
        ' For example, 0.1 Hz at 44100 gives 441000 samples. A value of 0 Hz gives infinity, and
        ' the Integer conversion throws.
        SamplesPerPeriod = SampleRate / Hz
    End Sub

    ''' <summary>
    ''' Using the CurSample, returns a value between 0 and 1 on the shape of the triangle signal
    ''' </summary>
    Public Function LFOValue(CurSample As Long) As Double
        Dim CurTriangleV As Double
        ' The mask keeps the counter non-negative before Mod.
        Dim ModSample As Long = CurSample And &H3FFFFFFF
        ModSample = ModSample Mod SamplesPerPeriod

        ' With 1200 samples per period, sample 0 gives 1, sample 300 gives 0.5 and sample 600
        ' gives 0. A SamplesPerPeriod of 0 makes the Mod above throw.
        CurTriangleV = Math.Abs(0.5 - ModSample / SamplesPerPeriod) * 2

        Return CurTriangleV
    End Function

End Class
End Namespace
