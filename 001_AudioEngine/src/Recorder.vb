''' <summary>
''' Writes the armed inputs while the engine records: each FileWriter takes its input's block after
''' the engine has processed it. StartRecording opens one file per writer, StopRecording closes them;
''' writers may then get new paths for the next take.
''' </summary>
Public Class Recorder
    Public FileWriters As New List(Of FileWriter)
    Private Engine As AE
    Private wRecording As Boolean
    Private Lock As New Object

    Public Function Init(ByVal Engine As AE) As Boolean
        Me.Engine = Engine
        Return Engine IsNot Nothing
    End Function

    Public Sub AddWriter(ByVal Writer As FileWriter)
        Writer.RecorderID = AE.IDCounter
        FileWriters.Add(Writer)
    End Sub

    ''' <summary>Nothing when no writer has this ID.</summary>
    Public Function GetFileWriter(ByVal ID As Long) As FileWriter
        For Each W In FileWriters
            If W.RecorderID = ID Then Return W
        Next
        Return Nothing
    End Function

    Public Sub Start()
        For Each W In FileWriters
            W.Start()
        Next
    End Sub

    Public Sub StartRecording()
        SyncLock Lock
            If wRecording Then Return
            For Each W In FileWriters
                W.OpenFile()
            Next
            wRecording = True
        End SyncLock
    End Sub

    Public Sub StopRecording()
        SyncLock Lock
            If Not wRecording Then Return
            wRecording = False
            For Each W In FileWriters
                W.CloseFile()
            Next
        End SyncLock
    End Sub

    ''' <summary>Called by the engine after each block while it records.</summary>
    Friend Sub Process(ByVal SampleNumber As Long, ByVal n As Integer)
        SyncLock Lock
            If Not wRecording Then Return
            For Each W In FileWriters
                W.RequestData(SampleNumber, n)
            Next
        End SyncLock
    End Sub

    Public Sub Free()
        StopRecording()
        FileWriters.Clear()
    End Sub
End Class
