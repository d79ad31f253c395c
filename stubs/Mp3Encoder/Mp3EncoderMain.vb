' Stand-in for Mp3Encoder.exe, the MP3 encoder program that the export starts (not in the tree):
'   Mp3Encoder.exe "source.wav" "target.mp3" "-bitrate:192" "-start"
' It hands the WAV file on to Debian's lame at the given bitrate (kbps) and ends with lame's exit code.
Imports System.Diagnostics

Module Mp3EncoderMain

    Function Main(ByVal Args() As String) As Integer
        Dim Files As New List(Of String)
        Dim Bitrate As String = "192"
        For Each Arg As String In Args
            If Arg.StartsWith("-bitrate:", StringComparison.OrdinalIgnoreCase) Then
                Bitrate = Arg.Substring("-bitrate:".Length)
            ElseIf Not Arg.StartsWith("-") Then
                Files.Add(Arg)
            End If
        Next
        If Files.Count < 2 Then
            Console.Error.WriteLine("usage: Mp3Encoder.exe source.wav target.mp3 [-bitrate:kbps] [-start]")
            Return 2
        End If
        Dim Info As New ProcessStartInfo("lame", "--quiet -b " & Bitrate & " """ & Files(0) & """ """ & Files(1) & """") With {.UseShellExecute = False}
        Using Lame As Process = Process.Start(Info)
            Lame.WaitForExit()
            Return Lame.ExitCode
        End Using
    End Function

End Module
