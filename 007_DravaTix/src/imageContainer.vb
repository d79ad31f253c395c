Imports BriteRel

''' <summary>
''' Holds the four speaker icons of the master volume button: Image1 muted, Image2 low, Image3
''' medium and Image4 high volume. They are drawn here at 16 x 16 and ResizeToDPI redraws them at
''' the screen's scale.
''' </summary>
Public Class imageContainer
    Inherits System.ComponentModel.Component

    Public Image1 As Image
    Public Image2 As Image
    Public Image3 As Image
    Public Image4 As Image

    Public Sub New()
        DrawImages(16)
    End Sub

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        Me.New()
        Container.Add(Me)
    End Sub

    Public Sub ResizeToDPI()
        DrawImages(DPI.ScaleX(16))
    End Sub

    Private Sub DrawImages(ByVal Size As Integer)
        Image1 = DrawSpeaker(Size, 0)
        Image2 = DrawSpeaker(Size, 1)
        Image3 = DrawSpeaker(Size, 2)
        Image4 = DrawSpeaker(Size, 3)
    End Sub

    ''' <summary>
    ''' A speaker with Waves arcs in front of it; with no waves a red cross marks it muted.
    ''' </summary>
    Private Shared Function DrawSpeaker(ByVal Size As Integer, ByVal Waves As Integer) As Image
        Dim bmp As New Bitmap(Size, Size)
        Dim s As Single = Size / 16.0F
        Using g As Graphics = Graphics.FromImage(bmp)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.FillPolygon(Brushes.DimGray, New PointF() {New PointF(1 * s, 6 * s), New PointF(4 * s, 6 * s), New PointF(8 * s, 2 * s), New PointF(8 * s, 14 * s), New PointF(4 * s, 10 * s), New PointF(1 * s, 10 * s)})
            Using p As New Pen(Color.DimGray, Math.Max(1.0F, s))
                For i As Integer = 1 To Waves
                    Dim r As Single = (2 + 2 * i) * s
                    g.DrawArc(p, 8 * s - r, 8 * s - r, 2 * r, 2 * r, -45, 90)
                Next
            End Using
            If Waves = 0 Then
                Using p As New Pen(Color.Red, Math.Max(1.0F, 1.5F * s))
                    g.DrawLine(p, 10 * s, 5 * s, 15 * s, 11 * s)
                    g.DrawLine(p, 10 * s, 11 * s, 15 * s, 5 * s)
                End Using
            End If
        End Using
        Return bmp
    End Function

End Class
