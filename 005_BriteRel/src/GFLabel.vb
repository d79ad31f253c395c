''' <summary>
''' A line of text. It draws nothing else, but passes its mouse events on, so strips can treat a
''' label as part of whatever it names.
''' </summary>
Public Class GFLabel
    Inherits GFControlClass

    Public Text As String = ""
    Public Font As Font = New Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Pixel)
    Public TextAlign As ContentAlignment = ContentAlignment.MiddleLeft

    Public Sub New()
    End Sub

    Public Sub New(ByVal Text As String)
        Me.Text = Text
    End Sub

    Public Sub New(ByVal Text As String, ByVal TextAlign As ContentAlignment)
        Me.Text = Text
        Me.TextAlign = TextAlign
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Using Fmt As StringFormat = AlignedFormat(TextAlign)
            e.Graphics.DrawString(Text, Font, If(Enabled, Brushes.Black, Brushes.Gray), Rect, Fmt)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' A one-line StringFormat for a ContentAlignment; text that does not fit ends in an ellipsis.
    ''' </summary>
    Friend Shared Function AlignedFormat(ByVal Align As ContentAlignment) As StringFormat
        Dim Fmt As New StringFormat(StringFormatFlags.NoWrap)
        Fmt.Trimming = StringTrimming.EllipsisCharacter
        Select Case Align
            Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                Fmt.Alignment = StringAlignment.Near
            Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                Fmt.Alignment = StringAlignment.Center
            Case Else
                Fmt.Alignment = StringAlignment.Far
        End Select
        Select Case Align
            Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                Fmt.LineAlignment = StringAlignment.Near
            Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                Fmt.LineAlignment = StringAlignment.Center
            Case Else
                Fmt.LineAlignment = StringAlignment.Far
        End Select
        Return Fmt
    End Function

End Class
