' Splits one windowed frame of audio into a smooth spectral envelope, kept in VocalTractCurve, and
' the remaining source spectrum, then builds new frames by rescaling the stored complex spectrum
' and inverse-transforming it. Initialize must run once before anything else, because it sizes
' both FFT plans and the arrays. ProcessBuffer then Hann-windows the samples, runs the forward
' FFT, stores magnitudes and dB levels, and calls CalculateVocalTract. That method samples the dB
' spectrum at each harmonic of the given fundamental and joins those points with cubic
' interpolation. The Get* methods read FFTw.outArray, apply per-bin gains, restore DC, run FFTwI
' and divide by the window size, so each result reflects the most recent ProcessBuffer call.
#Region "Option/Imports"

Option Strict On
Option Explicit On
Option Infer Off

#End Region

Public Class VocalTractEstimate
    Implements IDisposable

#Region "Definitions"

    ''' <summary>
    ''' Set in CalculateVocalTract from the dB level at the fundamental's bin; the curve points are
    ''' measured relative to it.
    ''' </summary>
    Dim FundamentalLevel_dB As Double
    ''' <summary>
    ''' Stored at the end of ProcessBuffer; the harmonic loops in GetHS_PCM, ProcessWindow3 and
    ''' LetsPlayWithHarmonics step by this value.
    ''' </summary>
    Dim FundamentalFreq As Double

    ''' <summary>
    ''' Reallocated on every ProcessBuffer call to the length of the magnitude array.
    ''' </summary>
    Public FFTBuffer_dB As Double()
    Public FFTBuffer As Double()
    ''' <summary>
    ''' Holds WindowSize/2 entries indexed by FFT bin, as dB relative to the fundamental level;
    ''' entry 0 is NaN and entry 1 is the left boundary value.
    ''' </summary>
    Public VocalTractCurve As Double()
    ''' <summary>
    ''' Boundary levels used to pad the interpolation: the left one is 0 dB, the right one is the
    ''' top bin's dB minus the fundamental level.
    ''' </summary>
    Dim GetPointLevel_LeftMinValdB As Double
    Dim GetPointLevel_RightMinValdB As Double

    Private wWindowSize As Integer
    Private wSampleRate As Integer
    Private wInitialized As Boolean
    Dim workFreq As Double

    ''' <summary>
    ''' FFTw is the forward real-to-complex transform and FFTwI the inverse; the indexing puts bin k
    ''' at 2k (real) and 2k+1 (imaginary).
    ''' </summary>
    Private FFTw As New FFTwClass
    Private FFTwI As New FFTwClass
    ''' <summary>
    ''' Filled with the windowed samples as a side effect of ConvertToDouble_HannWindow.
    ''' </summary>
    Public InputWaveArray As Double()

#End Region

#Region "OtherInstance"

    Public ReadOnly Property FundamentalLevel() As Double
        Get
            Return FundamentalLevel_dB
        End Get
    End Property

    Public ReadOnly Property Initialized() As Boolean
        Get
            Return wInitialized
        End Get
    End Property

    Public ReadOnly Property WindowSize() As Integer
        Get
            Return wWindowSize
        End Get
    End Property

#End Region

    ''' <summary>
    ''' A second call throws. With WindowSize 1024, VocalTractCurve gets 512 entries, indices 0 to
    ''' 511.
    ''' </summary>
    Public Sub Initialize(ByVal SampleRate As Integer, ByVal WindowSize As Integer)
        If wInitialized Then
            Throw New Exception("Already Initialized")
        End If


        FFTw.Init(FFTwClass.ModeEnum.RealToComplex, WindowSize, 0UI)
        FFTwI.Init(FFTwClass.ModeEnum.ComplexToReal, WindowSize, 0UI)
        ReDim InputWaveArray(WindowSize - 1)

        wSampleRate = SampleRate
        wWindowSize = WindowSize
        ReDim VocalTractCurve(wWindowSize \ 2 - 1)

        wInitialized = True
    End Sub

#Region "新HS Processing"

    ''' <summary>
    ''' Applies the target curve in pairs of bins: each pair gets the mean dB difference between
    ''' target and stored curve, turned into one linear gain. With window 1024, FineStructureBin =
    ''' 512 - 8 = 504, so i runs 1, 3, ..., 503. Stored -10 dB and target -4 dB give +6 dB, which is
    ''' a factor of 2.
    ''' </summary>
    Private Sub ProcessWindow2(ByVal buffer As Double(), ByVal wTractCurve As Double())
        Dim TargetBinN As Integer = 2
        Dim FineStructureBin As Integer = wWindowSize \ 2 - TargetBinN * 4

        ' Copying the whole spectrum first leaves DC and the bins above the processed range
        ' unchanged.
        Array.Copy(FFTw.outArray, FFTwI.inArray, FFTw.outArray.Count)

        For i As Integer = 1 To FineStructureBin Step TargetBinN
            Dim AvgSourceLv As Double = 0
            For ii As Integer = i To i + TargetBinN - 1
                AvgSourceLv += -VocalTractCurve(ii) + wTractCurve(ii)
            Next
            AvgSourceLv /= TargetBinN
            Dim Factor As Double = Get_Factor_from_dB(AvgSourceLv)

            For j As Integer = i To i + TargetBinN - 1
                FFTwI.inArray(j * 2) = FFTw.outArray(j * 2) * Factor
                FFTwI.inArray(j * 2 + 1) = FFTw.outArray(j * 2 + 1) * Factor
            Next
        Next
    End Sub

