Imports GlobalDefinitions.Native_API
Imports Project


Partial Public Class frmMain
    Implements Global.TrackEditor.iMainForm, iMainFormKC

    Private Class FxCheckedListBox_DragDropInfoClass

    End Class


#Region "Music Tab Stuff & Classes"
    Partial Public Class MusicTabEvent

        ''' <summary>
        ''' Orders by BeatPos ascending; equal positions return 0, and List.Sort does not keep their
        ''' original order.
        ''' </summary>
        Public Function CompareTo(ByVal other As frmMain.MusicTabEvent) As Integer
            If BeatPos < other.BeatPos Then
                Return -1
            ElseIf BeatPos > other.BeatPos Then
                Return 1
            Else
                Return 0
            End If
        End Function
    End Class

#End Region


    Partial Private Class FxMenuItemInfo
        Public Sub New(HashCode As Integer)
            wHashCode = HashCode
        End Sub
    End Class

End Class
