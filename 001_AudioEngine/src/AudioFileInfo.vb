' Probes an audio file with BASS to learn its duration. LoadFile opens a stream, converts its byte
' length to seconds, frees the stream and sets Valid; on failure it stores a message in
' ErrorString instead.
Imports System
Imports AudioEngine.Bass
Public Class AudioFileInfo
    Public FileLengthSecs As Double
    Public FilePath As String
    Public Valid As Boolean
    Public ErrorString As String

    Sub LoadFile(ByVal FilePath As String)
        Dim tempHandle As Integer
        tempHandle = BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, &H220000)
        ' A zero handle means the open failed, and the BASS error code then picks one of three
        ' messages.
        If tempHandle Then
            Dim LenBYTES As Long
            LenBYTES = BassModule.BASS_ChannelGetLength(tempHandle, 0)
            FileLengthSecs = BassModule.BASS_ChannelBytes2Seconds(tempHandle, LenBYTES)
            Me.FilePath = FilePath
            Valid = True
            BassModule.BASS_StreamFree(tempHandle)
        Else
            Dim ErrorCode As Integer = BassModule.BASS_ErrorGetCode
            Select Case ErrorCode
                Case 2
                    ErrorString = "File can't be opened (check file permission)"
                Case 41, 44, 6
                    ErrorString = "Invalid file format"
                Case Else
                    ErrorString = "Error loading file"
            End Select
            Valid = False
        End If
    End Sub

    Sub New()
        Valid = False
    End Sub

    Sub New(ByVal FilePath As String)
        Valid = False
        ' Valid stays False unless this load succeeds.
        LoadFile(FilePath)
    End Sub

End Class
