''' <summary>
''' Builds a cursor from a stock one with a small copy mark beside the arrow: a box, a plus sign,
''' or both. Used for the arrow shown while Ctrl-copying clips.
''' </summary>
Public Class CursorCreator

    Public Function CreateCursor(ByVal BaseCursor As Cursor, ByVal DrawBox As Boolean, ByVal DrawPlus As Boolean) As Cursor
        Dim size As Size = BaseCursor.Size
        If size.Width < 32 Then size = New Size(32, 32)
        Using bmp As New Bitmap(size.Width, size.Height, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Transparent)
                BaseCursor.Draw(g, New Rectangle(Point.Empty, BaseCursor.Size))
                ' The mark sits below and right of the arrow tip.
                Dim box As New Rectangle(size.Width \ 2, size.Height \ 2, size.Width \ 3, size.Height \ 3)
                If DrawBox Then
                    g.FillRectangle(Brushes.White, box)
                    g.DrawRectangle(Pens.Black, box)
                End If
                If DrawPlus Then
                    Dim cx As Integer = box.X + box.Width \ 2
                    Dim cy As Integer = box.Y + box.Height \ 2
                    g.DrawLine(Pens.Black, cx, box.Y + 2, cx, box.Bottom - 2)
                    g.DrawLine(Pens.Black, box.X + 2, cy, box.Right - 2, cy)
                End If
            End Using
            Return New Cursor(bmp.GetHicon())
        End Using
    End Function

End Class
