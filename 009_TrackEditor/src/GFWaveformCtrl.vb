Imports System.Math
Imports BriteRel
Imports GlobalDefinitions
Imports GlobalDefinitions.Definitions

''' <summary>
''' One audio clip on an audio lane. The lane builds a new one for every visible clip on each
''' UpdateEvents, so the control keeps no state of its own beyond what the lane sets. Rect is in
''' container coordinates and already cut to the lane's view: StartDrawBeatN holds the beats
''' hidden left of the view, and DrawLeftBorder/DrawRightBorder are False where the clip runs past
''' an edge. Mouse presses are turned into the lane's move, resize, fade, brush and selection
''' events; the lane raises them on to the editor.
''' </summary>
Public Class GFWaveformCtrl
    Inherits GFControlClass

    ''' <summary>
    ''' The cursor shown over a clip body. The editor swaps in a copy cursor while Ctrl is held
    ''' during a move.
    ''' </summary>
    Public Shared DefaultCursor As Cursor = Cursors.Default

    Public Event Clicked(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
    Public Event StartMove(ByVal Sender As GFWaveformCtrl)
    Public Event StartResize(ByVal Sender As GFWaveformCtrl, ByVal ResizeMode As ResizeModeENUM, ByVal X As Integer, ByVal Y As Integer)
    Public Event StartBrush(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)
    Public Event StartFadeIn(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
    Public Event StartFadeOut(ByVal Sender As GFWaveformCtrl, ByVal X As Integer)
    Public Event RightClicked(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)
    Public Event StartSelection(ByVal Sender As GFWaveformCtrl, ByVal X As Integer, ByVal Y As Integer)

    Public StartDrawBeatN As Double
    Public DrawLeftBorder As Boolean = True
    Public DrawRightBorder As Boolean = True
    Public PixelsPerBeat As Double = 16
    Public Selected As Boolean
    Public Muted As Boolean
    Public EventID As Long
    ''' <summary>
    ''' Start of the clip as shown (moved or resized while dragging).
    ''' </summary>
    Public BeatPos As Double
    ''' <summary>
    ''' Milliseconds into the source file where the clip starts.
    ''' </summary>
    Public WaveStartSampleMS As Double
    Public EventLengthBeats As Double
    Public Title As String = ""
    Public Gain As Double
    Public Editable As Boolean = True
    Public HasFX As Boolean
    Public FadeIN_LengthBeats As Double
    Public FadeOUT_LengthBeats As Double
    ''' <summary>
    ''' Set while a fade drag is previewed, so hovering changes no cursor.
    ''' </summary>
    Public CancelMouseMove As Boolean
    Public BorderColor As Color = Color.Gray
    Public Resizing As ResizeModeENUM = ResizeModeENUM.None
    Public WaveSnapshot As Project.WaveSnapshot
    Public MidiClock As AudioEngine.MidiClock
    Public Mode As GFTrackEventsCtrlParentClass.TrackEditorModeENUM
    ''' <summary>
    ''' A ghost left at the original place during a copy move: drawn faint, never hit.
    ''' </summary>
    Public isCopy As Boolean
    Public RecordMode As Boolean
    Public RecordPunchInMode As Boolean

    ' Pens are per control: ColorSettings.SetWaveformCtrl_Color changes their colour.
    Public WaveFormPenLEFT As New Pen(Color.FromArgb(255, 20, 50, 100))
    Public WaveFormPenRIGHT As New Pen(Color.FromArgb(255, 20, 50, 100))
    Public WaveFormPenLEFTsoft As New Pen(Color.FromArgb(255, 60, 100, 160))
    Public WaveFormPenRIGHTsoft As New Pen(Color.FromArgb(255, 60, 100, 160))

    Private BodyBrush As New SolidBrush(Color.FromArgb(255, 150, 190, 235))
    Private TitleBrush As New SolidBrush(Color.FromArgb(255, 90, 140, 210))

    Private Shared TitleFont As New Font("Arial", DPI.ScaleY(10), FontStyle.Regular, GraphicsUnit.Pixel)
    Private Shared FadeBrush As New SolidBrush(Color.FromArgb(70, Color.Black))
    Private Shared FadePen As New Pen(Color.FromArgb(200, Color.Black))
    Private Shared MutedBrush As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.FromArgb(90, Color.Black), Color.Transparent)

    Private Enum HitZoneENUM
        Body
        ResizeLeft
        ResizeRight
        FadeIn
        FadeOut
    End Enum

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Body, title bar and waveform pens all follow the lane's event colour.
    ''' </summary>
    Public Sub SetColor(ByVal NewColor As Color)
        BodyBrush.Color = Util.ColorBrightness(NewColor, 60)
        TitleBrush.Color = NewColor
        WaveFormPenLEFT.Color = Util.ColorBrightness(NewColor, -90)
        WaveFormPenRIGHT.Color = WaveFormPenLEFT.Color
        WaveFormPenLEFTsoft.Color = Util.ColorBrightness(NewColor, -40)
        WaveFormPenRIGHTsoft.Color = WaveFormPenLEFTsoft.Color
    End Sub

    Private ReadOnly Property TitleHeight As Integer
        Get
            Return CInt(TitleFont.GetHeight) + DPI.ScaleY(2)
        End Get
    End Property

    Private ReadOnly Property HandleSize As Integer
        Get
            Return DPI.ScaleX(8)
        End Get
    End Property

    ''' <summary>
    ''' X of the fade-in end and fade-out start, in container coordinates (they may lie outside Rect
    ''' when the clip is cut by the view).
    ''' </summary>
    Private Function FadeInX() As Integer
        Return CInt(Rect.X + (FadeIN_LengthBeats - StartDrawBeatN) * PixelsPerBeat)
    End Function
    Private Function FadeOutX() As Integer
        Return CInt(Rect.X + (EventLengthBeats - FadeOUT_LengthBeats - StartDrawBeatN) * PixelsPerBeat)
    End Function

    ''' <summary>
    ''' Fade handles are small squares along the top edge at the fade ends; the resize zones are the
    ''' outer ResizeEventTolerancePixels of each shown border. A clip too narrow for both zones is
    ''' only moved.
    ''' </summary>
    Private Function GetHitZone(ByVal X As Integer, ByVal Y As Integer) As HitZoneENUM
        Dim h As Integer = HandleSize
        If Y <= Rect.Y + h Then
            If Abs(X - FadeInX()) <= h \ 2 + 1 AndAlso DrawLeftBorder Then Return HitZoneENUM.FadeIn
            If Abs(X - FadeOutX()) <= h \ 2 + 1 AndAlso DrawRightBorder Then Return HitZoneENUM.FadeOut
        End If
        Dim tol As Integer = ConstantsAndTypes.ResizeEventTolerancePixels
        If Rect.Width > tol * 3 Then
            If DrawLeftBorder AndAlso X < Rect.X + tol Then Return HitZoneENUM.ResizeLeft
            If DrawRightBorder AndAlso X >= Rect.Right - tol Then Return HitZoneENUM.ResizeRight
        End If
        Return HitZoneENUM.Body
    End Function

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If CancelMouseMove OrElse isCopy OrElse e.Button <> MouseButtons.None Then Exit Sub
        Dim ct As Control = FindContainer()
        If ct Is Nothing Then Exit Sub
        If Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            ct.Cursor = Cursors.IBeam
            Exit Sub
        End If
        If Not Editable Then
            ct.Cursor = DefaultCursor
            Exit Sub
        End If
        Select Case GetHitZone(e.X, e.Y)
            Case HitZoneENUM.ResizeLeft, HitZoneENUM.ResizeRight
                ct.Cursor = Cursors.SizeWE
            Case HitZoneENUM.FadeIn, HitZoneENUM.FadeOut
                ct.Cursor = Cursors.Hand
            Case Else
                ct.Cursor = DefaultCursor
        End Select
    End Sub

    Public Overrides Sub Handler_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ct As Control = FindContainer()
        If ct Is Nothing Then Exit Sub
        If Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            ct.Cursor = Cursors.IBeam
        Else
            ct.Cursor = DefaultCursor
        End If
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If isCopy OrElse e.Button <> MouseButtons.Left Then Exit Sub
        If Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Brush Then
            RaiseEvent StartBrush(Me, e.X, e.Y)
            Exit Sub
        End If
        ' A locked clip starts a selection box, as a press on the empty lane does.
        If Not Editable Then
            RaiseEvent StartSelection(Me, e.X, e.Y)
            Exit Sub
        End If
        Select Case GetHitZone(e.X, e.Y)
            Case HitZoneENUM.FadeIn
                RaiseEvent StartFadeIn(Me, e.X)
            Case HitZoneENUM.FadeOut
                RaiseEvent StartFadeOut(Me, e.X)
            Case HitZoneENUM.ResizeLeft
                RaiseEvent StartResize(Me, ResizeModeENUM.Left, e.X, e.Y)
            Case HitZoneENUM.ResizeRight
                RaiseEvent StartResize(Me, ResizeModeENUM.Right, e.X, e.Y)
            Case Else
                RaiseEvent StartMove(Me)
        End Select
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The container hands no MouseEventArgs when it loses the focus during a press.
        If isCopy OrElse e Is Nothing Then Exit Sub
        If e.Button = MouseButtons.Right AndAlso Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            RaiseEvent RightClicked(Me, e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' Left clicks select; the right button is handled on mouse-up.
    ''' </summary>
    Public Overrides Sub Handler_Click(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As System.Windows.Forms.KeyEventArgs)
        If isCopy Then Exit Sub
        If Button.KeyCode = Keys.RButton Then Exit Sub
        If Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard Then
            RaiseEvent Clicked(Me, X, Y, Button)
        End If
    End Sub

    Protected Overrides Sub ScaleByDPI(Optional ByVal KeepPosition As Boolean = False)
        ' The lane lays clips out in screen pixels already.
    End Sub

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim r As Rectangle = Rect
        If r.Width <= 0 OrElse r.Height <= 0 Then Return True
        g.SetClip(New Rectangle(r.X, r.Y, r.Width + 1, r.Height + 1))

        Dim th As Integer = TitleHeight
        If th > r.Height \ 2 Then th = r.Height \ 2

        ' A ghost copy is a plain translucent outline.
        If isCopy Then
            Using ghost As New SolidBrush(Color.FromArgb(70, BodyBrush.Color))
                g.FillRectangle(ghost, r)
            End Using
            Using p As New Pen(Color.FromArgb(140, BorderColor))
                p.DashStyle = Drawing2D.DashStyle.Dash
                g.DrawRectangle(p, r)
            End Using
            Return True
        End If

        g.FillRectangle(BodyBrush, r)
        Dim titleRect As New Rectangle(r.X, r.Y, r.Width, th)
        g.FillRectangle(TitleBrush, titleRect)

        pvDrawWaveform(g, New Rectangle(r.X, r.Y + th, r.Width, r.Height - th))
        pvDrawFades(g, r)

        If Muted Then g.FillRectangle(MutedBrush, r)

        ' Title, with the gain and the marks right-aligned.
        Dim marks As String = ""
        If Gain <> 0 Then marks = Format(Gain, "+0.0;-0.0") & " dB"
        If HasFX Then marks = Trim(marks & " FX")
        If Muted Then marks = Trim(marks & " M")
        If RecordMode Then marks = Trim(marks & " REC")
        Using sf As New StringFormat
            sf.Trimming = StringTrimming.EllipsisCharacter
            sf.FormatFlags = StringFormatFlags.NoWrap
            sf.LineAlignment = StringAlignment.Center
            Dim markW As Integer = 0
            If marks <> "" Then
                markW = CInt(g.MeasureString(marks, TitleFont).Width) + DPI.ScaleX(4)
                Dim mr As New RectangleF(r.Right - markW, r.Y, markW, th)
                g.DrawString(marks, TitleFont, Brushes.White, mr, sf)
            End If
            ' The title starts right of the fade-in handle.
            Dim tx As Integer = HandleSize \ 2 + DPI.ScaleX(3)
            Dim tr As New RectangleF(r.X + tx, r.Y, Max(0, r.Width - markW - tx), th)
            g.DrawString(Title, TitleFont, Brushes.White, tr, sf)
        End Using

        ' Borders: only those of the clip's real ends are drawn, thicker when selected.
        Using p As New Pen(BorderColor, DPI.ScaleX(If(Selected, 2, 1)))
            g.DrawLine(p, r.X, r.Y, r.Right, r.Y)
            g.DrawLine(p, r.X, r.Bottom, r.Right, r.Bottom)
            If DrawLeftBorder Then g.DrawLine(p, r.X, r.Y, r.X, r.Bottom)
            If DrawRightBorder Then g.DrawLine(p, r.Right, r.Y, r.Right, r.Bottom)
        End Using
        If Resizing <> ResizeModeENUM.None Then
            Using p As New Pen(Color.DarkOrange, DPI.ScaleX(2))
                If Resizing = ResizeModeENUM.Left Then g.DrawLine(p, r.X, r.Y, r.X, r.Bottom)
                If Resizing = ResizeModeENUM.Right Then g.DrawLine(p, r.Right, r.Y, r.Right, r.Bottom)
            End Using
        End If
        Return True
    End Function

    ''' <summary>
    ''' One column per pixel. Each column shows the loudest snapshot value between its time and the
    ''' next column's, scaled by the clip gain and the fades. Stereo draws left above right.
    ''' </summary>
    Private Sub pvDrawWaveform(ByVal g As Graphics, ByVal area As Rectangle)
        If WaveSnapshot Is Nothing OrElse MidiClock Is Nothing OrElse PixelsPerBeat <= 0 Then Exit Sub
        If area.Height < 4 OrElse area.Width <= 0 Then Exit Sub
        Dim ratio As Double = WaveSnapshot.RatioMS
        If ratio <= 0 Then Exit Sub
        Dim chans As Integer = If(WaveSnapshot.Channels = 1, 1, 2)
        Dim bandH As Double = area.Height / chans
        Dim gainF As Double = 10 ^ (Gain / 20)

        Dim tm As Integer = 0
        Dim sampleRate As Double = MidiClock.SampleRate
        If sampleRate <= 0 Then Exit Sub
        Dim startSample As Long = MidiClock.GetSample_From_BeatN(BeatPos, tm)
        Dim prevMS As Double = WaveStartSampleMS + (MidiClock.GetSample_From_BeatN(BeatPos + StartDrawBeatN, tm) - startSample) * 1000 / sampleRate

        ' One brush per channel for the whole paint (a pen's Brush is a new object at each read).
        Using LeftBrush As New SolidBrush(WaveFormPenLEFT.Color), RightBrush As New SolidBrush(WaveFormPenRIGHT.Color)
        For px As Integer = 0 To area.Width - 1
            Dim beatOff As Double = StartDrawBeatN + (px + 1) / PixelsPerBeat
            Dim nextMS As Double = WaveStartSampleMS + (MidiClock.GetSample_From_BeatN(BeatPos + beatOff, tm) - startSample) * 1000 / sampleRate
            Dim i1 As Integer = CInt(Int(prevMS / ratio))
            Dim i2 As Integer = CInt(Int(nextMS / ratio))
            If i2 <= i1 Then i2 = i1 + 1
            ' Past a few hundred entries per pixel a stride keeps painting quick.
            Dim stp As Integer = Max(1, (i2 - i1) \ 256)
            Dim f As Double = gainF * pvFadeFactor(beatOff - 0.5 / PixelsPerBeat)
            Dim x As Integer = area.X + px
            For c As Integer = 0 To chans - 1
                Dim peak As Integer = 0
                For i As Integer = i1 To i2 - 1 Step stp
                    Dim v As Integer = WaveSnapshot(i * chans + c)
                    If v > peak Then peak = v
                Next
                Dim amp As Double = Min(1, peak / 65535 * f)
                Dim mid As Double = area.Y + bandH * c + bandH / 2
                Dim half As Integer = CInt(amp * (bandH / 2 - 1))
                Dim softPen As Pen = If(c = 0, WaveFormPenLEFTsoft, WaveFormPenRIGHTsoft)
                Dim mainBrush As Brush = If(c = 0, LeftBrush, RightBrush)
                If half > 0 Then
                    g.DrawLine(softPen, x, CInt(mid) - half, x, CInt(mid) + half)
                    g.FillRectangle(mainBrush, x, CInt(mid) - half, 1, 1)
                    g.FillRectangle(mainBrush, x, CInt(mid) + half, 1, 1)
                Else
                    g.FillRectangle(mainBrush, x, CInt(mid), 1, 1)
                End If
            Next
            prevMS = nextMS
        Next
        End Using
    End Sub

    ''' <summary>
    ''' Linear ramps: 0 at the clip start rising to 1 at the fade-in end, and 1 at the fade-out
    ''' start falling to 0 at the clip end.
    ''' </summary>
    Private Function pvFadeFactor(ByVal BeatOffset As Double) As Double
        Dim f As Double = 1
        If FadeIN_LengthBeats > 0 AndAlso BeatOffset < FadeIN_LengthBeats Then
            f = Max(0, BeatOffset / FadeIN_LengthBeats)
        End If
        Dim outStart As Double = EventLengthBeats - FadeOUT_LengthBeats
        If FadeOUT_LengthBeats > 0 AndAlso BeatOffset > outStart Then
            f = Min(f, Max(0, (EventLengthBeats - BeatOffset) / FadeOUT_LengthBeats))
        End If
        Return f
    End Function

    Private Sub pvDrawFades(ByVal g As Graphics, ByVal r As Rectangle)
        Dim startX As Integer = CInt(r.X - StartDrawBeatN * PixelsPerBeat)
        Dim endX As Integer = CInt(startX + EventLengthBeats * PixelsPerBeat)
        Dim inX As Integer = FadeInX()
        Dim outX As Integer = FadeOutX()
        Dim oldMode As Drawing2D.SmoothingMode = g.SmoothingMode
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        If FadeIN_LengthBeats > 0 Then
            Dim pts() As Point = {New Point(startX, r.Y), New Point(inX, r.Y), New Point(startX, r.Bottom)}
            g.FillPolygon(FadeBrush, pts)
            g.DrawLine(FadePen, startX, r.Bottom, inX, r.Y)
        End If
        If FadeOUT_LengthBeats > 0 Then
            Dim pts() As Point = {New Point(outX, r.Y), New Point(endX, r.Y), New Point(endX, r.Bottom)}
            g.FillPolygon(FadeBrush, pts)
            g.DrawLine(FadePen, outX, r.Y, endX, r.Bottom)
        End If
        g.SmoothingMode = oldMode
        ' Handles where a fade can be dragged from.
        If Editable AndAlso Mode = GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Standard AndAlso Not RecordMode Then
            Dim h As Integer = HandleSize
            If DrawLeftBorder Then g.FillRectangle(Brushes.White, inX - h \ 2, r.Y, h, h) : g.DrawRectangle(Pens.Black, inX - h \ 2, r.Y, h, h)
            If DrawRightBorder Then g.FillRectangle(Brushes.White, outX - h \ 2, r.Y, h, h) : g.DrawRectangle(Pens.Black, outX - h \ 2, r.Y, h, h)
        End If
    End Sub

End Class
