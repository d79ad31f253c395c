''' <summary>
''' Converts 96-DPI layout pixels to the screen's pixels and back. The screen DPI is read once; where
''' no screen can be asked it is taken as 96, which makes every conversion the identity.
''' </summary>
Public NotInheritable Class DPI

    Private Shared wDpiX As Single
    Private Shared wDpiY As Single

    Private Shared Sub ReadDpi()
        If wDpiX > 0 Then Exit Sub
        Try
            Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
                wDpiX = g.DpiX
                wDpiY = g.DpiY
            End Using
        Catch ex As Exception
        End Try
        If wDpiX <= 0 OrElse wDpiY <= 0 Then
            wDpiX = 96
            wDpiY = 96
        End If
    End Sub

    Public Shared Function GetDpiX() As Single
        ReadDpi()
        Return wDpiX
    End Function

    Public Shared Function GetDpiY() As Single
        ReadDpi()
        Return wDpiY
    End Function

    Public Shared Function ScaleX(ByVal Value As Double) As Integer
        Return CInt(Value * GetDpiX() / 96)
    End Function

    Public Shared Function ScaleY(ByVal Value As Double) As Integer
        Return CInt(Value * GetDpiY() / 96)
    End Function

    Public Shared Function ScaleX_Float(ByVal Value As Double) As Double
        Return Value * GetDpiX() / 96
    End Function

    Public Shared Function UnScaleY(ByVal Value As Double) As Integer
        Return CInt(Value * 96 / GetDpiY())
    End Function

End Class
