' Wraps a one-dimensional FFTW plan over two managed Double buffers. Init sizes and pins inArray
' and outArray, then builds a real-to-complex or complex-to-real plan bound to their addresses.
' Callers fill inArray, call DoFFT and read outArray. Complex data is stored as interleaved
' real/imaginary pairs, which the magnitude and phase helpers read from outArray. Dispose destroys
' the plan before releasing the pins.
Imports System.Runtime.InteropServices
Public Class FFTwClass
  Implements IDisposable
  Public Enum ModeEnum
    RealToComplex = 0
    ComplexToReal = 1
  End Enum

  ' fftw.h
  Private wPlan As IntPtr

  ' fftw3.h
  Public Const flag_FFTW_ESTIMATE As Integer = 64
  ''' <summary>
  ''' 0 is the flag Init passes by default.
  ''' </summary>
  Public Const flag_FFTW_MEASURE As Integer = 0

  ''' <summary>
  ''' The plan holds these arrays' pinned addresses, so they must not be reassigned or resized while
  ''' the plan exists.
  ''' </summary>
  Public inArray() As Double
  Public outArray() As Double

  Private gcHandle1 As GCHandle
  Private gcHandle2 As GCHandle
  Private elementsN As Integer

  ''' <summary>
  ''' Shared by every instance, so GlobalInit does its work once per process.
  ''' </summary>
  Private Shared Initialized As Boolean = False

  Public ReadOnly Property N() As Integer
    Get
      Return elementsN
    End Get
  End Property

  ' /*Real-to-complex, in-place FFT*/
  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_plan_dft_r2c_1d", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Function fftw_plan_dft_r2c_1d _
      (ByVal n As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> ByVal inArray() As Double, _
       <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=5)> ByVal Complex_outArray() As Double, ByVal flags As UInteger, ByVal inSize As Integer, ByVal outSize As Integer) As IntPtr
  End Function

  ' /*Complex-to-real, in-place FFT*/
  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_plan_dft_c2r_1d", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Function fftw_plan_dft_c2r_1d _
      (ByVal n As Integer, <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=4)> ByVal Complex_inArray() As Double, _
       <MarshalAs(UnmanagedType.LPArray, SizeParamIndex:=5)> ByVal outArray() As Double, ByVal flags As UInteger, ByVal inSize As Integer, ByVal outSize As Integer) As IntPtr
  End Function

  ' /*Real-to-complex, in-place FFT*/
  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_plan_dft_r2c_1d", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Function fftw_plan_dft_r2c_1d _
         (ByVal n As Integer, ByVal inArray As IntPtr, ByVal outArray As IntPtr, ByVal flags As UInteger) As IntPtr
  End Function

  ' /*Complex-to-real, in-place FFT*/
  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_plan_dft_c2r_1d", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Function fftw_plan_dft_c2r_1d _
      (ByVal n As Integer, ByVal inArray As IntPtr, ByVal outArray As IntPtr, ByVal flags As UInteger) As IntPtr
  End Function

  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_destroy_plan", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Sub fftw_destroy_plan(ByVal plan As IntPtr)
  End Sub

  <DllImport("libfftw3-3.dll", EntryPoint:="fftw_execute", CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)> _
  Private Shared Sub fftw_execute(ByVal plan As IntPtr)
  End Sub

  ''' <summary>
  ''' Divides by N because FFTW transforms are unnormalized. Bins 0 and N/2 are left at 0.
  ''' </summary>
  Function GetMagnitudeDouble_OutArray() As Double()
    Dim wF1 As Integer = elementsN
    Dim retArray(wF1 \ 2) As Double
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (wF1 >> 1) - 1
      realComp = outArray(i * 2) / wF1
      imgComp = outArray(i * 2 + 1) / wF1
      retArray(i) = Math.Sqrt(realComp * realComp + imgComp * imgComp)
    Next
    Return retArray
  End Function

  Function GetMagnitudeSingle_OutArray() As Single()
    Dim wF1 As Integer = elementsN
    Dim retArray(wF1 \ 2) As Single
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (wF1 >> 1) - 1
      realComp = outArray(i * 2) / wF1
      imgComp = outArray(i * 2 + 1) / wF1
      retArray(i) = CSng(Math.Sqrt(realComp * realComp + imgComp * imgComp))
    Next
    Return retArray
  End Function

  ''' <summary>
  ''' No scaling is needed because Atan2 gives the same angle when both components are scaled
  ''' equally. The unfilled DC and Nyquist entries read 0.
  ''' </summary>
  Function GetPhase_Single() As Single()
    Dim N As Integer = elementsN
    Dim retArray(N \ 2) As Single
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (N >> 1) - 1
      realComp = outArray(i * 2)
      imgComp = outArray(i * 2 + 1)
      retArray(i) = CSng(Math.Atan2(imgComp, realComp))
    Next
    Return retArray
  End Function

  Function GetPhase_Double() As Double()
    Dim N As Integer = elementsN
    Dim retArray(N \ 2) As Double
    Dim realComp As Double, imgComp As Double
    For i As Integer = 1 To (N >> 1) - 1
      realComp = outArray(i * 2)
      imgComp = outArray(i * 2 + 1)
      retArray(i) = Math.Atan2(imgComp, realComp)
    Next
    Return retArray
  End Function

  Public Sub Init(ByVal Mode As ModeEnum, ByVal N As Integer, Optional ByVal InitFlag As UInteger = 0)
    elementsN = N
    ' An upper bound of N+2 gives N+3 elements, 1027 for N=1024. That is room for the 513
    ' interleaved pairs (1026 doubles) a real transform of N samples needs.
    ReDim inArray(N + 2)
    ReDim outArray(N + 2)

    ' Pinning stops the garbage collector from moving the arrays, since the plan keeps their raw
    ' addresses and reuses them on every DoFFT.
    gcHandle1 = GCHandle.Alloc(inArray, GCHandleType.Pinned)
    gcHandle2 = GCHandle.Alloc(outArray, GCHandleType.Pinned)

    Dim pinAddr1 = gcHandle1.AddrOfPinnedObject()
    Dim pinAddr2 = gcHandle2.AddrOfPinnedObject()
    If Mode = ModeEnum.RealToComplex Then
      ' For ComplexToReal, inArray must hold the interleaved pairs, and outArray receives the N
      ' real samples.
      wPlan = fftw_plan_dft_r2c_1d(N, pinAddr1, pinAddr2, InitFlag)
    Else
      wPlan = fftw_plan_dft_c2r_1d(N, pinAddr1, pinAddr2, InitFlag)
    End If
  End Sub

  ''' <summary>
  ''' Init must have run first. The plan reads inArray as it stands and writes outArray in place.
  ''' </summary>
  Public Sub DoFFT()
    fftw_execute(wPlan)
  End Sub

  Public Shared Sub GlobalInit()
    If Initialized Then
      Exit Sub
    End If

    ' Plans a throwaway 1024-point transform with FFTW_ESTIMATE through the array-marshalling
    ' overload and destroys it at once. Those arrays are marshalled only for the call, so this
    ' plan is never executed.
    Dim N As Integer = 1024
    Dim p0 As IntPtr
    Dim Buf1(N * 2) As Double
    Dim Buf2(N * 2) As Double
    p0 = fftw_plan_dft_r2c_1d(N, Buf1, Buf2, flag_FFTW_ESTIMATE, N, N + 2)
    fftw_destroy_plan(p0)

    Initialized = True
  End Sub

#Region "IDisposable Support"
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      ' The plan refers to the pinned buffers, so it is destroyed before their handles are freed.
      fftw_destroy_plan(wPlan)

      gcHandle1.Free()
      gcHandle2.Free()

      inArray = Nothing
      outArray = Nothing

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
