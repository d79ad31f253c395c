''' <summary>
''' The palette of channel title colours. A channel stores only an index into it; any index is
''' wrapped into the palette.
''' </summary>
Public Class GFColor

    ''' <summary>
    ''' The title bar colour. Strips draw their background 50 darker on each channel.
    ''' </summary>
    Public Color2 As Color

    Private Shared ReadOnly Palette() As Color = {
        Color.FromArgb(196, 196, 204), Color.FromArgb(150, 178, 222), Color.FromArgb(150, 206, 166),
        Color.FromArgb(228, 196, 138), Color.FromArgb(222, 156, 156), Color.FromArgb(186, 162, 218),
        Color.FromArgb(142, 206, 210), Color.FromArgb(214, 176, 206)}

    Private Sub New(ByVal Color2 As Color)
        Me.Color2 = Color2
    End Sub

    Public Shared Function GetColorObj(ByVal Index As Integer) As GFColor
        Dim N As Integer = Index Mod Palette.Length
        If N < 0 Then N += Palette.Length
        Return New GFColor(Palette(N))
    End Function

End Class

Public NotInheritable Class ColorsUtil

    ''' <summary>
    ''' The source alpha is kept. Each channel is clamped, so adding 100 to 200 gives 255.
    ''' </summary>
    Public Shared Function AddRGB(ByVal Color As Color, ByVal addR As Integer, ByVal addG As Integer, ByVal addB As Integer) As Color
        Dim r As Integer = Math.Min(255, Math.Max(0, Color.R + addR))
        Dim g As Integer = Math.Min(255, Math.Max(0, Color.G + addG))
        Dim b As Integer = Math.Min(255, Math.Max(0, Color.B + addB))
        Return System.Drawing.Color.FromArgb(CInt(Color.A), r, g, b)
    End Function

End Class
