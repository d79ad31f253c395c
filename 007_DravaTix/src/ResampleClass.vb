''' <summary>
''' Resamples a Single buffer by moving a fractional read position by Factor per output sample. Each
''' output value is interpolated from the four input samples around that position.
''' </summary>
Public Class ResampleClass

  Public Shared Sub Resample(ByVal InputBuffer() As Single, ByVal I1 As Integer, ByVal OutputBuffer() As Single, ByVal I2 As Integer, ByVal Factor As Double, ByVal Length As Integer)
    ' Each step reads indices floor(pos)-1 to floor(pos)+2, so I1 must be at least 1. For example,
    ' I1=1 with Factor 0.5 reads at positions 1, 1.5, 2 and so on.
    Dim wPos As Double = I1
    Dim p1, p2, p3, p4, v As Double
    For i As Integer = I2 To I2 + Length - 1
      p2 = Int(wPos)
      p1 = p2 - 1
      p3 = p2 + 1
      p4 = p3 + 1
      v = Optimal4xInterpolation(wPos - p2, InputBuffer(p1), InputBuffer(p2), InputBuffer(p3), InputBuffer(p4))
      OutputBuffer(i) = v
      wPos += Factor
    Next
  End Sub

  'Optimal 4-point, 4th-order (z-form) 4x Interpolation
  Private Shared Function Optimal4xInterpolation(ByVal Value As Double, ByVal y0 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal y3 As Double) As Double
    'X = 0 thru 1, inclusive
    Dim c0, c1, c2, c3, c4, X0, X, even1, even2, odd1, odd2 As Double

    X0 = Value - Int(Value)
    ' Recentres the fraction so that X is 0 midway between y1 and y2, giving a range of -0.5 to
    ' 0.5.
    X = X0 - 0.5

    even1 = y2 + y1 : odd1 = y2 - y1
    even2 = y3 + y0 : odd2 = y3 - y0

    c0 = even1 * 0.46567255120778449 + even2 * 0.034327297084296718
    c1 = odd1 * 0.53743830753560162 + odd2 * 0.15429462557307456
    c2 = even1 * -0.25194210134021744 + even2 * 0.25194744935939057
    c3 = odd1 * -0.46896069955075126 + odd2 * 0.15578800670302476
    c4 = even1 * 0.00986988334359864 + even2 * -0.00989340017126506

    Optimal4xInterpolation = (((c4 * X + c3) * X + c2) * X + c1) * X + c0
  End Function

End Class
