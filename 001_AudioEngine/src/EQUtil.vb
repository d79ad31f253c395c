''' <summary>
''' Computes second-order (biquad) filter coefficients for peaking, high-pass, low-pass, low-shelf
''' and high-shelf bands from a frequency, sample rate and Q, slope or gain. Each of the five shared
''' routines returns its results through ByRef arguments and divides b0, b1, b2, a1 and a2 by a0, so
''' a caller can run the filter with a leading denominator of 1. a0 itself is returned undivided.
''' The class holds no state, so calls need no order.
''' </summary>
Public Class EQUtil

    ''' <summary>
    ''' Gain is in dB, and A_ = 10^(Gain/40) is the square root of its amplitude ratio, so 6 dB
    ''' gives about 1.41. Q enters through the sinh bandwidth term rather than as 1/(2Q). At 0 dB,
    ''' A_ = 1 makes numerator and denominator equal, so the band passes signal unchanged.
    ''' </summary>
    Public Shared Sub Init_PeakDipEQVars(ByVal Freq As Double, ByVal Q As Double, ByVal Gain As Double, ByVal SampleRate As Integer, ByRef b0 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef a0 As Double, ByRef a1 As Double, ByRef a2 As Double)

        Dim A_ As Double = 10 ^ (Gain / 40)
        Dim Alpha As Double
        Dim cosW As Double
        Dim sinW As Double

        ' w is the frequency in radians per sample; 1000 Hz at 44100 Hz gives about 0.1425.
        Dim w As Double = 2 * Math.PI * Freq / SampleRate
        cosW = Math.Cos(w)
        sinW = Math.Sin(w)
        Alpha = sinW * Math.Sinh((Math.Log(2) / 2) * Q * w / sinW)

        b0 = 1 + (Alpha * A_)
        b1 = -2 * cosW
        b2 = 1 - (Alpha * A_)
        a0 = 1 + (Alpha / A_)
        a1 = -2 * cosW
        a2 = 1 - (Alpha / A_)

        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0


    End Sub

    ''' <summary>
    ''' Alpha = sin(w)/(2Q), so Q near 0.707 gives a maximally flat corner and larger Q adds a
    ''' resonant peak.
    ''' </summary>
    Public Shared Sub Init_HighPassVars(ByVal Freq As Double, ByVal Q As Double, ByVal SampleRate As Integer, ByRef b0 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef a0 As Double, ByRef a1 As Double, ByRef a2 As Double)

        Dim Alpha As Double
        Dim cosW As Double
        Dim sinW As Double

        Dim w As Double = 2 * Math.PI * Freq / SampleRate
        cosW = Math.Cos(w)
        sinW = Math.Sin(w)
        Alpha = Math.Sin(w) / (2 * Q)

        b0 = (1 + cosW) / 2
        b1 = -(1 + cosW)
        b2 = (1 + cosW) / 2
        a0 = 1 + Alpha
        a1 = -2 * cosW
        a2 = 1 - Alpha

        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0


    End Sub

    ''' <summary>
    ''' Same alpha and denominator as the high-pass routine, with the numerator built from 1 -
    ''' cos(w) instead of 1 + cos(w).
    ''' </summary>
    Public Shared Sub Init_LowPassVars(ByVal Freq As Double, ByVal Q As Double, ByVal SampleRate As Integer, ByRef b0 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef a0 As Double, ByRef a1 As Double, ByRef a2 As Double)

        Dim Alpha As Double
        Dim cosW As Double
        Dim sinW As Double

        Dim w As Double = 2 * Math.PI * Freq / SampleRate
        cosW = Math.Cos(w)
        sinW = Math.Sin(w)
        Alpha = Math.Sin(w) / (2 * Q)

        b0 = (1 - cosW) / 2
        b1 = 1 - cosW
        b2 = (1 - cosW) / 2
        a0 = 1 + Alpha
        a1 = -2 * cosW
        a2 = 1 - Alpha

        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0


    End Sub


    ''' <summary>
    ''' Slope shapes the transition. At Slope = 1 the square-root term is sqrt(2), so Alpha =
    ''' sin(w)/2 * sqrt(2). w0 holds the square root of A_ and is not a frequency.
    ''' </summary>
    Public Shared Sub Init_LowShelfVars(ByVal Freq As Double, ByVal Slope As Double, ByVal Gain As Double, ByVal SampleRate As Integer, ByRef b0 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef a0 As Double, ByRef a1 As Double, ByRef a2 As Double)

        Dim A_ As Double = 10 ^ (Gain / 40)
        Dim Alpha As Double
        Dim cosW As Double
        Dim sinW As Double

        Dim w As Double = 2 * Math.PI * Freq / SampleRate
        Dim w0 As Double = Math.Sqrt(A_)
        cosW = Math.Cos(w)
        sinW = Math.Sin(w)
        Alpha = (sinW / 2) * Math.Sqrt((A_ + 1 / A_) * (1 / Slope - 1) + 2)

        b0 = A_ * ((A_ + 1) - (A_ - 1) * cosW + 2 * w0 * Alpha)
        b1 = 2 * A_ * ((A_ - 1) - (A_ + 1) * cosW)
        b2 = A_ * ((A_ + 1) - (A_ - 1) * cosW - 2 * w0 * Alpha)
        a0 = (A_ + 1) + (A_ - 1) * cosW + 2 * w0 * Alpha
        a1 = -2 * ((A_ - 1) + (A_ + 1) * cosW)
        a2 = (A_ + 1) + (A_ - 1) * cosW - 2 * w0 * Alpha

        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0

    End Sub

    ''' <summary>
    ''' Uses the same A_, w0 and Alpha as the low shelf, with the signs of the (A_ - 1) * cos(w)
    ''' terms swapped so the gain applies above Freq.
    ''' </summary>
    Public Shared Sub Init_HighShelfVars(ByVal Freq As Double, ByVal Slope As Double, ByVal Gain As Double, ByVal SampleRate As Integer, ByRef b0 As Double, ByRef b1 As Double, ByRef b2 As Double, ByRef a0 As Double, ByRef a1 As Double, ByRef a2 As Double)

        Dim A_ As Double = 10 ^ (Gain / 40)
        Dim Alpha As Double
        Dim cosW As Double
        Dim sinW As Double

        Dim w As Double = 2 * Math.PI * Freq / SampleRate
        Dim w0 As Double = Math.Sqrt(A_)
        cosW = Math.Cos(w)
        sinW = Math.Sin(w)
        Alpha = (sinW / 2) * Math.Sqrt((A_ + 1 / A_) * (1 / Slope - 1) + 2)

        b0 = A_ * ((A_ + 1) + (A_ - 1) * cosW + 2 * w0 * Alpha)
        b1 = -2 * A_ * ((A_ - 1) + (A_ + 1) * cosW)
        b2 = A_ * ((A_ + 1) + (A_ - 1) * cosW - 2 * w0 * Alpha)
        a0 = (A_ + 1) - (A_ - 1) * cosW + 2 * w0 * Alpha
        a1 = 2 * ((A_ - 1) - (A_ + 1) * cosW)
        a2 = (A_ + 1) - (A_ - 1) * cosW - 2 * w0 * Alpha

        b0 = b0 / a0
        b1 = b1 / a0
        b2 = b2 / a0
        a1 = a1 / a0
        a2 = a2 / a0


    End Sub


End Class
