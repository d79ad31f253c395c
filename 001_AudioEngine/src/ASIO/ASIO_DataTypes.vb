Namespace ASIO
Public Structure AsioTimeInfo
    Dim speed As Double                        ' absolute speed (1. = nominal)
    Dim systemTime As ASIOTimeStamp            ' system time related to samplePosition, in nanoseconds
    ' on Windows,must be derived from timeGetTime()
    Dim samplePosition As ASIOSamples
    Dim sampleRate As Double                  ' current rate
    Dim flags As UInteger
    Dim zreserved1, zreserved2, zreserved3 As Integer                         ' must be 0
End Structure

''' <summary>
''' A 64-bit value split into halves: hi * 2^32 + low, e.g. hi 1, low 0 is 4294967296.
''' </summary>
Public Structure ASIOTimeStamp
    Dim hi As UInteger
    Dim low As UInteger
End Structure


Public Structure ASIOSamples
    Dim hi As UInteger
    Dim low As UInteger
End Structure

''' <summary>
''' buffer1 and buffer2 are the two halves of the ASIO double buffer for this channel.
''' </summary>
Public Structure ASIOBufferInfo
    Dim isInput As Integer
    Dim channelNum As Integer
    Dim buffer1 As IntPtr
    Dim buffer2 As IntPtr
End Structure

Public Structure ASIOTime
    Dim zreserved1, zreserved2, zreserved3, zreserved4 As Integer                    ' must be 0
    Dim timeInfo As AsioTimeInfo
    Dim timeCode As ASIOTimeCode
End Structure

''' <summary>Sample formats of ASIO channel buffers (values of the ASIO interface); LSB = little-endian.</summary>
Public Enum ASIOSampleType As Integer
    ASIOSTInt16LSB = 16
    ASIOSTInt24LSB = 17
    ASIOSTInt32LSB = 18
    ASIOSTFloat32LSB = 19
End Enum

Public Structure ASIOTimeCode
    Dim speed As Double
    Dim timeCodeSamples As ASIOSamples
    Dim flags As UInteger
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=64)> Dim future() As Byte
End Structure

End Namespace
