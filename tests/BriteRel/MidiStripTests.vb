Imports BriteRel

Public Class MidiStripTests

    Private C As New TestContainer
    Private Ch As New FakeMidiChannel
    Private Strip As New MidiChannelController

    ''' <summary>
    ''' Runs once per test, because xUnit builds a new instance of the class for each test. Every
    ''' test therefore starts from a fresh container, fake channel and strip.
    ''' </summary>
    Public Sub New()
        Strip.Rect = New Rectangle(66, 10, MidiChannelController.WidthDPI96, 250)
        Strip.MidiChannel = Ch
        C.AddControl(Strip)
        ' Lays out the strip's children in its 250-pixel height. The tests locate bars by their
        ' rectangles, so they rely on this having run.
        Strip.ResizeVertical()
    End Sub

    Private Function Bar(ByVal Title As String) As GFHTrackBar
        ' Searches the whole tree below the strip, in the order the elements were added. It
        ' returns the first bar with that exact title, or Nothing if none matches.
        Return TestContainer.FindAll(Of GFHTrackBar)(Strip).Find(Function(b) b.Title = Title)
    End Function

    <Fact>
    Public Sub The_velocity_bar_sets_the_channel_velocity_with_undo()
        Dim Velocity As GFHTrackBar = Bar("Vel")
        ' Clicks one pixel inside the bar's right edge, which drives it to its top value, 127. The
        ' fake channel records each undo call as a pipe-separated string.
        C.ClickAt(Velocity.Rect.Right - 1, Velocity.Rect.Y + 5)
        Assert.Equal(127, Ch.Velocity)
        Assert.Contains("Velocity change|SignalSettings|3", Ch.UndoCalls)
    End Sub

    <Fact>
    Public Sub Update_all_refreshes_the_instrument_settings()
        Ch.Transpose = -5
        Ch.PatchText = "Organ"
        ' The transpose and patch values are set before the event is raised, so the strip can only
        ' show them if it reads them back from the channel.
        Ch.RaiseUpdateALL()
        Assert.Equal(-5, Bar("Transpose").Value)
        Assert.Contains(TestContainer.FindAll(Of GFButton)(Strip), Function(b) b.Text = "Organ")
    End Sub

    <Fact>
    Public Sub Velocity_automation_is_marked_beside_the_velocity_bar()
        Ch.Automation.Velocity = True
        Dim Velocity As GFHTrackBar = Bar("Vel")
        ' Reads the pixel 3 to the left of the bar, at its vertical middle. Integer division
        ' rounds that row down on odd heights.
        Dim Px As Color = C.Shot().GetPixel(Velocity.Rect.X - 3, Velocity.Rect.Y + Velocity.Rect.Height \ 2)
        Assert.Equal(Color.Orange.ToArgb, Px.ToArgb)
    End Sub

End Class
