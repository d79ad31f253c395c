Imports System.IO

''' <summary>
''' Builds a cursor from a stock one with a small copy mark beside the arrow: a box, a plus sign,
''' or both. Used for the arrow shown while Ctrl-copying clips. The image goes through a .cur file
''' in memory (32-bit colour with its AND mask), which every Cursor(Stream) can read.
''' </summary>
Public Class CursorCreator

    Public Function CreateCursor(ByVal BaseCursor As Cursor, ByVal DrawBox As Boolean, ByVal DrawPlus As Boolean) As Cursor
        Const Side As Integer = 32
        Using bmp As New Bitmap(Side, Side, Imaging.PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.Transparent)
                BaseCursor.Draw(g, New Rectangle(0, 0, Side, Side))
                ' The mark sits below and right of the arrow tip.
                Dim box As New Rectangle(Side \ 2, Side \ 2, Side \ 3, Side \ 3)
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
            Return New Cursor(New MemoryStream(pvCursorFile(bmp, BaseCursor.HotSpot)))
        End Using
    End Function

    ''' <summary>
    ''' One-image .cur file: directory, entry (hot spot in place of planes/bit count), bitmap header
    ''' (height doubled for the mask), colour rows bottom-up, then the AND mask (1 = transparent).
    ''' </summary>
    Private Function pvCursorFile(ByVal bmp As Bitmap, ByVal HotSpot As Point) As Byte()
        Dim Side As Integer = bmp.Width
        Dim MaskStride As Integer = ((Side + 31) \ 32) * 4
        Dim ImageBytes As Integer = 40 + Side * Side * 4 + MaskStride * Side
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(0S) : w.Write(2S) : w.Write(1S)
            w.Write(CByte(Side)) : w.Write(CByte(Side)) : w.Write(CByte(0)) : w.Write(CByte(0))
            w.Write(CShort(HotSpot.X)) : w.Write(CShort(HotSpot.Y)) : w.Write(ImageBytes) : w.Write(22)
            w.Write(40) : w.Write(Side) : w.Write(Side * 2) : w.Write(1S) : w.Write(32S)
            w.Write(0) : w.Write(Side * Side * 4) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
            For y As Integer = Side - 1 To 0 Step -1
                For x As Integer = 0 To Side - 1
                    w.Write(bmp.GetPixel(x, y).ToArgb())
                Next
            Next
            For y As Integer = Side - 1 To 0 Step -1
                Dim Row(MaskStride - 1) As Byte
                For x As Integer = 0 To Side - 1
                    If bmp.GetPixel(x, y).A < 128 Then Row(x \ 8) = Row(x \ 8) Or CByte(&H80 >> (x Mod 8))
                Next
                w.Write(Row)
            Next
            Return ms.ToArray()
        End Using
    End Function

End Class
