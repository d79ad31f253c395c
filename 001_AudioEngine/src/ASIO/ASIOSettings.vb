' Holds the ASIO driver name setting, with a built-in default.
Namespace ASIO
Public Class ASIOSettings
    Public DriverName As String = "ASIO4ALL v2"
End Class
End Namespace
