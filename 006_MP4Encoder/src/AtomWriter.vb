' Builds a tree of MP4-style atoms, each written as a big-endian 32-bit length, a four-character
' name and its data bytes. Nodes holds the top level, and each Node nests ChildNodes and works out
' its Length recursively. Subclasses fill the protected Data buffer through write helpers that
' share Data_WritePos, then WriteToStream writes the header and data using the util helpers.
Imports System.IO
Public Class AtomWriter
    Public Nodes As List(Of Node) = New List(Of Node)

    Public Class Node
        Public Name As String
        Protected Data() As Byte
        Protected Data_WritePos As Integer

        Public ChildNodes As List(Of Node) = New List(Of Node)
        ''' <summary>
        ''' The size counts the 8-byte header, the node's own data and each child's full Length, so
        ''' a node with 12 data bytes and one child of Length 16 reports 36.
        ''' </summary>
        Public Overridable ReadOnly Property Length() As UInt32
            Get
                Dim DtaLen As Integer
                Dim ChildLen As Integer
                If Not Data Is Nothing Then DtaLen = Data.Length
                For Each ChildNode As Node In ChildNodes
                    ChildLen += ChildNode.Length
                Next
                DtaLen += ChildLen + 8 'DATA + 8 bytes (LENGTH & FOURCC NAME)
                Return CUInt(DtaLen)
            End Get
        End Property

        ''' <summary>
        ''' Empty here; subclasses may override it.
        ''' </summary>
        Public Overridable Sub ConvertData()

        End Sub

        ''' <summary>
        ''' Writes one byte per character starting at Data_WritePos, then moves the position forward
        ''' by the text length; Data must already be allocated large enough.
        ''' </summary>
        Protected Sub WriteStringToByteArray(ByVal Text As String)
            Dim SavDataWritePos As Integer = Data_WritePos
            For tIdx As Integer = 0 To Text.Length - 1
                Data(tIdx + SavDataWritePos) = CByte(Strings.Asc(Text.Chars(tIdx)))
            Next
            Data_WritePos += Text.Length
        End Sub
        ''' <summary>
        ''' Stores the value big-endian, so 258 becomes the bytes 00 00 01 02, and moves the write
        ''' position forward by 4.
        ''' </summary>
        Protected Sub WriteInt32ToByteArray(ByVal wInt As Integer)
            Dim SavDataWritePos As Integer = Data_WritePos
            Data(SavDataWritePos + 3) = CByte(wInt And 255L)
            Data(SavDataWritePos + 2) = CByte((wInt >> 8) And 255L)
            Data(SavDataWritePos + 1) = CByte((wInt >> 16) And 255L)
            Data(SavDataWritePos + 0) = CByte((wInt >> 24) And 255L)

            Data_WritePos += 4
        End Sub
        Protected Sub Debug_PrintDataArray()
            Dim DbgStr As String = ""
            For tIdx As Integer = 0 To Me.Data.Length - 1
                Dim bVal As Integer = Me.Data(tIdx)
                ' Bytes below 32 print as spaces so the dump stays readable.
                If bVal < 32 Then bVal = 32
                DbgStr += Chr(bVal)
            Next
            Debug.Print(DbgStr)
        End Sub
        Public Overridable Function GetData(ByRef wData() As Byte) As Boolean
            If Not Data Is Nothing Then
                wData = Data
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Writes only this node's length, name and Data, in that order; this method does not write
        ''' ChildNodes.
        ''' </summary>
        Public Overridable Function WriteToStream(ByVal wStream As FileStream) As Boolean
            'write node length
            util.WriteUInt32ToStream(wStream, Length)
            'write ANSI name
            util.WriteANSIStringToStream(wStream, Name)
            'write data (if any)
            If Not Data Is Nothing Then wStream.Write(Data, 0, Data.Count)
            Return True
        End Function
    End Class

    Public Class util
        Public Shared Function GetUInt32UTCTime() As UInt32
            Dim EpochTime As New DateTime(1904, 1, 1)
            Dim TimeSinceEpoch As Int64
            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 on the next line gives
            ' whole seconds since the epoch built above.
            TimeSinceEpoch = DateTime.UtcNow.Ticks - EpochTime.Ticks
            TimeSinceEpoch = TimeSinceEpoch \ 10000000

            Return CUInt(TimeSinceEpoch)
        End Function

        ''' <summary>
        ''' BitConverter returns bytes in machine order, so writing indexes 3 down to 0 gives
        ''' big-endian output on little-endian machines.
        ''' </summary>
        Public Shared Sub WriteUInt32ToStream(ByVal wStream As FileStream, ByVal value As UInt32)
            Dim ByteArr() As Byte = BitConverter.GetBytes(value)
            wStream.WriteByte(ByteArr(3))
            wStream.WriteByte(ByteArr(2))
            wStream.WriteByte(ByteArr(1))
            wStream.WriteByte(ByteArr(0))
        End Sub
        Public Shared Sub WriteANSIStringToStream(ByVal wStream As FileStream, ByVal AnsiStr As String)
            For tIdx As Integer = 0 To AnsiStr.Length - 1
                wStream.WriteByte(CByte(Strings.Asc(AnsiStr.Chars(tIdx))))
            Next
        End Sub

        ''' <summary>
        ''' Reverses the byte order, turning &amp;H11223344 into &amp;H44332211.
        ''' </summary>
        Public Shared Function toUInt32(ByVal wVal As UInt32) As UInt32
            Dim b0 As UInt32 = wVal And &HFFUL
            Dim b1 As UInt32 = (wVal >> 8) And &HFFUL
            Dim b2 As UInt32 = (wVal >> 16) And &HFFUL
            Dim b3 As UInt32 = (wVal >> 24) And &HFFUL

            Dim tVal As UInt64 = (b0 << 24) + (b1 << 16) + (b2 << 8) + (b3 << 0)
            Return Convert.ToUInt32(tVal)
        End Function
        ''' <summary>
        ''' Swaps the two bytes, so &amp;H1234 becomes &amp;H3412.
        ''' </summary>
        Public Shared Function toUInt16(ByVal wVal As UInt16) As UInt16
            Dim b0 As UInt32 = wVal And &HFF
            Dim b1 As UInt32 = (wVal >> 8) And &HFF

            Dim tVal As UInt64 = (b0 << 8) + (b1 << 0)
            Return Convert.ToUInt16(tVal)
        End Function
    End Class
End Class