#End Region

#Region "新新HS Proc"
    ''' <summary>
    ''' Builds a per-bin gain table that is nonzero only in a band around each harmonic, so bins
    ''' between harmonics are multiplied by 0. At 44100 Hz and window 1024 a bin is about 43.07 Hz
    ''' wide; with f0 = 200 Hz the half-width is about 2.32 bins, so the 400 Hz harmonic at bin 9
    ''' fills bins CInt(6.68) = 7 through CInt(11.32) = 11.
    ''' </summary>
    Private Sub ProcessWindow3(ByVal buffer As Double(), ByVal wTractCurve As Double())
        Dim MaxBin As Integer
        Dim Freq As Double

        Array.Copy(FFTw.outArray, FFTwI.inArray, FFTw.outArray.Count)

        Freq = FundamentalFreq
        Dim Bin As Double = Freq / (wSampleRate / wWindowSize)
        Dim HarmBinWidth As Double = 0.5 * Freq / (wSampleRate / wWindowSize)
        Dim Amp(wWindowSize) As Double

        ' Stops at 12000 Hz or when the harmonic's bin reaches the end of the curve.
        While Freq < 12000 AndAlso BinAt(Freq) < VocalTractCurve.Count
            Dim BuBin As Integer = BinAt(Freq)
            Dim HarmAmp As Double = Get_Factor_from_dB(-VocalTractCurve(BuBin) + wTractCurve(BuBin))
            For i As Integer = CInt(BuBin - HarmBinWidth) To CInt(BuBin + HarmBinWidth)
                Amp(i) = HarmAmp
            Next
            Freq += FundamentalFreq
        End While

        MaxBin = wWindowSize \ 2 - 1
        Array.Copy(FFTw.outArray, FFTwI.inArray, FFTw.outArray.Count)
        ' Only bins 1 to MaxBin are rescaled, so the DC pair keeps its copied value.
        For i As Integer = 1 To MaxBin
            FFTwI.inArray(i * 2) = FFTw.outArray(i * 2) * Amp(i)
            FFTwI.inArray(i * 2 + 1) = FFTw.outArray(i * 2 + 1) * Amp(i)
        Next
    End Sub
#End Region

#Region "Get HSPCM"
    ''' <summary>
    ''' Returns WindowSize samples. Without OnlyHarmonics, each bin is scaled by 2^(target/6), which
    ''' treats wTractCurve as an absolute dB gain: 0 dB leaves a bin as it is and 6 dB doubles it.
    ''' With OnlyHarmonics, all bins are cleared and only narrow bands around harmonics 1 and 2 are
    ''' restored, each scaled by the target level at that harmonic's bin.
    ''' </summary>
    Public Function GetHS_PCM(ByVal wTractCurve As Double(), ByVal OnlyHarmonics As Boolean, Optional ByVal RemoveWindow As Boolean = False) As Single()

        Dim pTurn As Boolean = False
        Dim EndBin As Integer '元コードはInteger

        If pTurn Then
            Dim FStr(wWindowSize \ 2) As Single
            EndBin = wWindowSize \ 2 - 1
            For i As Integer = 1 To EndBin
                Dim BuLv As Double = FFTBuffer_dB(i) - VocalTractCurve(i)
                FStr(i) = CSng(BuLv + wTractCurve(i))
            Next
            FStr(0) = FStr(1)
            Return FStr
        End If

        Dim ResultBin2(wWindowSize - 1) As Single
        EndBin = wWindowSize \ 2 - 1

        ' From Process Window Source
        Dim Scel_SLUp As Integer = EndBin
        Dim Scel_SLIdx As Double

        If OnlyHarmonics Then
            Scel_SLUp = -1
        Else
            For i As Integer = 1 To EndBin
                ' Same formula as Get_Factor_from_dB.
                Dim AvgGain As Double = ((2 ^ (wTractCurve(i) / 6)))
                Dim Target As Integer = i * 2
                Scel_SLIdx = 1
                FFTwI.inArray(Target) = FFTw.outArray(Target) * AvgGain
                FFTwI.inArray(Target + 1) = FFTw.outArray(Target + 1) * AvgGain
            Next
        End If

        'テスト
        If OnlyHarmonics Then
            Dim targetHarmonics() As Integer = {1, 2}

            ' Zeroes every bin, so anything outside the restored harmonic bands is silent.
            Array.Clear(FFTwI.inArray, 0, FFTw.outArray.Count)
            Dim FundF As Double = FundamentalFreq
            Dim BinP As Double = FundF / (wSampleRate / wWindowSize)

            ' Half-width is 0.15 of the harmonic spacing. With f0 = 200 Hz at 44100/1024, BinP is
            ' about 4.64 and BinWidth about 0.70, so harmonic 1 at bin 5 covers bins CInt(4.30) =
            ' 4 through CInt(5.70) = 6.
            Dim BinWidth As Double = BinP * 0.15
            Dim gB(wWindowSize) As Double
            Dim HarmN As Integer = 1
            While FundF < 12000 AndAlso BinAt(FundF) < wTractCurve.Count
                Dim BuBin As Integer = BinAt(FundF)
                Dim HarmG As Double = Get_Factor_from_dB(wTractCurve(BuBin))
                If targetHarmonics.Contains(HarmN) Then
                    Dim i As Integer
                    i = CInt(BuBin - BinWidth)
                    ' Clamping to 1 keeps the band loop off the DC pair, which is restored
                    ' separately below.
                    If 1 > i Then
                        i = 1
                    End If
                    For j As Integer = i To CInt(BuBin + BinWidth)
                        FFTwI.inArray(j * 2) = FFTw.outArray(j * 2) * HarmG
                        FFTwI.inArray(j * 2 + 1) = FFTw.outArray(j * 2 + 1) * HarmG
                    Next
                End If
                FundF += FundamentalFreq
                HarmN += 1
            End While
        End If

        ' DC is always copied from the forward spectrum, whatever the mode.
        FFTwI.inArray(0) = FFTw.outArray(0)
        FFTwI.inArray(1) = FFTw.outArray(1)
        FFTwI.DoFFT()

        ' The inverse output is not normalized, so each sample is divided by wWindowSize.
        EndBin = wWindowSize - 1

        ' Multiplies each sample by twice the Hann weight at its position, which gives 2 at the
        ' centre. Indices 0 to 2 and the last three stay 0 because the loop runs from 3 to
        ' WindowSize - 4.
        If RemoveWindow Then
            EndBin = wWindowSize - 1
            For i As Integer = 3 To EndBin - 3
                Dim A As Double = FFTwI.outArray(i) / wWindowSize
                Dim B As Double = 2.0# * (-0.5# * Math.Cos(2.0# * Math.PI * i / wWindowSize) + 0.5#)

                ResultBin2(i) = CSng(A * B)
            Next
        Else
            For i As Integer = 0 To EndBin
                ResultBin2(i) = (CSng(FFTwI.outArray(i) / wWindowSize))
            Next
        End If
        Return ResultBin2
    End Function
