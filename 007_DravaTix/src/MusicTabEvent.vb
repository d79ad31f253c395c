Option Explicit On
Option Strict On


Partial Public Class frmMain
    Partial Class MusicTabEvent


        ''' <summary>
        ''' Ascending by BeatPos; ties return 0, so an unstable sort may reorder them.
        ''' </summary>
        Public Function CompareTo(ByVal other As MusicTabEvent) As Integer

            If BeatPos < other.BeatPos Then
                Return -1
            ElseIf BeatPos > other.BeatPos Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class
End Class
