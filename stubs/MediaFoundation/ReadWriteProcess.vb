' Part of the Media Foundation stand-in's source reader and sink writer: they hand decoding,
' probing and encoding to Debian's ffmpeg and ffprobe, started here. The sink writer and the AAC
' transform read media type attributes with GuidOf and NumberOf.
Imports System.Diagnostics
Imports System.Text
Imports MediaFoundation.Misc

Namespace ReadWrite

    Friend Module MediaProcess

        ''' <summary>The tools take the path as this system writes it; the callers may use "\".</summary>
        Friend Function LocalPath(ByVal FilePath As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then Return FilePath.Replace("\"c, "/"c)
            Return FilePath
        End Function

        ''' <summary>
        ''' Starts a tool with its error output collected in ErrorText, so that it never blocks on a
        ''' full pipe. Nothing is returned when the tool can't be started.
        ''' </summary>
        Friend Function StartTool(ByVal Tool As String, ByVal Arguments As String, ByVal WriteInput As Boolean, ByVal ReadOutput As Boolean, ByVal ErrorText As StringBuilder) As Process
            Dim wInfo As New ProcessStartInfo(Tool, Arguments)
            wInfo.UseShellExecute = False
            wInfo.CreateNoWindow = True
            wInfo.RedirectStandardInput = WriteInput
            wInfo.RedirectStandardOutput = ReadOutput
            wInfo.RedirectStandardError = True
            Try
                Dim wProcess As Process = Process.Start(wInfo)
                AddHandler wProcess.ErrorDataReceived, Sub(sender, e)
                                                           If e.Data IsNot Nothing Then SyncLock ErrorText : ErrorText.AppendLine(e.Data) : End SyncLock
                                                       End Sub
                wProcess.BeginErrorReadLine()
                Return wProcess
            Catch ex As ComponentModel.Win32Exception
                ErrorText.AppendLine(Tool & ": " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>Runs a tool to its end; True when it ends with exit code 0.</summary>
        Friend Function RunTool(ByVal Tool As String, ByVal Arguments As String, ByVal ErrorText As StringBuilder) As Boolean
            Dim wProcess As Process = StartTool(Tool, Arguments, False, False, ErrorText)
            If wProcess Is Nothing Then Return False
            wProcess.WaitForExit()
            Return wProcess.ExitCode = 0
        End Function

        ''' <summary>
        ''' ffprobe's description of a file as flat keys, e.g. "streams_stream_0_codec_type" and
        ''' "format_duration"; Nothing when the file can't be read.
        ''' </summary>
        Friend Function Probe(ByVal FilePath As String) As Dictionary(Of String, String)
            Dim wErrors As New StringBuilder
            Dim wProcess As Process = StartTool("ffprobe", "-v error -show_entries format=duration,bit_rate:stream=index,codec_type,codec_name,width,height,avg_frame_rate,r_frame_rate,sample_rate,channels,bits_per_sample,bit_rate -of flat=s=_ """ & LocalPath(FilePath) & """", False, True, wErrors)
            If wProcess Is Nothing Then Return Nothing
            Dim wValues As New Dictionary(Of String, String)
            Do
                Dim wLine As String = wProcess.StandardOutput.ReadLine()
                If wLine Is Nothing Then Exit Do
                Dim wAt As Integer = wLine.IndexOf("="c)
                If wAt > 0 Then wValues(wLine.Substring(0, wAt)) = wLine.Substring(wAt + 1).Trim(""""c)
            Loop
            wProcess.WaitForExit()
            If wProcess.ExitCode <> 0 OrElse wValues.Count = 0 Then Return Nothing
            Return wValues
        End Function

        ''' <summary>Reads until Count bytes are in or the stream ends; returns the bytes read.</summary>
        Friend Function ReadFully(ByVal Source As IO.Stream, ByVal Target() As Byte, ByVal Count As Integer) As Integer
            Dim wTotal As Integer = 0
            Do While wTotal < Count
                Dim wRead As Integer = Source.Read(Target, wTotal, Count - wTotal)
                If wRead <= 0 Then Exit Do
                wTotal += wRead
            Loop
            Return wTotal
        End Function

        ''' <summary>A media type's GUID attribute; Guid.Empty when the type lacks it.</summary>
        Friend Function GuidOf(ByVal MediaType As IMFMediaType, ByVal Key As Guid) As Guid
            Dim wValue As New PropVariant
            If MediaType.GetItem(Key, wValue) <> HResult.S_OK Then Return Guid.Empty
            Return wValue.GetGuid()
        End Function

        ''' <summary>A media type's UINT32 attribute; DefaultValue when there is no type or it lacks the attribute.</summary>
        Friend Function NumberOf(ByVal MediaType As IMFMediaType, ByVal Key As Guid, ByVal DefaultValue As Integer) As Integer
            Dim wValue As Integer
            If MediaType Is Nothing OrElse MediaType.GetUINT32(Key, wValue) <> HResult.S_OK Then Return DefaultValue
            Return wValue
        End Function

    End Module

    ''' <summary>A sample buffer that tells the collector how much unmanaged memory it holds.</summary>
    Friend Class FrameBuffer
        Inherits MemoryBuffer
        Private ReadOnly Size As Integer

        Public Sub New(ByVal Size As Integer)
            MyBase.New(Size)
            Me.Size = Math.Max(Size, 1)
            GC.AddMemoryPressure(Me.Size)
        End Sub
        Protected Overrides Sub Finalize()
            GC.RemoveMemoryPressure(Size)
            MyBase.Finalize()
        End Sub
    End Class

End Namespace
