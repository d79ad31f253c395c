Imports System.IO

''' <summary>
''' Writes one input (mono or stereo) to a 16-bit PCM WAV file at the engine's sample rate. The first
''' InputDeviceLatencyMS of a take are left out, so the take lines up with what was played.
''' </summary>
Public Class FileWriter
    Inherits DataFlow_ParentClass

    Public FilePath As String = ""
    Public InputObj As DataFlow_ParentClass
    ''' <summary>
    ''' Converted to SkipSamples at each OpenFile. It is not read again during the take.
    ''' </summary>
    Public InputDeviceLatencyMS As Integer
    Public RecorderID As Long
    Private wSampleRate As Integer
    Private Writer As BinaryWriter
    ''' <summary>
    ''' Running count of PCM bytes. CloseFile writes it into the RIFF and data sizes.
    ''' </summary>
    Private DataBytes As Long
    ''' <summary>
    ''' Input samples per channel still to drop at the start of the take.
    ''' </summary>
    Private SkipSamples As Long

    Public Sub New()
        MyBase.New()
        ObjectID = AE.IDCounter
        TotalChannels = 1
    End Sub

    ''' <summary>An EngineSampleRate of 0 means the engine's rate.</summary>
    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        ' Only the rate is taken here. BufferSize_Samples is unused and no file is opened until
        ' OpenFile.
        wSampleRate = If(EngineSampleRate = 0, AE.SampleRate, EngineSampleRate)
        Return True
    End Function

    Friend Sub OpenFile()
        CloseFile()
        ' Any open file is finished first. The header written next holds a data size of 0 until
        ' CloseFile rewrites it.
        Writer = New BinaryWriter(File.Create(FilePath))
        DataBytes = 0
        ' Multiplied as Long. At 44100 Hz a 20 ms latency gives 882 samples to skip.
        SkipSamples = CLng(InputDeviceLatencyMS) * wSampleRate \ 1000
        WriteHeader()
    End Sub

    Friend Sub CloseFile()
        If Writer Is Nothing Then Return
        ' The header is a fixed 44 bytes, so rewriting it at offset 0 overwrites only the old
        ' header.
        Writer.Seek(0, SeekOrigin.Begin)
        WriteHeader()
        Writer.Close()
        Writer = Nothing
    End Sub

    Private Sub WriteHeader()
        ' Two bytes per 16-bit sample per channel, so 4 for stereo, 2 for mono.
        Dim BlockAlign As Short = CShort(2 * TotalChannels)
        With Writer
            .Write("RIFF".ToCharArray) : .Write(CInt(36 + DataBytes)) : .Write("WAVE".ToCharArray)
            .Write("fmt ".ToCharArray) : .Write(16) : .Write(1S) : .Write(CShort(TotalChannels))
            .Write(wSampleRate) : .Write(wSampleRate * BlockAlign) : .Write(BlockAlign) : .Write(16S)
            .Write("data".ToCharArray) : .Write(CInt(DataBytes))
        End With
    End Sub

    ''' <summary>Appends the input's block for SampleNumber to the open file.</summary>
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As RequestDataResult
        ' Without OpenFile nothing is written.
        If Writer Is Nothing Then Return RequestDataResult.StartNotCalled
        Dim Result As RequestDataResult = InputObj.RequestData(SampleNumber, RequestedSamples)
        Dim Src() As Single = InputObj.Buffer
        ' The skip can span blocks. With 882 to skip and 512-sample blocks, the first block writes
        ' nothing, and the second starts at sample 370.
        Dim First As Integer = CInt(Math.Min(SkipSamples, RequestedSamples))
        SkipSamples -= First
        ' A mono input gives stride 0, so each file channel reads the same samples. A stereo input
        ' is read as two planar blocks.
        Dim R As Integer = If(InputObj.TotalChannels > 1, RequestedSamples, 0)
        For i As Integer = First To RequestedSamples - 1
            For c As Integer = 0 To TotalChannels - 1
                ' A block the input could not deliver is written as silence, so the file keeps its
                ' length and stays in time.
                Dim v As Single = If(Result = RequestDataResult.Valid, Src(i + c * R), 0)
                If Single.IsNaN(v) Then v = 0
                ' Clamped to -1..1 and scaled by 32767, so full scale is ±32767.
                Writer.Write(CShort(Math.Max(-1.0F, Math.Min(1.0F, v)) * 32767))
            Next
        Next
        ' Counts only the samples actually written after the skip.
        DataBytes += (RequestedSamples - First) * TotalChannels * 2
        Return RequestDataResult.Valid
    End Function

    Public Overrides Function Free(ByVal TemporaryRelease As Boolean) As Boolean
        ' The header is finalized here, so a take without Free or CloseFile keeps zero sizes in
        ' its header.
        CloseFile()
        Return True
    End Function
End Class
