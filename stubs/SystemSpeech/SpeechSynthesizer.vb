' Stand-in for System.Speech.Synthesis (Windows speech synthesis, which Mono lacks): the members the
' program calls. The installed voices are those that Debian's espeak-ng lists, and SpeakAsync hands
' the text to espeak-ng, which speaks it on the default sound device.
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.Globalization

Namespace Synthesis

    Public Class VoiceInfo
        Private ReadOnly wCulture As CultureInfo

        Friend Sub New(ByVal Culture As CultureInfo)
            wCulture = Culture
        End Sub

        Public ReadOnly Property Culture As CultureInfo
            Get
                Return wCulture
            End Get
        End Property
    End Class

    Public Class InstalledVoice
        Private ReadOnly wVoiceInfo As VoiceInfo

        Friend Sub New(ByVal Info As VoiceInfo)
            wVoiceInfo = Info
        End Sub

        Public ReadOnly Property VoiceInfo As VoiceInfo
            Get
                Return wVoiceInfo
            End Get
        End Property
    End Class

    Public Class SpeechSynthesizer
        Private Const Speaker As String = "espeak-ng"
        Private ReadOnly Speaking As New List(Of Process)

        ''' <summary>One voice per language espeak-ng lists ("Pty Language ..." lines); none when
        ''' espeak-ng can't be run.</summary>
        Public Function GetInstalledVoices() As ReadOnlyCollection(Of InstalledVoice)
            Dim Voices As New List(Of InstalledVoice)
            Try
                Dim Info As New ProcessStartInfo(Speaker, "--voices") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
                Using Proc As Process = Process.Start(Info)
                    Dim Lines() As String = Proc.StandardOutput.ReadToEnd().Split(ControlChars.Lf)
                    Proc.WaitForExit()
                    For i As Integer = 1 To Lines.Length - 1
                        Dim Columns() As String = Lines(i).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                        If Columns.Length < 2 Then Continue For
                        Try
                            Voices.Add(New InstalledVoice(New VoiceInfo(New CultureInfo(Columns(1)))))
                        Catch ex As CultureNotFoundException
                        End Try
                    Next
                End Using
            Catch ex As ComponentModel.Win32Exception
            End Try
            Return New ReadOnlyCollection(Of InstalledVoice)(Voices)
        End Function

        ''' <summary>Starts espeak-ng on the text (given on its standard input) and returns at once.</summary>
        Public Sub SpeakAsync(ByVal textToSpeak As String)
            Dim Info As New ProcessStartInfo(Speaker) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardError = True}
            Dim Proc As Process = Process.Start(Info)
            Proc.StandardInput.Write(textToSpeak)
            Proc.StandardInput.Close()
            SyncLock Speaking
                Speaking.RemoveAll(Function(p) p.HasExited)
                Speaking.Add(Proc)
            End SyncLock
        End Sub

        ''' <summary>Stops every text still being spoken.</summary>
        Public Sub SpeakAsyncCancelAll()
            SyncLock Speaking
                For Each Proc As Process In Speaking
                    Try
                        If Not Proc.HasExited Then Proc.Kill()
                    Catch ex As InvalidOperationException
                    End Try
                Next
                Speaking.Clear()
            End SyncLock
        End Sub
    End Class

End Namespace
