' Computes the real cepstrum of one windowed frame and, when ObtainHS is set, transforms its
' low-quefrency and high-quefrency parts back to the spectral domain. DoCepstrum drives four FFTW
' wrappers in order: a windowed forward FFT, then log-magnitude, then an inverse FFT giving the
' cepstrum, then two forward FFTs of the split parts. InputFFT, Cepstrum, VocalTract and
' VocalSource are the wrappers' own output arrays, so each call overwrites the previous results.
' GetFFT_HS_Ratio reads those arrays, so a DoCepstrum call with ObtainHS set must come first.
Imports System.Runtime.InteropServices

Public Class CepstrumClass
  Implements IDisposable
  Public Enum FFTWindowEnum
    Hanning = 0
    Hamming = 1
    Blackman_Nuttall = 2
  End Enum

  Private FFTw As New FFTwClass
  Private FFTwI As New FFTwClass
  Private FFTwH As New FFTwClass
  Private FFTwS As New FFTwClass

  Public ObtainHS As Boolean = True

  Private Initialized As Boolean = False
  Private wWindowSize As Integer

  Public FFTWindow As FFTWindowEnum = FFTWindowEnum.Hanning

  Public InputFFT() As Double
  Public Cepstrum() As Double
  Public VocalSource() As Double
  Public VocalTract() As Double

  ''' <summary>
  ''' Reads interleaved real/imaginary pairs from a real-to-complex FFT and returns magnitudes
  ''' scaled by the window size. Only bins 1 to N/2-1 are filled, so DC and Nyquist stay 0; N=1024
  ''' gives 513 entries with indices 1 to 511 set.
  ''' </summary>
  Function GetMagnitudeDouble_OutArray( _
      ByVal srcArray() As Double) As Double()
    Dim wF1 As Integer = wWindowSize
    Dim retArray(wF1 \ 2) As Double
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (wF1 >> 1) - 1
      realComp = srcArray(i * 2) / wF1
      imgComp = srcArray(i * 2 + 1) / wF1
      retArray(i) = Math.Sqrt(realComp * realComp + imgComp * imgComp)
    Next
    Return retArray
  End Function

  ReadOnly Property InputFFTPhase() As Single()
    Get
      Return FFTw.GetPhase_Single
    End Get
  End Property

  Public Function GetMagnitudeSingle_OutArray(ByVal srcArray() As Double) As Single()
    Dim wF1 As Integer = wWindowSize
    Dim retArray(wF1 \ 2) As Single
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (wF1 >> 1) - 1
      realComp = srcArray(i * 2) / wF1
      imgComp = srcArray(i * 2 + 1) / wF1
      retArray(i) = CSng(Math.Sqrt(realComp * realComp + imgComp * imgComp))
    Next
    Return retArray
  End Function

  Public Sub DoCepstrum(ByVal InputBuffer() As Single, _
                        ByVal StartI As Integer, _
                        ByVal WindowSize As Integer)
    ' The first call fixes the window size, because all four plans and buffers are built for it. A
    ' later call with another size throws instead of overrunning them.
    If Not Initialized Then
      wWindowSize = WindowSize
      FFTw.Init(FFTwClass.ModeEnum.RealToComplex, WindowSize)

      FFTwI.Init(FFTwClass.ModeEnum.ComplexToReal, WindowSize)
      FFTwS.Init(FFTwClass.ModeEnum.RealToComplex, WindowSize)
      FFTwH.Init(FFTwClass.ModeEnum.RealToComplex, WindowSize)

      Initialized = True
    ElseIf WindowSize <> wWindowSize Then
      Throw New Exception("Window Size doesn't match initialized size: " & wWindowSize)
    End If

    Select Case FFTWindow
      Case FFTWindowEnum.Hamming
        ConvertToDouble_HammingWindow(InputBuffer, StartI, FFTw.inArray, 0, WindowSize)
      Case FFTWindowEnum.Hanning
        ConvertToDouble_HanningWindow(InputBuffer, StartI, FFTw.inArray, 0, WindowSize)
      Case FFTWindowEnum.Blackman_Nuttall
        ConvertToDouble_BlackmanNuttallWindow(InputBuffer, StartI, FFTw.inArray, 0, WindowSize)
    End Select

    FFTw.DoFFT()
    ' This assigns the array reference, not a copy, so InputFFT always reflects FFTw's output
    ' buffer.
    InputFFT = FFTw.outArray

    Dim hswAmp As Double, hswPwr As Double
    Dim csAmp As Double

    'Get Log(Magnitude)
    For i As Integer = 0 To FFTw.outArray.Count - 2 Step 2
      hswAmp = FFTw.outArray(i) / WindowSize
      hswPwr = FFTw.outArray(i + 1) / WindowSize
      csAmp = Math.Sqrt(hswAmp * hswAmp + hswPwr * hswPwr)
      csAmp = Math.Log(csAmp)
      FFTwI.inArray(i) = csAmp
      FFTwI.inArray(i + 1) = 0
    Next

    Dim cutoffP As Double

    ' Taking the reference before DoFFT works because the inverse transform writes into this same
    ' buffer.
    Cepstrum = FFTwI.outArray

    FFTwI.DoFFT()

    If ObtainHS Then
      cutoffP = 0.05
      ' The Double bound is converted to Integer, so for 1024 samples 51.2 becomes 51 and indices
      ' 0 to 51 form the low part. FFTwH input entries past that index are never written and stay
      ' zero.
      For i As Integer = 0 To WindowSize * cutoffP
        FFTwH.inArray(i) = Cepstrum(i)
      Next i
      FFTwH.DoFFT()
      VocalTract = FFTwH.outArray

      ' Starts at the same converted index, so that one index belongs to both parts.
      For i As Integer = WindowSize * cutoffP To Cepstrum.Count - 1
        FFTwS.inArray(i) = Cepstrum(i)
      Next i

      FFTwS.DoFFT()
      VocalSource = FFTwS.outArray

    End If
  End Sub

  Function GetFFT_HS_Ratio() As Double
    ' Searches bins 4 to N\50, which is 4 to 20 for a 1024-point window.
    Dim maxFF0 As Integer = wWindowSize \ 50
    Dim imgComp As Double, realComp As Double
    Dim amp As Double
    Dim pp As Double = Double.NegativeInfinity
    Dim ppI As Integer = 0
    For i As Integer = 4 To maxFF0
      Dim vsimgComp = VocalSource(i * 2) / wWindowSize
      Dim vsrealComp = VocalSource(i * 2 + 1) / wWindowSize

      Dim vtimgComp = VocalTract(i * 2) / wWindowSize
      Dim vtrealComp = VocalTract(i * 2 + 1) / wWindowSize

      Dim vsamp = Math.Sqrt(vsimgComp * vsimgComp + vsrealComp * vsrealComp)
      Dim vtamp = Math.Sqrt(vtimgComp * vtimgComp + vtrealComp * vtrealComp) * -1

      ' Raising 10 to the source magnitude and to the negated tract magnitude makes the product
      ' equal 10^(source - tract).
      Dim pp1 = 10 ^ vsamp
      Dim pp2 = 10 ^ vtamp
      amp = pp1 * pp2

      If amp > pp Then
        pp = amp
        ppI = i
      End If
    Next
    ' The input spectrum's magnitude at the winning bin, divided by that peak, is the result. If
    ' the range is empty (window under 200), ppI stays 0 and pp stays negative infinity.
    imgComp = InputFFT(ppI * 2) / wWindowSize
    realComp = InputFFT(ppI * 2 + 1) / wWindowSize
    amp = Math.Sqrt(imgComp * imgComp + realComp * realComp)
    Return amp / pp
  End Function

  Private Sub ConvertToDouble_BlackmanNuttallWindow( _
      ByVal singleArray() As Single, _
      ByVal i1 As Integer, _
      ByVal outArray() As Double, _
      ByVal i2 As Integer, _
      ByVal Length As Integer)
    Dim bX, cX, dX, eX, tX, v As Double

    For i As Integer = 0 To Length - 1
      bX = 0.3635819
      cX = 0.4891775
      dX = 0.1365995
      eX = 0.0106411
      ' tX runs from 0 to pi, so the four-term sum is symmetric. It reaches 1.0 at the frame
      ' centre and about 0.0004 at both ends.
      tX = Math.PI * i / (Length - 1)
      v = bX - cX * Math.Cos(2 * tX) + dX * Math.Cos(4 * tX) - eX * Math.Cos(6 * tX)
      outArray(i + i2) = singleArray(i + i1) * v
    Next
  End Sub

  Private Sub ConvertToDouble_HanningWindow( _
      ByVal singleArray() As Single, _
      ByVal i1 As Integer, _
      ByVal outArray() As Double, _
      ByVal i2 As Integer, _
      ByVal Length As Integer)

    For i As Integer = 0 To Length - 1
      ' Divides by Length-1, so both end samples get weight 0 and the centre sample gets weight 1.
      outArray(i + i2) = singleArray(i + i1) * 0.5 * (1 - Math.Cos(2 * Math.PI * i / (Length - 1)))
    Next
  End Sub

  Private Sub ConvertToDouble_HammingWindow( _
      ByVal singleArray() As Single, _
      ByVal i1 As Integer, _
      ByVal outArray() As Double, _
      ByVal i2 As Integer, _
      ByVal Length As Integer)

    For i As Integer = 0 To Length - 1
      ' Divides by Length, the periodic form. The first sample gets weight 0.08 and the last gets
      ' slightly more.
      outArray(i + i2) = singleArray(i + i1) * (0.54 - 0.46 * Math.Cos(2 * Math.PI * i / Length))
    Next
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        InputFFT = Nothing
        Cepstrum = Nothing
        VocalTract = Nothing
        VocalSource = Nothing
      End If

      ' The FFT objects own a plan and pinned handles only after Init, and Init first runs inside
      ' DoCepstrum. They are therefore released only in that case.
      If Initialized Then
        FFTw.Dispose()
        FFTwI.Dispose()
        FFTwH.Dispose()
        FFTwS.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

#End Region

End Class
