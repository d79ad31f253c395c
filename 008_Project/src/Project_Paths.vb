''' <summary>
''' Holds the folder layout of a project rooted at MainPath, with the undo, audio, FX data, snapshot
''' cache, video snapshot and temp folders directly under it. SetMainPath must run first, because it
''' sets MainPath and the stored UndoPath and AudioPath, and it creates the undo, audio and video
''' snapshot folders. The other paths are built from MainPath each time they are read, and
''' GetTempPath creates its folder only when it is asked for.
''' </summary>
Public Class Project_Paths
    Public MainPath As String
    Public UndoPath As String
    Public AudioPath As String

    Public Const AudioPathAppend As String = "Audio"

    Public ReadOnly Property FXDataPath() As String
        Get
            Return MainPath & "\FxData"
        End Get
    End Property

    Public ReadOnly Property SnapshotCachePath() As String
        Get
            Return MainPath & "\Snapshot Cache"
        End Get
    End Property

    Public ReadOnly Property VideoSnapshotsPath() As String
        Get
            Return MainPath & "\Video Snaps"
        End Get
    End Property

    Public Function GetTempPath() As String
        Dim Path As String
        Path = MainPath & "\Temp"
        If Not System.IO.Directory.Exists(Path) Then
            Try
                System.IO.Directory.CreateDirectory(Path)
            Catch ex As Exception
                ' An empty string tells the caller that the temp folder could not be created, so
                ' it must be checked before use.
                Return ""
            End Try
        End If
        Return Path

    End Function


    Public Function SetMainPath(ByVal newPath As String, ByVal CreateFolder As Boolean) As Boolean
        If Not System.IO.Directory.Exists(newPath) Then
            If CreateFolder Then
                Try
                    System.IO.Directory.CreateDirectory(newPath)
                Catch ex As Exception
                    MsgBox("Error creating project folder" & vbCrLf & newPath & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
                    Return False
                End Try
            Else
                MsgBox(newPath & " doesn't exist", MsgBoxStyle.Critical, "Error")
                Return False
            End If
        End If
        ' MainPath changes only after the root folder is known to exist, so a failed check above
        ' leaves the old paths intact. A subfolder failure below returns False after the paths
        ' have already moved to newPath.
        MainPath = newPath
        UndoPath = newPath & "\undo"
        If Not utilCreateFolder(UndoPath, True) Then Return False
        AudioPath = newPath & "\" & AudioPathAppend
        If Not utilCreateFolder(AudioPath, True) Then Return False
        If Not utilCreateFolder(VideoSnapshotsPath, True) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the folder already exists. Any failure shows a message box and returns
    ''' False, whatever ShowError holds.
    ''' </summary>
    Private Function utilCreateFolder(ByVal path As String, ByVal ShowError As Boolean) As Boolean
        Try
            If Not System.IO.Directory.Exists(path) Then
                System.IO.Directory.CreateDirectory(path)
            End If
            Return True
        Catch ex As Exception
            MsgBox("Error creating folder" & vbCrLf & path & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "Easy audio mixer")
            Return False
        End Try
    End Function

End Class
