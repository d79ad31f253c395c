' Builds and stores a reduced amplitude outline of an audio file. GenerateSnapshotFromFile decodes
' the file through BASS in blocks of RatioMS milliseconds, averages the absolute values of each
' block per channel, and scales the results into a UShort array, interleaved for stereo.
' SaveDataArray and LoadDataArray write and read that array behind a short header. SafeData
' returns 0 for any index out of range. RecWavesnapshot reads from a live engine snapshot instead.
Imports System.IO
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports AudioEngine
Imports GlobalDefinitions

Public Class RecWavesnapshot
    Inherits WaveSnapshot

    Public SourceSnapshot As AudioEngine.AudioChannel.WaveSnapshot

    ''' <summary>
    ''' Mono indexes are doubled before the lookup. Values come from the source snapshot multiplied
    ''' by 0.707 and 0.9, then converted to UShort.
    ''' </summary>
    Default Public Overrides ReadOnly Property SafeData(ByVal Index As Integer) As UShort
        Get
            If Channels = 1 Then Index *= 2
            If Index < 0 Then Return 0
            If Index > SourceSnapshot.TotalData Then Return 0
            Return CType(SourceSnapshot.SnapshotData(Index) * 0.707 * 0.9, UShort)
        End Get

    End Property

    Public Sub New(ByVal SourceSnapshot As AudioEngine.AudioChannel.WaveSnapshot)
        Me.SourceSnapshot = SourceSnapshot
        Me.RatioMS = SourceSnapshot.RatioMS
    End Sub

End Class

