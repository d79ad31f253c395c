' Keeps a list of recently used file paths with the newest first, stored as a plain text file with
' one path per line.
Option Compare Text
Imports System.IO
Public Class MRUList
    Public Files As New List(Of String)
    Public MaxFiles As Integer = 10

    Sub LoadSettings(ByVal FilePath As String)
        Dim lines() As String
        Try
            lines = File.ReadAllLines(FilePath)
        Catch ex As Exception
            ' If the read fails, the list is left as it was.
            Exit Sub
        End Try
        Files.AddRange(lines)
    End Sub

    Sub SaveSettings(ByVal FilePath As String)
        Try
            File.WriteAllLines(FilePath, Files.ToArray)
        Catch ex As Exception

        End Try
    End Sub

    Sub AddFileToMRU(ByVal FilePath As String)
' Option Compare Text makes the path match ignore case. After each removal the scan restarts from
' the top, so every duplicate is gone before the path is inserted at the front.
LOOP1:
        For i As Integer = 0 To Files.Count - 1
            If Files(i) = FilePath Then
                Files.RemoveAt(i)
                GoTo LOOP1
            End If
        Next

        Files.Insert(0, FilePath)

        ' Only one entry is removed per call, so a list that was loaded with more than MaxFiles
        ' entries stays longer than MaxFiles.
        If Files.Count > MaxFiles Then
            Files.RemoveAt(Files.Count - 1)
        End If
    End Sub
End Class
