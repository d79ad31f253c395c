''' <summary>
''' Previews video through the WmfPlayer1 control, passing each ifrmVideoPreview call straight to
''' it. When a load fails, the control's last HRESULT text becomes ErrorString. The file path
''' reported by VideoFile comes from the control, and unlike the DirectShow preview, calls are not
''' blocked when no file has loaded.
''' </summary>
Public Class frmVideoPreviewWMF
    Implements ifrmVideoPreview

    Private wErrorString As String

    Public ReadOnly Property ErrorString As String Implements ifrmVideoPreview.ErrorString
        Get
            Return Me.wErrorString
        End Get
    End Property

    Public Function LoadVideo(ByVal wFile As String) As Boolean Implements ifrmVideoPreview.LoadVideo
        Dim r As Boolean = Me.WmfPlayer1.LoadFile(wFile)
        If r = False Then Me.wErrorString = Me.WmfPlayer1.GetLastHRText
        Return r
    End Function

    Public Sub Seek(ByVal NewPosSecs As Double) Implements ifrmVideoPreview.Seek
        Me.WmfPlayer1.Seek(NewPosSecs, False)
    End Sub

    Public Sub StartPlayback() Implements ifrmVideoPreview.StartPlayback
        Me.WmfPlayer1.Play()
    End Sub

    Public Sub StopPlayback() Implements ifrmVideoPreview.StopPlayback
        Me.WmfPlayer1.Stop()
    End Sub

    Public ReadOnly Property VideoFile As String Implements ifrmVideoPreview.VideoFile
        Get
            Return Me.WmfPlayer1.VideoFilePath
        End Get
    End Property


End Class
