' Lets the user choose where a new audio file goes in the project: at the start, after the end of
' an existing clip, at the project end, or at the cursor position passed in. The list shows every
' clip from the project's audio channels, or only from music channels when CheckBox1 is ticked,
' sorted by beat position with start and end times. On Add, the chosen position is written into
' CurPosition and the dialog returns OK. Callers must set Project before showing the form, because
' Load reads its clock. A timer steps a frame counter that drives a small animated illustration in
' Panel1.
Option Explicit On
Imports GlobalDefinitions
Imports System.Collections.Generic
Imports System.IO
Imports AudioEngine
Imports Project
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports BriteRel

Public Class frmAddAudioFile
    Implements ifrmAddAudioFile

    Public File As String
    Public Project As Project.ProjectClass
    ''' <summary>
    ''' On entry, the cursor position shown in RadioButton4's caption; after OK, the chosen insert
    ''' position. Seconds and beats are treated as the same unit, which holds because Load insists
    ''' on 60 BPM.
    ''' </summary>
    Public CurPosition As Double
    Public SelectedPos As Double

    ''' <summary>
    ''' List entry for one clip, kept in each ListViewItem's Tag so btnAdd can find the real wave
    ''' event again by ID and ChannelID.
    ''' </summary>
    Private Class AudioEvent
        Inherits GlobalDefinitions.MusicTabEvent
        Implements IComparable(Of AudioEvent)
        ''' <summary>
        ''' Holds the clip's length in milliseconds, copied from LengthMS, which UpdateEventsView
        ''' adds to the start position.
        ''' </summary>
        Public EndMS As Long

        ''' <summary>
        ''' Orders clips by BeatPos only. Equal positions compare as 0, and List.Sort is not stable,
        ''' so such clips may be listed in any order.
        ''' </summary>
        Public Function CompareTo(ByVal other As AudioEvent) As Integer Implements IComparable(Of AudioEvent).CompareTo
            If Me.BeatPos < other.BeatPos Then Return -1
            If Me.BeatPos > other.BeatPos Then Return 1
            Return 0
        End Function


    End Class

    Private Sub frmAddAudioFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' At 60 BPM a beat lasts one second, so beat numbers from the clock can be used directly
        ' as seconds. Any other tempo leaves the clip list unfilled.
        If Me.Project.AudioEngineOBJ.MidiClock.BPM <> 60 Then
            MsgBox("Invalid BPM, must be 60", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        RadioButton4.Text += " (" + GlobalDefinitions.Util.GetMinutesSecsCaption(Me.CurPosition, False, False) + ")"

        Label1.Text = Path.GetFileNameWithoutExtension(Me.File)
        UpdateEventsView()
    End Sub

    Private Sub UpdateEventsView()

        If Me.Project Is Nothing Then Exit Sub

        Me.MusicEventsView1.Tag = 1
        Me.MusicEventsView1.Items.Clear()


        Dim AllEvents As List(Of AudioEvent) = New List(Of AudioEvent)
        For Each CH As Project.AudioChannel In Me.Project.AudioChannels
            ' A channel is skipped only when the music-only box is ticked and the channel is not a
            ' music channel.
            If CH.IsMusicChannel Or Not Me.CheckBox1.Checked Then
                For Each WE As AudioEngine.WaveEventClass In CH.AudioEngineEvents.EventsList
                    Dim MTE As AudioEvent = New AudioEvent
                    MTE.BeatPos = WE.BeatPos
                    MTE.ID = WE.ID
                    MTE.ChannelID = CH.ID
                    MTE.Title = WE.Title
                    MTE.Selected = WE.Selected
                    MTE.EndMS = CLng(WE.LengthMS)
                    AllEvents.Add(MTE)
                Next
            End If
        Next

        ' With no clips, the list is left cleared.
        If AllEvents.Count() = 0 Then Exit Sub

        AllEvents.Sort()


        ' The array is sized to the clip count so all rows go into the ListView in one AddRange
        ' call.
        Dim Items(AllEvents.Count() - 1) As System.Windows.Forms.ListViewItem

        Dim i As Integer = 0
        Dim StartSample As Long
        Dim EndSample As Long

        For Each MTE As AudioEvent In AllEvents

            ' Example: a start sample of 88200 at a SampleRate of 44100 gives StartTime 2 s, and
            ' EndMS 1500 adds 66150 samples, giving EndSample 154350 and an end time of 3.5 s.
            StartSample = Me.Project.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(MTE.BeatPos, 0)
            Dim StartTime As Double = StartSample / AudioEngine.AE.SampleRate
            EndSample = CLng(StartSample + (MTE.EndMS * AudioEngine.AE.SampleRate / 1000))
            Dim EndTime As Double = EndSample / AudioEngine.AE.SampleRate

            Items(i) = New System.Windows.Forms.ListViewItem(GlobalDefinitions.Util.GetMinutesSecsCaption(StartTime, False, False))
            Items(i).SubItems.Add(GlobalDefinitions.Util.GetMinutesSecsCaption(EndTime, False, False))
            Items(i).SubItems.Add(MTE.Title)
            Items(i).Tag = MTE
            Items(i).Selected = False
            i += 1
        Next


        Me.MusicEventsView1.Items.AddRange(Items)
        Me.MusicEventsView1.Tag = Nothing
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        UpdateEventsView()
    End Sub

    ''' <summary>
    ''' Picking a clip switches the choice to "after clip", so the selection is what Add uses.
    ''' </summary>
    Private Sub MusicEventsView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicEventsView1.SelectedIndexChanged
        Me.RadioButton2.Checked = True
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The option chosen on the radio buttons sets CurPosition. With no clip selected under "after
    ''' clip", the dialog stays open. RadioButton4 keeps the value passed in.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        If Me.RadioButton1.Checked Then
            Me.CurPosition = 0
        ElseIf Me.RadioButton2.Checked Then
            If MusicEventsView1.SelectedItems.Count = 0 Then
                MsgBox("Please select a clip from the list", MsgBoxStyle.Exclamation, "Easy audio mixer")
                Exit Sub
            End If
            Dim TabEv As GlobalDefinitions.MusicTabEvent = CType(MusicEventsView1.SelectedItems(0).Tag, GlobalDefinitions.MusicTabEvent)
            Dim WE As AudioEngine.WaveEventClass = Me.Project.Util.FindEvent(TabEv.ID, TabEv.ChannelID, False)
            ' The new file starts at the end beat of the selected clip's wave event, looked up by
            ' its ID and channel.
            Me.CurPosition = WE.GetEndBeatN(Me.Project.AudioEngineOBJ.MidiClock, 0)
        ElseIf Me.RadioButton3.Checked Then
            Me.CurPosition = Me.Project.Util.GetProjectLength()
        ElseIf Me.RadioButton4.Checked Then
            'do nothing
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Panel1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint
        ' Reseeding with a fixed seed replays the same random sequence on every repaint, so the
        ' waveform bars don't flicker between frames.
        Rnd(-1)
        Randomize(20)

        If Me.TmrAnimation.Enabled Then
            'do nothing
        Else
            ' With the timer stopped, the picture always shows the first, still frame.
            Me.AnimationFrameN = 0
        End If

        Dim Rect As Rectangle = Panel1.ClientRectangle

        e.Graphics.FillRectangle(Brushes.Snow, Rect)

        Dim w As Integer = Rect.Width
        Dim h As Integer = Rect.Height

        Dim Clip1 As Rectangle = New Rectangle(0, CInt(h * 0.2), CInt(w * 0.3), CInt(h * 0.3))
        Dim Clip2 As Rectangle = New Rectangle(CInt(w * 0.2), CInt(h * 0.5), CInt(w * 0.2), CInt(h * 0.3))
        Dim Clip3 As Rectangle = New Rectangle(CInt(w * 0.4), CInt(h * 0.2), CInt(w * 0.6), CInt(h * 0.3))
        Dim NewClip As Rectangle = New Rectangle(CInt(w * 0.4), CInt(h * 0.35), CInt(w * 0.4), CInt(h * 0.3))
        DrawClip(e.Graphics, Clip1, System.Drawing.Color.LightSlateGray)
        DrawClip(e.Graphics, Clip2, System.Drawing.Color.SeaGreen)

        Dim StartFrame As Integer = 20
        Dim FadeFrame As Integer = 15
        Dim MoveFrame As Integer = 50
        ' EndFrame is 85. Frames 0 to 19 are still. Frames 20 to 35 slide Clip3 right, because
        ' Select takes the first matching Case and so frame 35 falls in the slide. Frames 36 to 85
        ' show the inserted clip, and frame 86 resets to 0.
        Dim EndFrame As Integer = StartFrame + FadeFrame + MoveFrame

        ' Example: a panel 300 px wide makes NewClip 120 px wide, so 8 px per frame. At frame 35,
        ' Clip3 has moved 120 px, from x 120 to 240, which is exactly NewClip.Right.
        Dim pxPerFrame As Double = NewClip.Width / FadeFrame

        Dim Move As Boolean = False
        Select Case Me.AnimationFrameN
            Case Is < (StartFrame)
                'do nothing
            Case (EndFrame + 1) To Integer.MaxValue
                Me.AnimationFrameN = 0
            Case StartFrame To StartFrame + FadeFrame
                Clip3.Offset(CInt(pxPerFrame * (Me.AnimationFrameN - StartFrame)), 0)
            Case StartFrame + FadeFrame To EndFrame
                Clip3.X = NewClip.Right
                Move = True
        End Select

        DrawClip(e.Graphics, Clip3, System.Drawing.Color.LightSlateGray)
        e.Graphics.TextRenderingHint = TextRenderingHint.AntiAlias

        If Move Then
            ' Shades the full height of the new clip's column behind it.
            e.Graphics.FillRectangle(Brushes.LemonChiffon, NewClip.X, 0, NewClip.Width, h)
            DrawClip(e.Graphics, NewClip, System.Drawing.Color.DarkCyan)
            e.Graphics.DrawString("New clip", Me.Font, Brushes.Blue, CSng(w * 0.42), CSng(DPI.ScaleY(2)))
        End If

        ' wPen is shared with DrawClip, which resets its width to 1 on each call, so the width
        ' must be set again here for the 2 px cursor line.
        wPen.Width = CSng(DPI.ScaleX(2))
        wPen.Color = Color.Blue
        e.Graphics.DrawLine(wPen, CInt(w * 0.4), 0, CInt(w * 0.4), h)
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        e.Graphics.DrawString("Cursor", Me.Font, Brushes.Black, CSng(w * 0.4), h - Me.Font.GetHeight - DPI.ScaleY(2))

        ' DrawRectangle covers Width+1 by Height+1 pixels, so shrinking by one keeps the border
        ' inside the client area.
        Rect.Width -= 1
        Rect.Height -= 1
        e.Graphics.DrawRectangle(Pens.SteelBlue, Rect)
    End Sub

    Dim wPen As Pen = New Pen(Color.Black)
    Dim ShadowPen As Pen = New Pen(Color.FromArgb(80, 128, 128, 130))
    ''' <summary>
    ''' Draws a one-pixel shadow offset down-right, a white body, a centre line, then vertical bars
    ''' one pen width apart with random heights up to 80% of the clip height, and finally a slate
    ''' border. The bars take Rnd values in drawing order, so the clips must always be drawn in the
    ''' same order after the reseed.
    ''' </summary>
    Private Sub DrawClip(ByVal g As Graphics, ByVal Rect As Rectangle, ByVal PenColor As Color)

        wPen.Width = CSng(DPI.ScaleX(1))
        ShadowPen.Width = CSng(DPI.ScaleX(1))

        Rect.Offset(DPI.ScaleX(1), DPI.ScaleY(1))
        g.DrawRectangle(ShadowPen, Rect)
        Rect.Offset(0 - DPI.ScaleX(1), 0 - DPI.ScaleY(1))

        g.FillRectangle(Brushes.White, Rect)

        wPen.Color = PenColor

        Dim hmax As Integer = CInt(Rect.Height * 0.8)
        Dim Mid As Integer = Rect.Top + Rect.Height \ 2

        g.SmoothingMode = SmoothingMode.AntiAlias
        g.DrawLine(wPen, Rect.Left, Mid, Rect.Right, Mid)

        Dim h As Integer
        For X As Single = Rect.Left To Rect.Right Step wPen.Width
            h = CInt(Rnd() * hmax)
            g.DrawLine(wPen, X, CSng(Mid - h \ 2), X, CSng(Mid + h \ 2))
        Next

        g.SmoothingMode = SmoothingMode.Default
        wPen.Color = Color.SlateGray
        g.DrawRectangle(wPen, Rect)
    End Sub

    ''' <summary>
    ''' Advanced by the timer, and read and wrapped back to 0 by Panel1_Paint.
    ''' </summary>
    Private AnimationFrameN As Integer

    Private Sub TmrAnimation_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrAnimation.Tick
        Me.AnimationFrameN += 1
        ' Forces a repaint so Panel1_Paint draws the next frame.
        Panel1.Invalidate()
    End Sub

    Property Checkbox1_Checked() As Boolean Implements ifrmAddAudioFile.Checkbox1_Checked
        Get
            Checkbox1_Checked = CheckBox1.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBox1.Checked = value
        End Set
    End Property
    Property Checkbox2_Checked() As Boolean Implements ifrmAddAudioFile.Checkbox2_Checked
        Get
            Checkbox2_Checked = CheckBox2.Checked
        End Get
        Set(ByVal value As Boolean)
            CheckBox2.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' Private interface members forward to the public fields, so code holding only
    ''' ifrmAddAudioFile reads and writes the same state.
    ''' </summary>
    Private Property CurPosition1() As Double Implements ifrmAddAudioFile.CurPosition
        Get
            Return Me.CurPosition
        End Get
        Set(ByVal value As Double)
            Me.CurPosition = value
        End Set
    End Property

    Private Property File1() As String Implements ifrmAddAudioFile.File
        Get
            Return Me.File
        End Get
        Set(ByVal value As String)
            Me.File = value
        End Set
    End Property


    Public Overloads Function ShowDialog(ByVal Owner As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements ifrmAddAudioFile.ShowDialog
        Return MyBase.ShowDialog(Owner)
    End Function

    Private Property Project1() As Object Implements GlobalDefinitions.ifrmAddAudioFile.Project
        Get
            Return Me.Project
        End Get
        Set(ByVal value As Object)
            ' The interface passes the project as Object. Any value that is not a ProjectClass
            ' makes CType throw InvalidCastException.
            Me.Project = CType(value, Project.ProjectClass)
        End Set
    End Property
End Class