#End Region

    ''' <summary>
    ''' Spec gives target linear magnitudes per bin. Each bin's gain is Spec(i) divided by its
    ''' current magnitude, so the bin keeps its phase and takes the new magnitude: magnitude 0.5
    ''' with Spec 2 gives a gain of 4.
    ''' </summary>
    Public Function GetHS_PCMDirectReplacement(ByVal Spec As Double(), ByVal OnlyHarmonics As Boolean) As Single()
        Dim ResultBin2(wWindowSize - 1) As Single
        Dim EndBin As Integer
        EndBin = wWindowSize \ 2 - 1

        ' From Process Window Source
        Dim Scel_SLUp As Integer = EndBin

        If OnlyHarmonics Then
            Scel_SLUp = -1
            ' In this mode every bin is cleared, and only the DC pair copied below remains in the
            ' output.
            Array.Clear(FFTwI.inArray, 0, FFTw.outArray.Count)
        Else
            Dim FFTBufferMag As Double() = FFTw.GetMagnitudeDouble_OutArray
            For i As Integer = 1 To EndBin
                Dim Target As Integer = i * 2
                Dim AvgGainTo As Double = Spec(i) / FFTBufferMag(i)
                Dim AvgGain As Double = 1
                FFTwI.inArray(Target) = FFTw.outArray(Target) * AvgGainTo
                FFTwI.inArray(Target + 1) = FFTw.outArray(Target + 1) * AvgGainTo
            Next
        End If

        FFTwI.inArray(0) = FFTw.outArray(0)
        FFTwI.inArray(1) = FFTw.outArray(1)
        FFTwI.DoFFT()
        EndBin = wWindowSize - 1
        For i As Integer = 0 To EndBin
            ResultBin2(i) = (CSng(FFTwI.outArray(i) / wWindowSize))
        Next
        Return ResultBin2
    End Function
    ''' <summary>
    ''' Changes the caller's array in place, at the single bin nearest the HarmN-th harmonic. The
    ''' entry is a dB value, so Factor scales the dB number: -6 dB times 0.5 becomes -3 dB.
    ''' </summary>
    Public Sub LetsPlayWithHarmonics(ByVal wTractCurve As Double(), ByVal HarmN As Integer, ByVal Factor As Double)
        Dim FreqLevel As Double
        Dim FreqLevelN As Integer
        FreqLevelN = BinAt(FundamentalFreq * HarmN)
        FreqLevel = wTractCurve(FreqLevelN)

        'テスト
        FreqLevel *= Factor
        wTractCurve(FreqLevelN) = FreqLevel
    End Sub
    ''' <summary>
    ''' Returns the dB difference between target and stored curve at the bin nearest Freq, the same
    ''' quantity ProcessWindow2 and ProcessWindow3 turn into gains.
    ''' </summary>
    Public Function GetCorrectionAt(ByVal Freq As Double, ByVal wTractCurve As Double()) As Double
        Dim FreqLevel As Double
        Dim FreqLevelN As Integer
        FreqLevelN = BinAt(Freq)
        FreqLevel = -VocalTractCurve(FreqLevelN) + wTractCurve(FreqLevelN)
        Return FreqLevel
    End Function

    ''' <summary>
    ''' Divides the envelope out of the spectrum by scaling each bin by 2^(-curve/6): a bin where
    ''' the curve is -12 dB is multiplied by 4.
    ''' </summary>
    Public Function GetSource_PCM() As Double()
        Dim ResultBin(wWindowSize - 1) As Double
        Dim EndBin As Integer
        EndBin = wWindowSize \ 2 - 1

        For i As Integer = 1 To EndBin
            Dim AvgSourceLv As Double
            Dim AvgGain As Double
            AvgSourceLv = -VocalTractCurve(i)
            AvgGain = Get_Factor_from_dB(AvgSourceLv)

            Dim Target As Integer = i * 2
            FFTwI.inArray(Target) = FFTw.outArray(Target) * AvgGain
            FFTwI.inArray(Target + 1) = FFTw.outArray(Target + 1) * AvgGain
        Next

        FFTwI.inArray(0) = FFTw.outArray(0)
        FFTwI.inArray(1) = FFTw.outArray(1)
        FFTwI.DoFFT()

        EndBin = wWindowSize - 1
        For i As Integer = 0 To EndBin
            ResultBin(i) = (FFTwI.outArray(i) / wWindowSize)
        Next
        Return ResultBin
    End Function
    ''' <summary>
    ''' The gain is 2^((curve + fundamental level - bin dB)/6). Since 2^(x/6) is close to 10^(x/20),
    ''' each bin is moved to roughly the envelope's absolute level while keeping its phase, then
    ''' multiplied by the fixed 0.023.
    ''' </summary>
    Public Function GetVocalTract_PCM() As Single()
        Dim ResultBin(wWindowSize - 1) As Single
        Dim pTurn As Boolean = False
        Dim EndBin As Integer
        EndBin = wWindowSize \ 2 - 1

        Dim Scel_SLUp As Integer = EndBin

        For i As Integer = 1 To EndBin
            ' Scel_SLUp equals EndBin, so every bin from 1 to EndBin takes this branch.
            If i <= Scel_SLUp Then
                Dim FreqLevel As Double
                Dim FreqLevelN As Double
                FreqLevel = VocalTractCurve(i) + FundamentalLevel_dB - FFTBuffer_dB(i)
                FreqLevelN = Get_Factor_from_dB(FreqLevel)
                Dim Target As Integer = i * 2
                FFTwI.inArray(Target) = FFTw.outArray(Target) * FreqLevelN * 0.023
                FFTwI.inArray(Target + 1) = FFTw.outArray(Target + 1) * FreqLevelN * 0.023
            Else
                FFTwI.inArray(i * 2) = FFTw.outArray(i * 2)
                FFTwI.inArray(i * 2 + 1) = FFTw.outArray(i * 2 + 1)
            End If
        Next

        FFTwI.inArray(0) = FFTw.outArray(0)
        FFTwI.inArray(1) = FFTw.outArray(1)
        FFTwI.DoFFT()

        EndBin = wWindowSize - 1
        For i As Integer = 0 To EndBin
            ResultBin(i) = (CSng(FFTwI.outArray(i) / wWindowSize))
        Next
        Return ResultBin
    End Function

    ''' <summary>
    ''' Moves each curve value from bin i to the bin nearest i*Factor, up to the smaller of
    ''' MaxFreq's bin and the last index. With Factor 1.5, bin 10 lands on bin 15. The loop exits at
    ''' the first target past EndBin.
    ''' </summary>
    Public Function ShiftVocalTract(ByVal wVocalTractCurve As Double(), ByVal Factor As Double, ByVal MaxFreq As Double) As Double()
        Dim EndBin As Integer = Math.Min(BinAt(MaxFreq), wVocalTractCurve.Count - 1)
        Dim Result(wVocalTractCurve.Count - 1) As Double

        For i As Integer = 1 To EndBin
            Dim Freq As Double = (i / wWindowSize) * wSampleRate
            Dim TargetBin As Integer = BinAt(Freq * Factor)

            If TargetBin > EndBin Then Exit For
            Result(TargetBin) = wVocalTractCurve(i)
        Next

        ' Bins that received nothing, or that received exactly 0, take the unshifted value. Index
        ' 0 stays 0.
        EndBin = wVocalTractCurve.Count - 1
        For i As Integer = 1 To EndBin
            If Result(i) = 0 Then Result(i) = wVocalTractCurve(i)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Converts dB to linear with 6 dB per doubling: 6 gives 2 and -12 gives 0.25.
    ''' </summary>
    Private Function Get_Factor_from_dB(ByVal dB As Double) As Double
        Return (2.0# ^ (dB / 6.0#))
    End Function

#Region "Public Method"
    ''' <summary>
    ''' Reads WindowSize samples from Buffer starting at StartI. The forward FFT must run before
    ''' magnitudes are read, and the dB array must exist before CalculateVocalTract uses it.
    ''' </summary>
    Public Sub ProcessBuffer(ByVal Buffer As Single(), ByVal StartI As Integer, ByVal FundamentalFreq As Double)
        ConvertToDouble_HannWindow(Buffer, StartI, FFTw.inArray, 0, wWindowSize)
        FFTw.DoFFT()
        FFTBuffer = FFTw.GetMagnitudeDouble_OutArray
        ReDim FFTBuffer_dB(FFTBuffer.Count - 1)
        ConvertTodB(FFTBuffer, FFTBuffer_dB)

        CalculateVocalTract(FundamentalFreq)

        ' Stored after the curve is built, for later use by the Get* methods.
        Me.FundamentalFreq = FundamentalFreq
    End Sub

    ''' <summary>
    ''' Clamps the range to the array bounds and returns the index of the first maximum; the strict
    ''' &gt; keeps the earliest index on ties.
    ''' </summary>
    Private Function GetMaxValI(ByVal wArray As Double(), ByVal StartI As Integer, ByVal EndI As Integer) As Integer
        If StartI < wArray.GetLowerBound(0) Then StartI = wArray.GetLowerBound(0)
        If EndI > wArray.GetUpperBound(0) Then EndI = wArray.GetUpperBound(0)

        Dim MaxValI As Integer
        Dim MaxVal As Double = wArray(StartI)
        MaxValI = StartI
        For i As Integer = StartI + 1 To EndI
            If wArray(i) > MaxVal Then
                MaxVal = wArray(i)
                MaxValI = i
            End If
        Next
        Return MaxValI
    End Function

    ''' <summary>
    ''' Sums the linear amplitudes of three neighbouring bins and returns the total in dB: three
    ''' bins at 0 dB give 20*log10(3), about 9.54 dB. Bins near either end return their own dB
    ''' value.
    ''' </summary>
    Private Function AvgFFTBuffer(ByVal BinN As Integer) As Double
        If (BinN > 2) And (BinN < (FFTBuffer_dB.Count - 3)) Then
            Dim L As Double = (10 ^ (FFTBuffer_dB(BinN - 1) / 20))
            Dim C As Double = (10 ^ (FFTBuffer_dB(BinN) / 20))
            Dim R As Double = (10 ^ (FFTBuffer_dB(BinN + 1) / 20))
            Return 20 * Math.Log10(Math.Abs(L + C + R))
        Else
            Return FFTBuffer_dB(BinN)
        End If
    End Function
#End Region

    ''' <summary>
    ''' A harmonic's FFT bin and its dB level relative to the fundamental; a BinN of 0 marks the end
    ''' of valid points.
    ''' </summary>
    Private Structure CurvePoint
        Public BinN As Integer
        Public Level As Double
    End Structure

    ''' <summary>
    ''' Entry 0 is the fundamental at level 0, and entry n-1 is harmonic n. The array has
    ''' CInt(22050/f0)+1 entries whatever the sample rate. Harmonics whose bin reaches half the
    ''' window size leave their entry zeroed.
    ''' </summary>
    Private Sub CalculateVocalTract(ByVal FundamentalFreq As Double)
        Dim FundamentalBin As Integer = BinAt(FundamentalFreq)
        If FundamentalBin < 1 Then FundamentalBin = 1 'Don't Replace DC
        ' For f0 below 1000 Hz HarmLevel_dB returns 0 here, so the fundamental level is the bin's
        ' raw dB value.
        FundamentalLevel_dB = FFTBuffer_dB(FundamentalBin) - HarmLevel_dB(0.0#, 1, FundamentalFreq)

        Dim CurveN As Integer = 2
        Dim MaxFreq As Double = 22050 'MaxFreq in Harm Converter
        Dim BinF As Double = (wSampleRate / wWindowSize)
        ' Peak search is used only when f0 exceeds four bin widths, about 172.3 Hz at 44100/1024.
        Dim HarmSearch As Boolean = FundamentalFreq > (BinF * 4)

        Dim CurvePoints(CInt(MaxFreq / FundamentalFreq)) As CurvePoint
        CurvePoints(CurveN - 2).BinN = FundamentalBin
        CurvePoints(CurveN - 2).Level = 0.0

        While FundamentalFreq * CurveN < MaxFreq
            Dim HarmBin As Integer = BinAt(FundamentalFreq * CurveN)
            If HarmSearch Then
                'Max Value
                HarmBin = GetMaxValI(FFTBuffer_dB, HarmBin - 1, HarmBin + 1)
            End If
            If HarmBin < (wWindowSize >> 1) Then
                ' Subtracts the expected slope, so a harmonic at 2000 Hz that is exactly 12 dB
                ' below the fundamental gets level 0. MixRatio is 1, so this factor leaves the
                ' level unchanged.
                Dim HarmLevel As Double = (MixRatio(FundamentalFreq * CurveN) * ((FFTBuffer_dB(HarmBin) - HarmLevel_dB(FundamentalLevel_dB, CurveN, FundamentalFreq))))
                CurvePoints(CurveN - 1).BinN = HarmBin
                CurvePoints(CurveN - 1).Level = HarmLevel
            End If
            CurveN += 1
        End While

        GetPointLevel_LeftMinValdB = 0.0#
        GetPointLevel_RightMinValdB = FFTBuffer_dB((wWindowSize \ 2) - 1) - FundamentalLevel_dB

        InterpolatePoints(CurvePoints)
    End Sub

    ''' <summary>
    ''' Pads the levels with two left-boundary entries in front and right-boundary entries at the
    ''' end. Each segment, from the bin after the previous point up to the bin before the current
    ''' one, is then filled with a cubic that runs from the previous point's level to the current
    ''' one. For i = 0 the cubic starts from the left boundary at bin 2.
    ''' </summary>
    Private Sub InterpolatePoints(ByRef CurvePoints As CurvePoint())
        Dim EndPointI As Integer = CurvePoints.Count - 1
        Dim LastCurveN, AcceptN As Integer

        Dim StartPointN As Integer = 2
        VocalTractCurve(0) = Double.NaN
        VocalTractCurve(1) = GetPointLevel_LeftMinValdB
        AcceptN = 2
        Dim PointLevel_C(CurvePoints.Count + AcceptN * 2) As Double
        For i As Integer = 0 To AcceptN - 1
            PointLevel_C(i) = GetPointLevel_LeftMinValdB
        Next
        LastCurveN = CurvePoints.Count + AcceptN
        For i As Integer = AcceptN To LastCurveN - 1
            PointLevel_C(i) = CurvePoints(i - AcceptN).Level
        Next
        For i As Integer = LastCurveN To (LastCurveN + AcceptN)
            PointLevel_C(i) = GetPointLevel_RightMinValdB
        Next

        For i As Integer = 0 To EndPointI - 1
            ' Stops at the first zeroed entry; the last array entry is never visited.
            If CurvePoints(i).BinN = 0 Then Exit For
            Dim EndBin As Integer = CurvePoints(i).BinN

            VocalTractCurve(EndBin) = CurvePoints(i).Level

            Dim LastN As Integer = EndBin - 1
            ' With points at bins 5 and 10, the second segment covers bins 6 to 9 with divisor 5,
            ' giving fractions 0.2, 0.4, 0.6 and 0.8.
            Dim HrmIp_Dvnm As Double = (EndBin - StartPointN + 1)
            Dim ModN As Integer = StartPointN - 1
            Dim PA As Double = PointLevel_C(i + AcceptN - 2)
            Dim PB As Double = PointLevel_C(i + AcceptN - 1)
            Dim PC As Double = PointLevel_C(i + AcceptN)
            Dim PD As Double = PointLevel_C(i + AcceptN + 1)
            ' Catmull-Rom coefficients, the same as in HermiteInterpolation: the cubic gives PB at
            ' fraction 0 and PC at fraction 1.
            Dim ValA As Double = PB
            Dim ValB As Double = 0.5 * (PC - PA)
            Dim ValC As Double = PA - 2.5 * PB + 2 * PC - 0.5 * PD
            Dim ValD As Double = 0.5 * (PD - PA) + 1.5 * (PB - PC)
            For ii As Integer = StartPointN To LastN
                Dim IpV As Double = (ii - ModN) / HrmIp_Dvnm
                Dim IpF As Double = (IpV - Int(IpV))
                VocalTractCurve(ii) = (((ValD * IpF + ValC) * IpF + ValB) * IpF + ValA)
            Next

            StartPointN = EndBin + 1
            EndBin += 1
        Next
    End Sub

    ''' <summary>
    ''' Returns the boundary levels for indices outside the array.
    ''' </summary>
    Private Function GetPointLevel(ByVal CurvePoints As CurvePoint(), ByVal Index As Integer) As Double
        If Index < 0 Then
            Return GetPointLevel_LeftMinValdB
        ElseIf Index >= CurvePoints.Count Then
            Return GetPointLevel_RightMinValdB
        Else
            Return CurvePoints(Index).Level
        End If
    End Function

    ''' <summary>
    ''' Rounds to the nearest bin: at 44100/1024 a bin is about 43.07 Hz, so 440 Hz gives 10.2,
    ''' which rounds to 10. The Static ratio is computed on the first call and reused, so the first
    ''' call must come after Initialize.
    ''' </summary>
    Public Function BinAt(ByVal Freq As Double) As Integer
        'Integer
        Static SampleRateDivWindowSize As Double = (wSampleRate / wWindowSize)

        Return CInt(Math.Round(Freq / SampleRateDivWindowSize))
    End Function

    ''' <summary>
    ''' CInt on a Double also rounds to nearest with ties to even, so this gives the same result as
    ''' BinAt.
    ''' </summary>
    Public Function BinAt_f(ByVal Freq As Double) As Integer
        'Integer
        Static SampleRateDivWindowSize As Double = (wSampleRate / wWindowSize)

        Return CInt(Freq / SampleRateDivWindowSize)
    End Function

    ''' <summary>
    ''' Replaces each block of AvgSize values with the block's mean, in place: AvgSize 2 over
    ''' [1,3,5,7] gives [2,2,6,6]. A block starting at or before EndI can extend past it.
    ''' </summary>
    Private Function AvgBuffer(ByVal Buffer As Double(), ByVal StartI As Integer, ByVal EndI As Integer, ByVal AvgSize As Integer) As Object
        Dim LastI As Integer = AvgSize - 1
        For i As Integer = StartI To EndI Step AvgSize
            Dim AvgVal As Double = 0
            For ii As Integer = i To i + LastI
                AvgVal += Buffer(ii)
            Next
            AvgVal /= AvgSize

            For ii As Integer = i To i + LastI
                Buffer(ii) = AvgVal
            Next
        Next
    End Function

    ''' <summary>
    ''' Flat below 1000 Hz, then -12 dB per octave: a harmonic at 4000 Hz gets log2(4)*-12 = -24 dB
    ''' added.
    ''' </summary>
    Public Function HarmLevel_dB(ByVal FundamentalLevel_dB As Double, ByVal HarmonicN As Integer, ByVal FundamentalFreq As Double) As Double
        'Param
        Dim MinFreq As Double = 1000

        'Level
        If FundamentalFreq * HarmonicN < MinFreq Then Return FundamentalLevel_dB

        Dim SlopeFreq As Double = -12 'db/Octave
        Dim FreqLevel As Double = Math.Log(FundamentalFreq * HarmonicN / MinFreq, 2.0#) * SlopeFreq
        Return FundamentalLevel_dB + FreqLevel
    End Function

    Public Function MixRatio(ByVal Freq As Double) As Double 'harmonic
        Return 1.0#
    End Function

#Region "Security"
    ''' <summary>
    ''' Clamps value into the range min to max.
    ''' </summary>
    Private Function Fixbound(ByVal value As Double, ByVal min As Double, ByVal max As Double) As Double
        If value < min Then
            Return min
        ElseIf value > max Then
            Return max
        Else
            Return value
        End If
    End Function
#End Region

    ''' <summary>
    ''' Created on the first FilterRatio call and reused afterwards.
    ''' </summary>
    Dim frFFTw, frFFTwI As FFTwClass
    ''' <summary>
    ''' Loads Ratio as a spectrum with equal real and imaginary parts and inverse-transforms it. It
    ''' then rotates the result: with N = 8, output indices 3 to 7 go to Wav 0 to 4 and indices 0 to
    ''' 2 go to Wav 5 to 7. Finally it applies a Hann window, transforms forward and returns the
    ''' magnitudes.
    ''' </summary>
    Private Function FilterRatio(ByVal Ratio As Double()) As Double()
        If frFFTw Is Nothing Then
            frFFTw = New FFTwClass
            frFFTwI = New FFTwClass

            frFFTw.Init(FFTwClass.ModeEnum.RealToComplex, wWindowSize, 64UI)
            frFFTwI.Init(FFTwClass.ModeEnum.ComplexToReal, wWindowSize, 64UI)
        End If

        'Copy Ratio
        For i As Integer = 1 To Ratio.Count - 1
            frFFTwI.inArray(i * 2) = Ratio(i)
            frFFTwI.inArray(i * 2 + 1) = Ratio(i)
        Next
        frFFTwI.inArray(0) = 0 'Noise
        frFFTwI.inArray(1) = 0 'Noise
        frFFTwI.DoFFT()

        'Shift
        Dim FFTWindowSize As Integer = wWindowSize
        Dim FFTHalfWindowSize As Integer = FFTWindowSize >> 1
        Dim WavePointN As Integer = 0
        Dim Wav(FFTWindowSize - 1) As Double

        For i As Integer = FFTWindowSize - FFTHalfWindowSize - 1 To FFTWindowSize - 1
            Wav(WavePointN) = (frFFTwI.outArray(i) / wWindowSize)
            WavePointN += 1
        Next

        For i As Integer = 0 To FFTWindowSize - FFTHalfWindowSize - 2
            Wav(WavePointN) = (frFFTwI.outArray(i) / wWindowSize)
            WavePointN += 1
        Next


        'Window
        For i As Integer = 0 To FFTWindowSize - 1
            frFFTw.inArray(i) = Wav(i) * 0.5 * (1.0# - Math.Cos(2.0# * Math.PI * i / FFTWindowSize))
        Next


        frFFTw.DoFFT()

        Return frFFTw.GetMagnitudeDouble_OutArray

    End Function

    ''' <summary>
    ''' The 1e-7 offset keeps zero input finite: 0 maps to -140 dB.
    ''' </summary>
    Private Sub ConvertTodB(ByVal doubleArray As Double())
        Dim db As Double

        For I As Integer = 0 To doubleArray.Count - 1
            Dim raw As Double = doubleArray(I)
            db = 20.0# * Math.Log10(Math.Abs(raw + 1.0E-07)) '微
            doubleArray(I) = db
        Next
    End Sub

    ''' <summary>
    ''' Writes to a separate array, which must be at least as long as the input.
    ''' </summary>
    Private Sub ConvertTodB(ByVal doubleArray As Double(), ByVal outArray As Double())
        Dim db As Double

        For I As Integer = 0 To doubleArray.Count - 1
            Dim raw As Double = doubleArray(I)
            db = 20.0# * Math.Log10(Math.Abs(raw + 1.0E-07)) '微
            outArray(I) = db
        Next
    End Sub

#Region "Window"
    ''' <summary>
    ''' Periodic Hann weight: 0 at j = 0 and 1 at j = Length/2. InputWaveArray is written from index
    ''' 0 whatever i2 is.
    ''' </summary>
    Private Sub ConvertToDouble_HannWindow(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For j As Integer = 0 To Length - 1
            'Windowing
            outArray(j + i2) = singleArray(j + i1) * 0.5 * (1.0 - Math.Cos(2.0 * Math.PI * j / Length))
            InputWaveArray(j) = outArray(j + i2)
        Next
    End Sub
    Private Sub ConvertToDouble(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For j As Integer = 0 To Length - 1
            outArray(j + i2) = singleArray(j + i1)
        Next
    End Sub

    ''' <summary>
    ''' Hamming weight: 0.08 at j = 0 and 1 at the centre.
    ''' </summary>
    Private Sub ConvertToDouble_HammingWindow(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For j As Integer = 0 To Length - 1
            'Windowing
            outArray(j + i2) = singleArray(j + i1) * (0.54 - 0.46 * (Math.Cos(2.0 * Math.PI * j / Length)))
        Next
    End Sub

    Private Sub ConvertToDouble_NuttallWindow(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For i As Integer = 0 To Length - 1
            Dim a0 As Double = 0.355768
            Dim a1 As Double = 0.487396
            Dim a2 As Double = 0.144232
            Dim a3 As Double = 0.012604

            Dim tmp As Double = Math.PI * i / Length
            ' At i = 0 these coefficients sum to exactly 0, so the window starts at zero.
            Dim w As Double = a0 _
                 - (a1 * Math.Cos(2.0 * tmp)) _
                 + (a2 * Math.Cos(4.0 * tmp)) _
                 - (a3 * Math.Cos(6.0 * tmp))
            outArray(i + i2) = (singleArray(i + i1) * w)
        Next
    End Sub

    Private Sub ConvertToDouble_BlackmanNuttallWindow(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For i As Integer = 0 To Length - 1
            Dim a0 As Double = 0.3635819
            Dim a1 As Double = 0.4891775
            Dim a2 As Double = 0.1365995
            Dim a3 As Double = 0.0106411

            Dim tmp As Double = Math.PI * i / Length
            ' At i = 0 these coefficients give about 0.00036, so the window starts just above
            ' zero.
            Dim w As Double = a0 _
                 - (a1 * Math.Cos(2.0 * tmp)) _
                 + (a2 * Math.Cos(4.0 * tmp)) _
                 - (a3 * Math.Cos(6.0 * tmp))
            outArray(i + i2) = (singleArray(i + i1) * w)
        Next
    End Sub

    Private Sub ConvertToDouble_BlackmanHarrisWindow(ByVal singleArray As Single(), ByVal i1 As Integer, ByVal outArray As Double(), ByVal i2 As Integer, ByVal Length As Integer)
        For i As Integer = 0 To Length - 1
            Dim a0 As Double = 0.35875
            Dim a1 As Double = 0.48829
            Dim a2 As Double = 0.14128
            Dim a3 As Double = 0.01168

            Dim tmp As Double = Math.PI * i / Length
            ' At i = 0 these coefficients give about 0.00006.
            Dim w As Double = a0 _
                 - (a1 * Math.Cos(2.0 * tmp)) _
                 + (a2 * Math.Cos(4.0 * tmp)) _
                 - (a3 * Math.Cos(6.0 * tmp))
            outArray(i + i2) = (singleArray(i + i1) * w)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Per-bin dB of the spectrum minus the envelope. Entry 0 copies entry 1 because curve entry 0
    ''' is NaN.
    ''' </summary>
    Public Function GetVocalSource_Single() As Single()
        Dim CurveLevel As Single() = New Single(wWindowSize \ 2 - 1) {}
        Dim EndBin As Integer = (wWindowSize \ 2) - 1
        For i As Integer = 1 To EndBin
            CurveLevel(i) = CSng(FFTBuffer_dB(i) - VocalTractCurve(i))
        Next
        CurveLevel(0) = CurveLevel(1)
        Return CurveLevel
    End Function

#Region "Hermite Interpolation"
    ''' <summary>
    ''' Uses only the fractional part of Value: it returns y1 at 0 and approaches y2 as the fraction
    ''' nears 1.
    ''' </summary>
    Private Function HermiteInterpolation(ByVal Value As Double, ByVal y0 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal y3 As Double) As Double
        Dim ModValue As Double = (Value - Int(Value))
        Dim ValA As Double = y1
        Dim ValB As Double = 0.5 * (y2 - y0)
        Dim ValC As Double = (y0 - 2.5 * y1) + 2 * y2 - 0.5 * y3
        Dim ValD As Double = 0.5 * (y3 - y0) + 1.5 * (y1 - y2)

        Return ((((ValD * ModValue + ValC) * ModValue + ValB) * ModValue) + ValA)
    End Function
#End Region

#Region "IDisposable Support"

    Private disposedValue As Boolean = False        ' 重複する呼び出しを検出するには

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the two main FFT objects only once; the flag makes later calls do nothing.
        If Not Me.disposedValue Then
            FFTw.Dispose()
            FFTwI.Dispose()
        End If
        Me.disposedValue = True
    End Sub

    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
