''' <summary>
''' Selects everything between two times that the user types, in seconds. SelectArea does the
''' selecting and is used by Select All as well.
''' </summary>
Public Class frmSelectFrom
    Public Project As Global.Project.ProjectClass
    ''' <summary>
    ''' The editor of the main window; it shows the new selection when the project raises
    ''' UpdateEventsView.
    ''' </summary>
    Public TrackEditor As Global.TrackEditor.frmTrackEditor

    ''' <summary>
    ''' Selects every audio clip and MIDI event that overlaps FromPos..ToPos (beats) and every
    ''' automation point inside it, and deselects the rest.
    ''' </summary>
    Public Shared Sub SelectArea(ByVal Project As Global.Project.ProjectClass, ByVal FromPos As Double, ByVal ToPos As Double)
        Dim Clock As AudioEngine.MidiClock = Project.AudioEngineOBJ.MidiClock
        For Each Chn As Global.Project.AudioChannel In Project.AudioChannels
            For Each Clip As AudioEngine.WaveEventClass In Chn.AudioEngineEvents.EventsList
                Clip.Selected = Clip.BeatPos < ToPos AndAlso Clip.GetEndBeatN(Clock, 0) > FromPos
            Next
            For Each Auto As AudioEngine.AutomationClass In Chn.Automation
                Project.Edit.Automation.SelectPoints(Auto, FromPos, ToPos, True)
            Next
        Next
        For Each Chn As Global.Project.MidiChannel In Project.MidiChannels
            For Each Ev As AudioEngine.MidiEvent In Chn.AudioEngineEvents.MidiEvents
                Ev.Selected = Ev.BeatN <= ToPos AndAlso Ev.EndBeatN >= FromPos
            Next
            For Each Auto As AudioEngine.AutomationClass In Chn.Automation
                Project.Edit.Automation.SelectPoints(Auto, FromPos, ToPos, True)
            Next
        Next
    End Sub

    Private Sub frmSelectFrom_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim EndSecs As Double = Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(Project.Util.GetProjectLength, 0) / AudioEngine.AE.SampleRate
        numTo.Value = CDec(Math.Max(EndSecs, 0))
        numFrom.Value = CDec(Math.Min(Project.Cursor.PositionSECS, EndSecs))
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If numTo.Value < numFrom.Value Then
            MsgBox("The end must come after the start", MsgBoxStyle.Exclamation, "Select")
            Exit Sub
        End If
        Dim Clock As AudioEngine.MidiClock = Project.AudioEngineOBJ.MidiClock
        SelectArea(Project, Clock.GetBeatN_From_Sample(CLng(numFrom.Value * AudioEngine.AE.SampleRate), 0), Clock.GetBeatN_From_Sample(CLng(numTo.Value * AudioEngine.AE.SampleRate), 0))
        Project.RaiseEvent_UpdateEventsView(Me, -1)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
