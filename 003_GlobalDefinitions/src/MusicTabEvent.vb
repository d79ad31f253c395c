''' <summary>
''' A titled, selectable marker at a beat position on a channel. CompareTo orders markers by BeatPos
''' alone, so sorting puts them in time order.
''' </summary>
Public Class MusicTabEvent
    Implements IComparable(Of MusicTabEvent)

    Public BeatPos As Double
    Public Title As String
    Public ID As Long
    Public ChannelID As Long
    Public Selected As Boolean

    Public Function CompareTo(ByVal other As MusicTabEvent) As Integer Implements System.IComparable(Of MusicTabEvent).CompareTo
        If BeatPos < other.BeatPos Then Return -1
        If BeatPos > other.BeatPos Then Return 1
        Return 0
    End Function
End Class