Public Class WaveSnapshot
    Const Header As String = "SNAP02"
    Dim Data() As UShort
    Public Channels As Integer
    Dim data_Ubound As Integer
    Public FileSampleRate As Integer
    Public FilePath As String
    Public FileLastWriteTICKS As Long
    Public RatioMS As Double = 2
    <XmlIgnore()> Public SnapshotPath As String
    Public Event GeneratingSnapshot(ByVal Sender As WaveSnapshot, ByVal CurSample As Integer, ByVal TotalSamples As Integer)
    Public ErrorString As String


    Public Function GenerateSnapshotFromFile(ByVal FilePath As String) As Boolean
        FileLastWriteTICKS = IO.File.GetLastWriteTime(FilePath).Ticks
        Dim iMax, i, LastPos As Integer
        Dim BufferSamples As Integer
        Dim Seconds As Double
        Dim Chnl As Integer = AudioEngine.Bass.BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, &H220100)
        Dim BassBuffer() As Single
        Dim BufferedBTs As Integer
        Dim channel_info As AudioEngine.Bass.BassModule.BASS_CHANNELINFO
        ' If the file cannot be opened, the array becomes 101 zero entries so SafeData keeps
        ' working, and False is returned. One error code throws instead, with the message shown.
        If Chnl = 0 Then
            Dim err As Integer = AudioEngine.Bass.BassModule.BASS_ErrorGetCode
            If err = 8 Then Throw New Exception("WaveSnapshot::GenerateSnapshotFromFile - Bass not initialized")
            ErrorString = err
            ReDim Data(100)
            data_Ubound = 100
            Return False
        End If

        Try
            Bass.BassModule.BASS_ChannelGetInfo(Chnl, channel_info)

            FileSampleRate = channel_info.freq
            Me.FilePath = FilePath

            Me.Channels = channel_info.chans

            ' Gives the number of floats per block. For 44100 Hz stereo with RatioMS 2 it is
            ' Int(44.1 × 2) × 2 = 176 values, read as 176 × 4 = 704 bytes.
            BufferSamples = (Int(channel_info.freq / 1000 * RatioMS) * Channels)

            Dim ChnlTotBts As Long = Bass.BassModule.BASS_ChannelGetLength(Chnl, 0)

            ' The byte length divided by the block size and by four bytes per value gives one
            ' entry per block and channel, plus Channels spare entries. SnapshotData gets one more
            ' slot than Data.
            ReDim Data((ChnlTotBts \ BufferSamples) * Channels \ 4 + Channels)
            Dim SnapshotData(Data.Count) As Double


            ReDim BassBuffer(BufferSamples)
            LastPos = 0

            Do
                If LastPos >= Data.Count Then Exit Do
                BufferedBTs = Bass.BassModule.BASS_ChannelGetPosition(Chnl, 0)
                Seconds = Bass.BassModule.BASS_ChannelBytes2Seconds(Chnl, BufferedBTs)
                ' The index comes from the stream position before the read, so each block lands at
                ' its start time. For example, 1.5 s with RatioMS 2 in stereo gives 1.5 × 1000 / 2
                ' × 2 = 1500.
                LastPos = Seconds * 1000 / RatioMS * Channels
                iMax = Bass.BassModule.BASS_ChannelGetData(Chnl, BassBuffer, BufferSamples * 4) \ 4 - 1
                If iMax > 0 Then
                    If Channels = 1 Then
                        Dim Md As Double = 0
                        For i = 0 To iMax
                            Md += Math.Abs(BassBuffer(i))
                        Next
                        ' After the loop i is iMax + 1, the number of values summed, so Md becomes
                        ' their mean.
                        Md /= i
                        SnapshotData(LastPos) = Md
                    ElseIf Channels = 2 Then
                        ' Clearing bit 0 keeps the left value on an even index, so 1501 becomes
                        ' 1500. The bounds check that follows leaves room for the right value at
                        ' LastPos + 1.
                        LastPos = LastPos And &H3FFFFFFE 'Double Block
                        If LastPos < SnapshotData.Count - 1 Then
                            Dim Md As Double = 0
                            Dim Mr As Double = 0
                            For i = 0 To iMax Step 2
                                Md += Math.Abs(BassBuffer(i))
                                Mr += Math.Abs(BassBuffer(i + 1))
                            Next
                            ' With Step 2, i ends at the last even index plus 2, so i / 2 is the
                            ' number of sample pairs.
                            Md /= (i / 2)
                            Mr /= (i / 2)
                            SnapshotData(LastPos) = Md
                            SnapshotData(LastPos + 1) = Mr
                        End If
                    Else
                        Throw New Exception("WaveSnapshot::GenerateSnapshotFromFile - " & vbCrLf & "Invalid channel number")
                    End If
                End If
                ' A Dim inside the loop without an initializer keeps its value across iterations.
                ' It therefore counts blocks, and the progress event fires on every 100th block.
                Dim BlkCounter As Integer
                BlkCounter += 1
                If BlkCounter Mod 100 = 0 Then RaiseEvent GeneratingSnapshot(Me, LastPos, SnapshotData.Count)
            Loop Until iMax <= 0

            'Move and convert data from snapshot data to shortarray
            For i = 0 To Data.GetUpperBound(0)
                If SnapshotData(i) = 0 Then
                    Data(i) = 0
                Else
                    ' Averages are scaled by 65535 × 2.5 and clipped to 65535. A result of 0 or
                    ' less leaves the entry at the 0 it got from ReDim.
                    Dim Val As Double = Int(SnapshotData(i) * 65535 * 2.5)
                    If Val > 0 AndAlso Val < 65535 Then
                        Data(i) = CType(Val, UShort)
                    ElseIf Val >= 65535 Then
                        Data(i) = 65535
                    End If
                End If
            Next


            data_Ubound = Data.GetUpperBound(0)
            Return True
        Finally
            Bass.BassModule.BASS_StreamFree(Chnl)
        End Try
    End Function

    Default Public Overridable ReadOnly Property SafeData(ByVal Index As Integer) As UShort
        Get
            If Index < 0 Then Return 0
            If Index > data_Ubound Then Return 0
            Return Data(Index)
        End Get

    End Property

    ''' <summary>
    ''' Opening in Output mode and closing at once empties any existing file before the binary
    ''' write. The layout is the header text, then the upper bound as an Integer, then the array
    ''' copied bit for bit into two-byte Int16 values with no array descriptor.
    ''' </summary>
    Public Function SaveDataArray(ByVal filePath As String) As Boolean
        Dim FileNUM As Integer = FreeFile()
        FileOpen(FileNUM, filePath, OpenMode.Output)
        FileClose(FileNUM)
        FileOpen(FileNUM, filePath, OpenMode.Binary, OpenAccess.Write)
        FilePut(FileNUM, Header)
        Dim lm As Integer = Data.GetUpperBound(0)
        FilePut(FileNUM, lm)
        Dim WorkData(Data.GetUpperBound(0)) As Int16
        Buffer.BlockCopy(Data, 0, WorkData, 0, Data.Count * 2)
        FilePut(FileNUM, WorkData, , False)
        FileClose(FileNUM)
        Return True
    End Function

    Public Function LoadDataArray(ByVal filePath As String) As Boolean
        Dim Lm As Integer
        Dim FileNUM As Integer
        Dim Str As String
        Dim Arr() As Int16

        Try
            FileNUM = FreeFile()
            FileOpen(FileNUM, filePath, OpenMode.Binary, OpenAccess.Read)
            ' FileGet reads as many characters as the string already holds, so Str is preset to
            ' Header to read exactly that many.
            Str = Header
            FileGet(FileNUM, Str)
            If Str <> Header Then Return False
            FileGet(FileNUM, Lm)
            ReDim Data(Lm)
            ReDim Arr(Lm)
            FileGet(FileNUM, Arr, , False)
            data_Ubound = Lm
            Buffer.BlockCopy(Arr, 0, Data, 0, Data.Count * 2)
        Catch ex As Exception
            Return False
        Finally
            FileClose(FileNUM)
        End Try
        Return True
    End Function

    Public Function SaveObjectData(ByVal filePath As String) As Boolean
        Return Util.SerializeOBJ_ToFile(filePath, Me)
    End Function


End Class
