' Previews a video file in a form through a DirectShow filter graph, behind ifrmVideoPreview.
' LoadVideo rebuilds the graph through initFilterGraph and BuildGraph, sends the audio to a null
' renderer and checks the duration and for a video stream. It then sizes the form and the video
' window to the video's aspect ratio and leaves the graph paused. ValidFile is set True only at
' the end of a successful LoadVideo, and it gates StartPlayback, StopPlayback, Seek and the resize
' handling. The graph is stopped and released before a new file is loaded or when the form closes.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DirectShowLib

Public Class frmVideoPreview
    Implements ifrmVideoPreview

    Private fg As FilterGraph
    Private ifg2 As IFilterGraph2
    Private imc As IMediaControl
    Private ime As IMediaEvent
    Private iSeek As IMediaSeeking
    Private nullAudioRender As IBaseFilter
    Private win As IVideoWindow
    Private wVideo As String

    Private VideoDuration As Long
    Private ValidFile As Boolean

    Const S_OK As Integer = 0

    ''' <summary>
    ''' DirectShow positions count 100-nanosecond units, so 10,000,000 units make one second.
    ''' </summary>
    Private Const Nanosecs As Integer = 10000000
    Private Ratio As Double = 1.0
    Private FactorIsX As Boolean

    Public wErrorString As String

    Public ReadOnly Property ErrorString As String Implements ifrmVideoPreview.ErrorString
        Get
            Return Me.wErrorString
        End Get
    End Property

    Public ReadOnly Property VideoFile As String Implements ifrmVideoPreview.VideoFile
        Get
            Return Me.wVideo
        End Get
    End Property

    ''' <summary>
    ''' Lets the graph build a full render path for the file. Any failed HRESULT returns False, and
    ''' only a successful render goes on to silence the audio.
    ''' </summary>
    Private Function BuildGraph(ByVal wFile As String) As Boolean

        Dim hr As Integer
        Try
            hr = ifg2.RenderFile(wFile, Nothing)
            DsError.ThrowExceptionForHR(hr)
        Catch ex As Exception
            Return False
        End Try

        AddNullAudioRenderer()

        Return True

    End Function

    ''' <summary>
    ''' The null renderer is created once for each graph. If no filter named "Default DirectSound
    ''' Device" is found, the graph is left as rendered.
    ''' </summary>
    Private Sub AddNullAudioRenderer()
        ' The null renderer is added once for each graph. initFilterGraph clears it, so every new
        ' graph gets its own.
        If Me.nullAudioRender Is Nothing Then
            Me.nullAudioRender = CType(New NullRenderer, IBaseFilter)
            Me.ifg2.AddFilter(Me.nullAudioRender, "Null renderer (audio)")
        End If

        Dim DefaultAudioDevice As IBaseFilter 'The default audio renderer
        Dim hr As Integer = Me.ifg2.FindFilterByName("Default DirectSound Device", DefaultAudioDevice)

        ' The pin feeding the default DirectSound renderer is reconnected to the null renderer
        ' with the same media type, and that renderer is then removed. The file's audio therefore
        ' goes to the null renderer instead of the sound device.
        If hr = 0 Then
            'Remember to disconnect all the audio devices that are not the "Default DirectSound Device" or you will hear
            'another audio device with the movie.
            Dim IPinRender As IPin = DsFindPin.ByDirection(DefaultAudioDevice, PinDirection.Input, 0)
            Dim IPinSourceDevice As IPin

            If IPinRender IsNot Nothing Then
                hr = IPinRender.ConnectedTo(IPinSourceDevice)
                DsError.ThrowExceptionForHR(hr)

                Dim type As New AMMediaType
                hr = IPinSourceDevice.ConnectionMediaType(type)

                IPinSourceDevice.Disconnect()
                IPinRender.Disconnect()

                'Reconnect the audio device to the null renderer.
                Dim audiopin As IPin = DsFindPin.ByDirection(Me.nullAudioRender, PinDirection.Input, 0)
                hr = IPinSourceDevice.Connect(audiopin, type)
                DsError.ThrowExceptionForHR(hr)
            End If
            Me.ifg2.RemoveFilter(DefaultAudioDevice)
        End If


    End Sub

    Private Sub OldNullRenderer()

    End Sub

    ''' <summary>
    ''' ValidFile is cleared first, so playback, seek and resize calls do nothing during a load or
    ''' after a failed one.
    ''' </summary>
    Public Function LoadVideo(ByVal wFile As String) As Boolean Implements ifrmVideoPreview.LoadVideo

        ValidFile = False
        initFilterGraph()
        If BuildGraph(wFile) = False Then Return False
        Me.iSeek = CType(Me.fg, IMediaSeeking)

        Dim hr As Integer


        ' The file is rejected when the graph can't report a duration or reports 0. Missing
        ' absolute seeking only sets a warning and doesn't stop the load.
        With Me.iSeek
            Dim p As AMSeekingSeekingCapabilities
            hr = .GetCapabilities(p)
            If (p And AMSeekingSeekingCapabilities.CanGetDuration) <> 0 Then
                If (p And AMSeekingSeekingCapabilities.CanSeekAbsolute) = 0 Then _
                   Me.wErrorString = "Video precision seeking might not be avialable"

                hr = .GetDuration(Me.VideoDuration)
                If Me.VideoDuration = 0 Then
                    Me.wErrorString = "Can't get video duration"
                    Return False
                End If
            Else
                Return False
            End If
        End With


        ' MediaDet scans the output streams and stops at the first one whose format is VideoInfo.
        ' It also keeps the longest stream length seen before that point.
        Dim m As New DirectShowLib.DES.MediaDet
        Dim med As DirectShowLib.DES.IMediaDet
        Dim dblLen As Double = 0.0
        med = CType(m, DirectShowLib.DES.IMediaDet)
        'Filename
        hr = med.put_Filename(wFile)
        DsError.ThrowExceptionForHR(hr)

        Dim VideoStream As Boolean
        If hr = 0 Then
            Dim numstreams As Integer
            '# of video streams
            Dim isvideo As Boolean = False
            hr = med.get_OutputStreams(numstreams)
            If hr = 0 Then
                For s As Integer = 0 To numstreams - 1
                    hr = med.put_CurrentStream(s)
                    If hr <> 0 Then Exit For

                    'medialength is the length of the longest stream
                    Dim dLen As Double
                    hr = med.get_StreamLength(dLen)
                    If hr = 0 Then If dLen > dblLen Then dblLen = dLen

                    Dim guid As Guid
                    med.get_StreamType(guid)
                    Dim mt As New DirectShowLib.AMMediaType
                    hr = med.get_StreamMediaType(mt)
                    If hr = 0 Then
                        Marshal.FreeCoTaskMem(mt.formatPtr)
                        If mt.formatType = DirectShowLib.FormatType.VideoInfo Then
                            VideoStream = True
                            Exit For
                        ElseIf mt.formatType = FormatType.WaveEx Then
                        End If
                    End If
                Next
            End If
        End If

        Marshal.ReleaseComObject(m)

        Me.win = CType(Me.fg, IVideoWindow)
        Me.win.put_Caption("Preview")

        Dim VideoWidth As Integer
        Me.win.get_Width(VideoWidth)

        Dim VideoHeight As Integer
        Me.win.get_Height(VideoHeight)

        ' When no VideoInfo stream is found, a nonzero size from the video window still counts as
        ' video.
        If VideoStream = False Then
            If VideoWidth = 0 And VideoHeight = 0 Then
                Me.wErrorString = "Can't get video resolution"
                Return False
            Else
                VideoStream = True
            End If
        End If

        ' The larger side of the video is fitted to the same side of the form's client area. For
        ' example, 1920x1080 in a client width of 480 gives a factor of 0.25 and a size of
        ' 480x270.
        Dim Factor As Double
        Me.FactorIsX = True
        If VideoHeight > VideoWidth Then
            Me.FactorIsX = False
        End If

        ' Ratio keeps the width-to-height ratio for later resizes, such as 1920 / 1080 = about
        ' 1.78.
        Me.Ratio = VideoWidth / VideoHeight

        If Me.FactorIsX Then
            Factor = Me.ClientRectangle.Width / VideoWidth
        Else
            Factor = Me.ClientRectangle.Height / VideoHeight
        End If

        VideoWidth = VideoWidth * Factor
        VideoHeight = VideoHeight * Factor


        Dim r As Size = Me.ClientSize
        r.Width = VideoWidth
        r.Height = VideoHeight

        Me.ClientSize = r

        Me.win.put_Width(VideoWidth)
        Me.win.put_Height(VideoHeight)

        Me.win.put_Left(0)
        Me.win.put_Top(0)

        ' The video window becomes a child of this form at 0,0, so it moves with the form.
        Me.win.put_Owner(Me.Handle)
        Me.win.put_WindowStyle(WindowStyle.Child)

        Me.ValidFile = VideoStream
        ' Running and then pausing leaves the graph paused and ready, so StartPlayback only needs
        ' to call Run and Seek can place it while stopped.
        Me.imc.Run()
        Me.imc.Pause()
        Return VideoStream

    End Function
    Private Sub ReleaseFilterGraph()

        If Me.fg IsNot Nothing Then
            Try
                Me.imc.Stop()

                Marshal.ReleaseComObject(Me.fg)
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Any previous graph is stopped and released, together with its null renderer, before a new
    ''' graph is created. The control and event interfaces are then taken from the new graph.
    ''' </summary>
    Private Sub initFilterGraph()
        If Me.fg IsNot Nothing Then
            Dim hr As Integer = Me.imc.Stop()
            DsError.ThrowExceptionForHR(hr)

            ' Release COM objects.
            Marshal.ReleaseComObject(Me.fg)
            If Me.nullAudioRender IsNot Nothing Then Marshal.ReleaseComObject(Me.nullAudioRender)
            Me.nullAudioRender = Nothing
        End If

        Me.fg = New FilterGraph
        Me.ifg2 = CType(Me.fg, IFilterGraph2)
        Me.imc = CType(Me.fg, IMediaControl)
        Me.ime = CType(Me.fg, IMediaEvent)
    End Sub

    Private Sub frmVideoPreview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ReleaseFilterGraph()
    End Sub

    Public Sub StartPlayback() Implements ifrmVideoPreview.StartPlayback
        If Me.ValidFile = False Then Return
        Me.imc.Run()
    End Sub

    Public Sub StopPlayback() Implements ifrmVideoPreview.StopPlayback
        If Me.ValidFile = False Then Return
        Me.imc.Pause()
    End Sub

    ''' <summary>
    ''' Seconds are turned into 100-ns units, so 2.5 s becomes 25,000,000. Only the start position
    ''' is set, and the stop position is left unchanged.
    ''' </summary>
    Public Sub Seek(ByVal NewPosSecs As Double) Implements ifrmVideoPreview.Seek
        If Not Me.ValidFile Then Return
        Dim hr As Integer = Me.iSeek.SetPositions(CLng(NewPosSecs * Nanosecs), AMSeekingSeekingFlags.AbsolutePositioning, Nothing, AMSeekingSeekingFlags.NoPositioning)
        DsError.ThrowExceptionForHR(hr)
    End Sub

    Private Sub frmVideoPreview_LocationChanged(sender As Object, e As System.EventArgs) Handles Me.LocationChanged
        If Me.ValidFile = False Then Return
    End Sub

    ''' <summary>
    ''' Fits the video window inside the new client area at the ratio saved by LoadVideo. The
    ''' video's main side takes the full client size, and the window shrinks if the other side would
    ''' overflow.
    ''' </summary>
    Private Sub frmVideoPreview_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Me.ValidFile = False Then Return
        Dim VideoWidth As Integer = Me.ClientRectangle.Width
        Dim VideoHeight As Integer = Me.ClientRectangle.Height
        Dim Factor As Double

        If Me.FactorIsX Then
            Factor = CDbl(Me.ClientRectangle.Width) / CDbl(VideoWidth)
            VideoHeight = VideoWidth / Me.Ratio

            If VideoHeight > Me.ClientRectangle.Height Then
                VideoHeight = Me.ClientRectangle.Height
                VideoWidth = Me.Ratio * VideoHeight
            End If
        Else
            Factor = CDbl(Me.ClientRectangle.Height) / CDbl(VideoHeight)
            VideoWidth = Me.Ratio * VideoHeight

            If VideoWidth > Me.ClientRectangle.Width Then
                VideoWidth = Me.ClientRectangle.Width
                VideoHeight = VideoWidth / Me.Ratio
            End If
        End If

        VideoWidth = VideoWidth * Factor
        VideoHeight = VideoHeight * Factor

        Me.win.put_Width(VideoWidth)
        Me.win.put_Height(VideoHeight)
    End Sub

End Class
