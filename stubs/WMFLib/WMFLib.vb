' Stand-in for WMFLib, the wrapper library of Windows Media Foundation (Windows only, not served).
' Only the members that the main program's libraries call are here. The player control reads the
' video's size and length with Debian's ffprobe and plays blank frames of that size for that long
' (no picture, no sound): clsWMF.ReadyToUse answers whether ffprobe runs.
Imports System.Drawing
Imports System.Windows.Forms

Public Class clsWMF
    Private Shared wReady As Boolean?

    ''' <summary>Whether the player can be used (started first when Startup is True).</summary>
    Public Function ReadyToUse(ByVal Startup As Boolean) As Boolean
        If Not wReady.HasValue Then wReady = wmfPlayer.Probe("-version", Nothing)
        Return CBool(wReady)
    End Function
End Class

''' <summary>The video player control of the WMF forms: blank frames at the video's size, for its length.</summary>
Public Class wmfPlayer
    Inherits UserControl

    Private Const E_FAIL As Integer = &H80004005
    Private Const ControlBarHeight As Integer = 16
    Private wLastHR As Integer
    Private wVideoSize As Size
    Private wLengthSecs As Double
    Private wPositionSecs As Double
    ''' <summary>Position and time when the playback started; the position runs on with the clock.</summary>
    Private wPlayStartSecs As Double
    Private wPlayClock As Diagnostics.Stopwatch
    Private WithEvents PlayTimer As New Timer With {.Interval = 40}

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

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = Color.Black
    End Sub

    ''' <summary>Runs ffprobe with Arguments; Output gets what it writes. False when it can't run or fails.</summary>
    Friend Shared Function Probe(ByVal Arguments As String, ByRef Output As String) As Boolean
        Try
            Using p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("ffprobe", Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True})
                Output = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return p.ExitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function LoadFile(ByVal FilePath As String) As Boolean
        Me.Stop()
        Dim wOut As String = ""
        Dim wValues() As String = Nothing
        If Probe("-v error -select_streams v:0 -show_entries stream=width,height:format=duration -of default=nw=1:nk=1 """ & FilePath & """", wOut) Then
            wValues = wOut.Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
        End If
        Dim wWidth, wHeight As Integer, wLength As Double
        If wValues Is Nothing OrElse wValues.Length < 3 OrElse Not Integer.TryParse(wValues(0), wWidth) OrElse Not Integer.TryParse(wValues(1), wHeight) _
           OrElse Not Double.TryParse(wValues(2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, wLength) Then
            wLastHR = E_FAIL
            Return False
        End If
        wLastHR = 0
        wVideoSize = New Size(wWidth, wHeight)
        wLengthSecs = wLength
        wPositionSecs = 0
        _VideoFilePath = FilePath
        Invalidate()
        Return True
    End Function

    Public Sub Seek(ByVal PositionSecs As Double, ByVal Play As Boolean)
        wPositionSecs = Math.Max(0, Math.Min(PositionSecs, wLengthSecs))
        If PlayTimer.Enabled Then wPlayStartSecs = wPositionSecs : wPlayClock.Restart()
        Invalidate()
        If Play Then Me.Play()
    End Sub

    Public Sub Play()
        If _VideoFilePath = "" OrElse PlayTimer.Enabled Then Return
        wPlayStartSecs = wPositionSecs
        wPlayClock = Diagnostics.Stopwatch.StartNew()
        PlayTimer.Start()
    End Sub

    Public Sub [Stop]()
        PlayTimer.Stop()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then PlayTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub PlayTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles PlayTimer.Tick
        wPositionSecs = wPlayStartSecs + wPlayClock.Elapsed.TotalSeconds
        If wPositionSecs >= wLengthSecs Then wPositionSecs = wLengthSecs : PlayTimer.Stop()
        Invalidate()
    End Sub

    Public Function GetLastHR() As Integer
        Return wLastHR
    End Function
    Public Function GetLastHRText() As String
        Return If(wLastHR = 0, "", "The file holds no video stream that ffprobe reads")
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim wArea As Rectangle = ClientRectangle
        If ShowControlBar Then wArea.Height -= ControlBarHeight
        Dim wFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Alignment = If(TextCenter, StringAlignment.Center, StringAlignment.Near)}
        If _VideoFilePath = "" OrElse wVideoSize.Width <= 0 OrElse wVideoSize.Height <= 0 Then
            Using wBrush As New SolidBrush(ForeColor)
                e.Graphics.DrawString(DisplayText, TextFont, wBrush, wArea, wFormat)
            End Using
            Return
        End If
        ' The blank frame keeps the video's aspect ratio, centred in the control.
        Dim wScale As Double = Math.Min(wArea.Width / wVideoSize.Width, wArea.Height / wVideoSize.Height)
        Dim wFrame As New Rectangle(0, 0, CInt(wVideoSize.Width * wScale), CInt(wVideoSize.Height * wScale))
        wFrame.Offset((wArea.Width - wFrame.Width) \ 2, (wArea.Height - wFrame.Height) \ 2)
        e.Graphics.FillRectangle(Brushes.DimGray, wFrame)
        e.Graphics.DrawString(TimeSpan.FromSeconds(wPositionSecs).ToString("m\:ss\.f") & " / " & TimeSpan.FromSeconds(wLengthSecs).ToString("m\:ss\.f"),
                              Font, Brushes.White, wFrame, wFormat)
        If ShowControlBar AndAlso wLengthSecs > 0 Then
            e.Graphics.FillRectangle(Brushes.SteelBlue, 0, wArea.Bottom + 4, CInt(ClientSize.Width * wPositionSecs / wLengthSecs), ControlBarHeight - 8)
        End If
    End Sub

    ''' <summary>A click on the control bar seeks; a click on the picture pauses or plays when PauseOnClick.</summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        If ShowControlBar AndAlso e.Y >= ClientSize.Height - ControlBarHeight Then
            Seek(wLengthSecs * e.X / Math.Max(1, ClientSize.Width), PlayTimer.Enabled)
        ElseIf PauseOnClick Then
            If PlayTimer.Enabled Then Me.Stop() Else Play()
        End If
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        If AllowDragDrop AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub

    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        If AllowDragDrop AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
            RaiseEvent FileDragDropped(CType(e.Data.GetData(DataFormats.FileDrop), String())(0))
        End If
    End Sub

End Class
