Imports System.Runtime.InteropServices

Module AudioDataConversion

    ''' <summary>
    ''' Used to Align a value to the BitResolution (e.g. 4 or 2 bytes for 32 and 16 bit resolution)
    ''' </summary>
    ''' <param name="ByteLength">Length in bytes</param>
    ''' <param name="BitResolution">Resolution bits in bit to check against</param>
    ''' <returns>adjusted length</returns>
    ''' <remarks>Added 24bit option</remarks>
    Function util_GetAlignedLength(ByVal ByteLength As Integer, ByVal BitResolution As Integer) As Integer
        ' Rounds a byte length down to a whole number of samples. For example, 10 bytes give 8 at
        ' 32 bits, 10 at 16 bits and 9 at 24 bits; other resolutions pass through unchanged.
        Select Case BitResolution
            Case 32
                ' Clearing the two low bits rounds down to a multiple of 4.
                Return ByteLength And Not 3 '=4
            Case 16
                Return ByteLength And Not 1 '=2
            Case 24
                ' 3 is not a power of two, so a mask cannot be used; integer division rounds down
                ' instead, e.g. 11 becomes 9.
                If ByteLength Mod 3 <> 0 Then
                    ByteLength = (ByteLength \ 3) * 3
                End If
                Return ByteLength
            Case Else
                Return ByteLength
        End Select
    End Function
    ''' <summary>
    ''' Aligns the data to 32bit
    ''' </summary>
    ''' <param name="ByteLength">length to align in bytes</param>
    ''' <returns>adjusted lenght in bytes</returns>
    ''' <remarks></remarks>
    Function util_GetAlignedLength32(ByVal ByteLength As Long) As Long
        ' The Long overload keeps lengths beyond the Integer range from being narrowed.
        Return ByteLength And Not 3 '=4
    End Function
    Function util_GetAlignedLength32(ByVal ByteLength As Integer) As Integer
        Return ByteLength And Not 3 '=4
    End Function

    '''<summary>
    ''' Used to convert sinpe buffer into separate buffer for each channel
    ''' </summary>
    ''' <param name="InBuffer">Interleaved Data Buffer</param>
    ''' <param name="OutBuffer">Non Interleaved Buffer (each channel separate)</param>
    ''' <param name="TotalChannels">Total number of channels</param>
    ''' <param name="bufferSize">Total number of samples (not total to fill)</param>
    Sub DeInterleave_Buffer(ByRef InBuffer() As Single, ByRef OutBuffer() As Single, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        ' Channel j ends up in OutBuffer(j*bufferSize) to OutBuffer((j+1)*bufferSize - 1), and
        ' both buffers need bufferSize*TotalChannels values. For example, stereo L0 R0 L1 R1 with
        ' bufferSize 2 becomes L0 L1 R0 R1.
        Dim SamNum, Offset, j As Integer

        SamNum = 0
        Offset = 0
        Select Case TotalChannels
            Case 2
                Do While SamNum < bufferSize
                    OutBuffer(SamNum) = InBuffer(Offset) 'left channel
                    OutBuffer(SamNum + bufferSize) = InBuffer(Offset + 1) 'right channel
                    SamNum += 1
                    Offset += TotalChannels
                Loop
            Case 1
                'Nothing to do, mono input
                Array.Copy(InBuffer, OutBuffer, bufferSize)
            Case Else
                Do While SamNum < bufferSize
                    For j = 0 To TotalChannels - 1
                        OutBuffer(SamNum + (bufferSize * j)) = InBuffer(Offset + j)
                    Next
                    SamNum += 1
                    Offset += TotalChannels
                Loop
        End Select
    End Sub

    ''' <summary>
    ''' Interleave the data (convert from separated to interleaved)
    ''' </summary>
    ''' <param name="InBuffer">input (separated data)</param>
    ''' <param name="OutBuffer">out data (interleaved data)</param>
    ''' <param name="TotalChannels">total channels (supporting only 1 or 2)</param>
    ''' <param name="bufferSize">length of the buffer</param>
    Sub InterleaveData(ByRef InBuffer() As Single, ByRef OutBuffer() As Single, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        ' Reverse of DeInterleave_Buffer for one or two channels; any other count throws.
        Dim i, id As Integer

        If TotalChannels = 1 Then
            ' OutBuffer is ByRef, so the caller's variable now refers to the same array as
            ' InBuffer and no copy is made.
            OutBuffer = InBuffer 'nothing to do, mono input
        ElseIf TotalChannels = 2 Then
            For i = 0 To bufferSize - 1
                id = i * 2
                OutBuffer(id) = InBuffer(i)
                ' The right channel starts at InBuffer(bufferSize), and OutBuffer must hold
                ' 2*bufferSize values.
                OutBuffer(id + 1) = InBuffer(bufferSize + i)
            Next
        Else
            Throw New Exception("AudioDataConversion::Interleave Data" & vbNewLine & "Not supported: " & TotalChannels)
        End If
    End Sub

    ''' <summary>
    ''' Interleave the data (convert from separated to interleaved)
    ''' </summary>
    ''' <param name="InBuffer">input (separated data)</param>
    ''' <param name="OutBuffer">out data (interleaved data)</param>
    ''' <param name="TotalChannels">total channels (supporting only 1 or 2)</param>
    ''' <param name="bufferSize">length of the buffer</param>
    Sub InterleaveData(ByRef InBuffer() As Short, ByRef OutBuffer() As Short, ByVal TotalChannels As Integer, ByVal bufferSize As Integer)
        Dim i, id As Integer

        If TotalChannels = 1 Then
            OutBuffer = InBuffer 'nothing to do, mono input
        ElseIf TotalChannels = 2 Then
            For i = 0 To bufferSize - 1
                id = i * 2
                OutBuffer(id) = InBuffer(i)
                OutBuffer(id + 1) = InBuffer(bufferSize + i)
            Next
        Else
            Throw New Exception("AudioDataConversion::Interleave Data" & vbNewLine & "Not supported: " & TotalChannels)
        End If
    End Sub


    'ASIOSTInt16LSB (2) (short)
    Sub Convert_ASIOSTInt16LSB_to_Float(ByVal BufferSize As Integer, ByVal InputBuffer As IntPtr, ByRef OutputBuffer() As Single)
        Dim TempArray(BufferSize) As Int16
        'copy the DspData from the pointer to the local data buffer
        Marshal.Copy(InputBuffer, TempArray, 0, BufferSize)

        ' The loop bound is inclusive, so BufferSize is lowered by one; with zero samples the loop
        ' does not run.
        BufferSize -= 1
        For i = 0 To BufferSize
            ' Dividing by 32768 maps -32768 to exactly -1.0 and 32767 to just under 1.0.
            OutputBuffer(i) = TempArray(i) / 32768
        Next
    End Sub

    'ASIOSTInt32LSB (4) (int)
    Sub Convert_ASIOSTInt32LSB_to_Float(ByVal BufferSize As Integer, ByVal InputBuffer As IntPtr, ByRef OutputBuffer() As Single)
        Dim TempArray(BufferSize) As Integer
        'copy the DspData from the pointer to the local data buffer
        Marshal.Copy(InputBuffer, TempArray, 0, BufferSize)

        BufferSize -= 1
        For i = 0 To BufferSize
            OutputBuffer(i) = TempArray(i) / 2147483648
        Next
    End Sub


    'ASIOSTInt24LSB (3) (3 byte) (intfor 24bit) (byte array)
    Sub Convert_ASIOSTInt24LSB_to_Float(ByVal BufferSize As Integer, ByVal InputBuffer As IntPtr, ByRef OutputBuffer() As Single)
        Dim oldI, TempInt As Integer
        ' Samples are packed 3 bytes each, low byte first.
        Dim TempArray(BufferSize * 3) As Byte
        'copy the DspData from the pointer to the local data buffer
        Marshal.Copy(InputBuffer, TempArray, 0, BufferSize * 3)

        BufferSize -= 1
        For i = 0 To BufferSize
            'sum the three bytes
            TempInt = TempArray(oldI) + (TempArray(oldI + 1) * 256) + (TempArray(oldI + 2) * 65536)
            ' Sign-extends the 24-bit value. For example, bytes 0, 0, 128 give 8388608, which
            ' becomes -8388608 and then -1.0.
            If TempInt > 8388607 Then
                TempInt = -16777216 + TempInt
            End If
            OutputBuffer(i) = TempInt / 8388608
            oldI += 3
        Next
    End Sub


    'ASIOSTInt16LSB (2) (short)
    Sub Convert_Float_to_ASIOSTInt16LSB(ByVal BufferSize As Integer, ByRef InputBuffer() As Single, ByVal OutputBuffer As IntPtr, ByVal InputStartIndex As Integer)
        ' Reads BufferSize samples starting at InputBuffer(InputStartIndex) and writes BufferSize
        ' 16-bit values, so OutputBuffer must have room for 2*BufferSize bytes.
        Dim TempValue As Double
        Dim i, k As Integer
        Dim TempArray(BufferSize) As Short

        'Convert (float->int16) the data to the output buffer
        For i = InputStartIndex To InputStartIndex + BufferSize - 1
            'Convert (float->int16) the data to the output buffer
            TempValue = InputBuffer(i)
            ' Clamping to [-1, 1] keeps the scaled value inside the Short range, so overshoot
            ' clips instead of overflowing.
            If TempValue > 1 Then
                TempValue = 1
            ElseIf TempValue < -1 Then
                TempValue = -1
            End If
            If Double.IsInfinity(TempValue) OrElse Double.IsNaN(TempValue) Then
                TempValue = 0
            End If
            ' Scaling by 32767 keeps the output symmetric, and -32768 is never produced.
            ' Math.Round rounds halves to even, e.g. 0.5 gives 16383.5 and then 16384.
            TempArray(k) = Math.Round(TempValue * 32767)
            k += 1
        Next

        Marshal.Copy(TempArray, 0, OutputBuffer, BufferSize)
    End Sub

    'ASIOSTInt32LSB (4) (int)
    Sub Convert_Float_to_ASIOSTInt32LSB(ByVal BufferSize As Integer, ByRef InputBuffer() As Single, ByVal OutputBuffer As IntPtr, ByVal InputStartIndex As Integer)
        Dim TempValue As Double
        Dim i, k As Integer
        Dim TempArray(BufferSize) As Integer
        For i = InputStartIndex To InputStartIndex + (BufferSize) - 1
            TempValue = InputBuffer(i)
            If TempValue > 1 Then
                TempValue = 1
            ElseIf TempValue < -1 Then
                TempValue = -1
            End If
            If Double.IsInfinity(TempValue) OrElse Double.IsNaN(TempValue) Then
                TempValue = 0
            End If
            ' The implicit Double to Integer conversion rounds to nearest; 1.0 gives 2147483647
            ' and -1.0 gives -2147483647.
            TempArray(k) = TempValue * 2147483647
            k += 1
        Next
        Marshal.Copy(TempArray, 0, OutputBuffer, BufferSize)
    End Sub

    'ASIOSTInt24LSB (3) (3 byte) (intfor 24bit) (byte array)
    Sub Convert_Float_to_ASIOSTInt24LSB(ByVal BufferSize As Integer, ByRef InputBuffer() As Single, ByVal OutputBuffer As IntPtr, ByVal InputStartIndex As Integer)
        Dim TempValue As Double
        Dim i, TempInt As Integer
        Dim k As Integer
        Dim TempArray(BufferSize * 3) As Byte
        'convert float 32 bit to 24 bit
        For i = InputStartIndex To InputStartIndex + BufferSize - 1
            TempValue = InputBuffer(i)
            If TempValue > 1 Then
                TempValue = 1
            ElseIf TempValue < -1 Then
                TempValue = -1
            End If
            If Double.IsInfinity(TempValue) OrElse Double.IsNaN(TempValue) Then
                TempValue = 0
            End If

            ' Scales to the 32-bit full range, then the arithmetic shift keeps the sign while
            ' dropping to 24 bits: 1.0 gives 8388607 and -1.0 gives -8388608.
            TempInt = CInt(TempValue * 2147483647) >> 8
            ' Bytes go out in little-endian order; masking each with 255 stores negative values in
            ' two's complement.
            TempArray(k + 2) = (TempInt >> 16) And 255
            TempArray(k + 1) = (TempInt >> 8) And 255
            TempArray(k) = TempInt And 255
            k += 3
        Next

        Marshal.Copy(TempArray, 0, OutputBuffer, BufferSize * 3)
    End Sub

End Module
