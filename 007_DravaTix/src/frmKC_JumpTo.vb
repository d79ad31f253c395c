' Lists the audio events of a project's channels, sorted by time and labelled with their position,
' and shows the selected event's position in TextBox1. When the form is shown, UpdateItems fills
' the list from every channel, converting each event's beat position to seconds through the
' project's MIDI clock. Selecting an entry then writes that event's time into TextBox1. The dialog
' closes with OK or Cancel as its DialogResult.
Imports Project
Imports AudioEngine
Imports GlobalDefinitions
Public Class frmKC_JumpTo

    ''' <summary>
    ''' Must be assigned before the form is shown, since the Shown handler reads its channels and
    ''' cursor.
    ''' </summary>
    Public Project As Project.ProjectClass

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A SingleChannelID of 0 takes events from all channels; any other value keeps only the
    ''' channel with that ID.
    ''' </summary>
    Public Sub UpdateItems(SingleChannelID As Int64)
        Dim FullList As New List(Of AudioEvent)
        FilteredListBox1.ClearItems()
        For Each AC As Project.AudioChannel In Me.Project.AudioChannels
            If AC.ID <> SingleChannelID AndAlso SingleChannelID <> 0 Then
                Continue For
            End If
            ' Starts at 0 for each channel and is passed to every beat conversion of that
            ' channel's events.
            Dim SearchBuffer As Integer = 0
            For Each WE In AC.AudioEngineEvents.EventsList

                Dim CurrEvent As New AudioEvent
                With CurrEvent
                    .BeatN = WE.BeatPos
                    .Title = WE.Title
                    .PosSecs = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(.BeatN, SearchBuffer) / Project.AudioEngineOBJ.MidiClock.SampleRate
                    ' An event at 65.3 seconds gets a title that starts with "(01:05) " followed
                    ' by its own title.
                    .Title = "(" & frmKC_JumpTo.GetMinutesSecsCaption(.PosSecs, False) & ") " & .Title
                End With
                FullList.Add(CurrEvent)
            Next
        Next

        FullList.Sort()
        Dim Arr = FullList.ToArray()
        FilteredListBox1.AddRange(Arr)
        FilteredListBox1.UpdateList()
    End Sub

    Public Class AudioEvent
        Implements IComparable(Of AudioEvent)
        Public BeatN As Double
        Public Title As String
        Public PosSecs As Double
        Public Overrides Function ToString() As String
            Return Title
        End Function
        ''' <summary>
        ''' Compares the positions in ten-thousandths of a second: an event at 1.5 s against one at
        ''' 1.2 s gives 15000 - 12000 = 3000, so it sorts after.
        ''' </summary>
        Public Function CompareTo(ByVal other As AudioEvent) As Integer Implements System.IComparable(Of AudioEvent).CompareTo
            Return (PosSecs * 10000) - (other.PosSecs * 10000)
        End Function
    End Class
    ''' <summary>
    ''' Splits the seconds into whole hours, whole minutes and truncated seconds: 3725.7 gives H 1,
    ''' Mins 2, Secs 5.7 and "1:02:05"; 65 gives "01:05", or "0:01:05" when AlwaysShowHour is set.
    ''' </summary>
    Public Shared Function GetMinutesSecsCaption(ByVal TimeSecs As Double, AlwaysShowHour As Boolean) As String
        Dim H As Integer = CInt(Int(TimeSecs / 3600))
        Dim Hs As String
        Dim Mins As Integer = CInt(Int((TimeSecs - (H * 3600)) / 60))
        Dim Secs As Double = TimeSecs - ((Mins * 60) + (H * 3600))
        Dim DecsPart = Secs - Int(Secs)
        If H > 0 Then
            Hs = CStr(H) & ":"
        Else
            If AlwaysShowHour Then
                Hs = "0:"
            Else
                Hs = ""
            End If
        End If
        Dim TextResult As String = Hs & Format(Int(Mins), "00") & Format(Int(Secs), ":00")
        TextResult = Replace(TextResult, ",", ".")
        Return TextResult


    End Function

    Private Sub frmKC_JumpTo_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        UpdateItems(0)
        TextBox1.Text = Util.GetMinutesSecsCaption(Project.Cursor.PositionSECS, False, True)
    End Sub

    Private Sub FilteredListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FilteredListBox1.SelectedIndexChanged
        Dim WE = FilteredListBox1.ListBox1.SelectedItem
        If WE Is Nothing = False Then
            TextBox1.Text = Util.GetMinutesSecsCaption(DirectCast(WE, AudioEvent).PosSecs, False, True)
        End If
    End Sub
End Class
