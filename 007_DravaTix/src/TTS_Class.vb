' Speaks short messages in the background through one shared SpeechSynthesizer, driven by a 50 ms
' timer. CheckTTS creates the synthesizer and enables speech only if an English voice is
' installed. NotifyAsync stores a single pending message with its due tick, and TimerCallback
' speaks it once that tick is reached. Both sides work under ThreadLock, so a newer message
' replaces one still waiting.
Option Compare Text

Imports System.Threading
Imports System.Speech.Synthesis

Public Class TTS_Class

    Private Shared Initialized As Boolean = False
    Private Shared synth As SpeechSynthesizer
    Private Shared ValidSynth As Boolean = False
    Private Shared wTimer As System.Threading.Timer
    Private Shared NotifyInfo As New NotifyInfoClass()

    Private Shared ThreadLock As New Object

    Private Class NotifyInfoClass
        Public StartTimeTicks As Integer
        Public TTS_Message As String
    End Class

    Public Shared Function CheckTTS() As Boolean

        If synth Is Nothing Then
            synth = New SpeechSynthesizer
        End If

        ' This is set before the voice search, so a failed check is not repeated and later
        ' NotifyAsync calls exit at the ValidSynth test.
        Initialized = True

        For Each Voices As InstalledVoice In synth.GetInstalledVoices
            Dim DetialInfo As VoiceInfo = Voices.VoiceInfo
            If DetialInfo.Culture.ThreeLetterISOLanguageName = "eng" Then
                ValidSynth = True
                Return True
            End If
        Next

        Return False

    End Function

    Public Shared Sub NotifyAsync(ByVal Text As String, Optional ByVal WaitTimeMS As Integer = 0)

        If Not Initialized Then
            If Not CheckTTS() Then
                Exit Sub
            End If
        End If

        If wTimer Is Nothing AndAlso ValidSynth Then
            wTimer = New Threading.Timer(AddressOf TimerCallback, Nothing, 0, 50)
        End If

        If Not ValidSynth Then Exit Sub

        SyncLock ThreadLock

            ' With WaitTimeMS 500 at tick 10000, the message falls due at 10500.
            NotifyInfo.StartTimeTicks = Environment.TickCount + WaitTimeMS
            NotifyInfo.TTS_Message = Text

        End SyncLock

    End Sub

    Public Shared Sub TimerCallback(ByVal Status As Object)

        SyncLock ThreadLock

            If NotifyInfo.TTS_Message <> "" _
                AndAlso Environment.TickCount >= NotifyInfo.StartTimeTicks Then

                ' Cancelling first means only the newest message is heard, not a queue of older
                ' ones.
                synth.SpeakAsyncCancelAll()
                Call synth.SpeakAsync(NotifyInfo.TTS_Message)
                ' Clearing the message keeps the next tick from speaking it again.
                NotifyInfo.TTS_Message = ""

            End If

        End SyncLock

    End Sub

End Class
