' Stand-in for WMFLib, the wrapper library of Windows Media Foundation (Windows only, not served).
' Only the members that the main program's libraries call are here. Media Foundation can't be had,
' so clsWMF.ReadyToUse answers False and the callers take their DirectShow path; the player control
' loads no file and reports why. Its FileDragDropped event is never raised.
Imports System.Drawing
Imports System.Windows.Forms

Public Class clsWMF
    ''' <summary>Whether Media Foundation can be used (started first when Startup is True).</summary>
    Public Function ReadyToUse(ByVal Startup As Boolean) As Boolean
        Return False
    End Function
End Class

''' <summary>The video player control of the WMF forms: a blank control that plays nothing.</summary>
Public Class wmfPlayer
    Inherits UserControl

    Private Const E_NOTIMPL As Integer = &H80004001
    Private wLastHR As Integer

    Public Event FileDragDropped(ByVal filePath As String)

    Public Property AllowDragDrop As Boolean
    Public Property DisplayText As String = ""
    Public Property EnableAudio As Boolean
    Public Property PauseOnClick As Boolean
    Public Property SeekToStartOnLoad As Boolean
    Public Property ShowControlBar As Boolean
    Public Property TextCenter As Boolean
    Public Property TextFont As Font = Me.Font
    Public Property Volume As Double
    Public ReadOnly Property VideoFilePath As String = ""

    Public Function LoadFile(ByVal FilePath As String) As Boolean
        wLastHR = E_NOTIMPL
        Return False
    End Function
    Public Sub Seek(ByVal PositionSecs As Double, ByVal Play As Boolean)
    End Sub
    Public Sub Play()
    End Sub
    Public Sub [Stop]()
    End Sub
    Public Function GetLastHR() As Integer
        Return wLastHR
    End Function
    Public Function GetLastHRText() As String
        Return If(wLastHR = E_NOTIMPL, "Windows Media Foundation is not available", "")
    End Function

End Class
