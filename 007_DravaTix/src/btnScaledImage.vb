' Button that keeps an original image and shows a copy redrawn to ImageWidth by ImageHeight with
' bicubic interpolation. Setting the image or either dimension reruns ScaleImage, which replaces
' the displayed bitmap. The inherited Image property is shadowed so that assignments also go
' through scaling. The control disposes both the original it was given and its own scaled copy.
Imports System.ComponentModel

<ToolboxBitmap(GetType(Button))> _
Public Class btnScaledImage
    Inherits Windows.Forms.Button
    Private wImage As Image
    Private wWidth, wHeight As Integer

    <Description("Image scaled and used by control")> _
    Public Property ImageScaled() As Image
        Get
            Return wImage
        End Get
        Set(ByVal Value As Image)
            ' Assigning a different image disposes the previous original, so callers must not keep
            ' using an image they replaced.
            If wImage IsNot Nothing AndAlso wImage IsNot Value Then
                wImage.Dispose()
                wImage = Nothing
            End If
            wImage = Value
            ScaleImage()
        End Set
    End Property

    Public Property ImageWidth() As Integer
        Get
            Return wWidth
        End Get
        Set(ByVal Value As Integer)
            wWidth = Value
            ScaleImage()
        End Set
    End Property

    Public Property ImageHeight() As Integer
        Get
            Return wHeight
        End Get
        Set(ByVal Value As Integer)
            wHeight = Value
            ScaleImage()
        End Set
    End Property

    Private Sub ScaleImage()
        ' A dimension below 2 or no image leaves the button showing nothing.
        If wWidth < 2 OrElse wHeight < 2 OrElse wImage Is Nothing Then
            MyBase.Image = Nothing
            Exit Sub
        End If
        ' The previous scaled bitmap is freed before its replacement is created, so only one copy
        ' is kept.
        FreeScaledImage()
        Dim wBitmap As New Bitmap(wWidth, wHeight, Imaging.PixelFormat.Format32bppArgb)
        Dim wGraphics As Graphics = Graphics.FromImage(wBitmap)
        wGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        wGraphics.DrawImage(wImage, New Rectangle(0, 0, wWidth, wHeight))
        wGraphics.Dispose()
        wGraphics = Nothing
        ScaledImage = wBitmap
        MyBase.Image = ScaledImage
    End Sub

    Private ScaledImage As Image
    Private Sub FreeScaledImage()
        If ScaledImage IsNot Nothing Then
            ScaledImage.Dispose()
            ScaledImage = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Hidden from the designer and redirected to ImageScaled, so code that sets Image still gets
    ''' the scaled display and the getter returns the unscaled original.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> _
    Public Overloads Property Image() As Image
        Get
            Return wImage
        End Get
        Set(ByVal value As Image)
            ImageScaled = value
        End Set
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The scaled copy is freed in both dispose paths; the original is freed only when
        ' disposing is true.
        FreeScaledImage()
        If disposing AndAlso wImage IsNot Nothing Then
            wImage.Dispose()
            wImage = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
