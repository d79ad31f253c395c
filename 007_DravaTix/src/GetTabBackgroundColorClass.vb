' Finds the visual-style fill color of tab pages so a control can paint a matching background.
' When themes are off, the TAB theme data cannot be opened, the color query fails or anything
' throws, it falls back to SystemColors.Control. GetTabBackColor picks theme part 11 when desktop
' composition is on and 10 otherwise, then opens the theme data for the given window, reads the
' color and closes the handle on both outcomes.
Imports System.Runtime.InteropServices


Public Class GetTabBackgroundColorClass

  ''' <summary>
  ''' Pack 1 lays the three bytes out in COLORREF order, red in the lowest byte, then green, then
  ''' blue.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential, Pack:=1)> _
  Structure COLORREF
    Dim R As Byte
    Dim G As Byte
    Dim B As Byte
    Public Overrides Function ToString() As String
      Return String.Format("({0},{1},{2})", R, G, B)
    End Function
  End Structure

  <DllImport("uxtheme", ExactSpelling:=True)> _
  Public Shared Function IsThemeActive() As Integer
  End Function
  <DllImport("UxTheme.dll", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.StdCall)> _
  Public Shared Function OpenThemeData(ByVal hwnd As IntPtr, ByVal pszClassList As String) As IntPtr
  End Function
  <DllImport("UxTheme.dll", CallingConvention:=CallingConvention.StdCall)> _
  Public Shared Function CloseThemeData(ByVal hTheme As IntPtr) As Integer
  End Function
  <DllImport("UxTheme.dll", ExactSpelling:=True, CallingConvention:=CallingConvention.StdCall)> _
  Public Shared Function GetThemeColor(ByVal hTheme As IntPtr, _
              ByVal iPartID As Integer, ByVal iStateId As Integer, _
              ByVal iPropId As Integer, ByRef pColor As COLORREF) As Integer
  End Function

  <DllImport("dwmapi.dll")> _
  Private Shared Function DwmIsCompositionEnabled(ByRef enabled As Boolean) As Integer
  End Function

  Public Shared Function GetTabBackColor(ByVal Hwnd As System.IntPtr) As Drawing.Color


    Try
      If (0 <> IsThemeActive()) Then
        Dim col As COLORREF
        Dim Result As Integer
        Dim Theme As IntPtr
        Dim TabPageIndex As Integer = 11
        ' Check for Aero...
        Try
          Dim enabled As Boolean
          ' A failing HRESULT or composition being off both select part 10. The Catch also covers
          ' dwmapi.dll not loading.
          If 0 <> DwmIsCompositionEnabled(enabled) OrElse Not enabled Then
            TabPageIndex = 10
          End If
        Catch
          TabPageIndex = 10
        End Try

        Theme = OpenThemeData(Hwnd, "TAB")


        ' A zero handle means no TAB theme data exists for this window.
        If Theme.ToInt64 <> 0 Then
          Result = GetThemeColor(Theme, TabPageIndex, 0, 3802, col)
          ' 3802: TMT.FillColorHINT, 201: TMT.BUTTONFACE
          If Result = 0 Then
            CloseThemeData(Theme)
            ' Zero is S_OK. Alpha is forced to 255, so the color is always opaque.
            Return Drawing.Color.FromArgb(255, col.R, col.G, col.B)
          Else
            CloseThemeData(Theme)
          End If
        End If

      End If
      Return Drawing.SystemColors.Control

    Catch ex As Exception
      Return Drawing.SystemColors.Control
    End Try

  End Function

End Class
