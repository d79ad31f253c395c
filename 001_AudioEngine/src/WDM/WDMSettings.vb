' Holds WDM output settings: device name, volume and buffer multiplier.
Namespace WDM
Public Class WDMSettings
    Public DeviceName As String = ""
    Public Volume As Double = 1.0
    Public BufferMul As Integer = 4
End Class
End Namespace
