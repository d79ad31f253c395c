Imports System.Drawing.Drawing2D

''' <summary>
''' A knob for one effect parameter: title on top, the knob, and the value with its units below.
''' Dragging up or down turns it (150 pixels span the whole range); a right click asks the owner to
''' reset it. CurValue, MinValue and MaxValue are in the parameter's own units.
''' </summary>
Public Class GFPotParameter
    Inherits GFControlClass

    Public CurValue As Single
    Public MinValue As Single = 0
    Public MaxValue As Single = 1
    ''' <summary>
    ''' The pattern is passed to VB Format when the value is drawn.
    ''' </summary>
    Public FormatString As String = "#0.0"
    ''' <summary>
    ''' Only the shown value is multiplied; CurValue and ValueChanged stay in parameter units.
    ''' </summary>
    Public ValueDisplayMultiplier As Single = 1

    Private Title As String
    Private Units As String
    ''' <summary>
    ''' PotW and PotH size the knob ellipse, which is centred in Rect by PotRect.
    ''' </summary>
    Private PotW As Integer
    Private PotH As Integer

    ''' <summary>
    ''' Dragging the full range takes 150 pixels, whatever the parameter's units.
    ''' </summary>
    Private Const DragPixels As Integer = 150
    Private DragStartY As Integer
    Private DragStartValue As Single
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)

    Public Event ValueChanged(ByVal Sender As Object, ByVal NewValue As Single)
    Public Event RClick(ByVal Sender As Object)

    Public Sub New(ByVal Title As String, ByVal Units As String, ByVal PotW As Integer, ByVal PotH As Integer)
        Me.Title = Title
        Me.Units = Units
        Me.PotW = PotW
        Me.PotH = PotH
    End Sub

    Private Function PotRect() As Rectangle
        ' The knob is centred horizontally and starts 16 pixels down, below the 14-pixel title
        ' row.
        Return New Rectangle(Rect.X + (Rect.Width - PotW) \ 2, Rect.Y + 16, PotW, PotH)
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        Dim Pot As Rectangle = PotRect()
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.TopCenter)
            g.DrawString(Title, TextFont, Brushes.Black, New RectangleF(Rect.X, Rect.Y, Rect.Width, 14), Fmt)
            ' Example: CurValue 0.25, multiplier 100 and "#0.0" show "25.0".
            Dim Shown As String = Format(CurValue * ValueDisplayMultiplier, FormatString)
            If Units <> "" Then Shown &= " " & Units
            g.DrawString(Shown, TextFont, Brushes.Black, New RectangleF(Rect.X, Pot.Bottom + 2, Rect.Width, 14), Fmt)
        End Using

        ' The smoothing mode is saved here and restored at the end, so later drawing on the same
        ' Graphics is not antialiased.
        Dim OldMode As SmoothingMode = g.SmoothingMode
        g.SmoothingMode = SmoothingMode.AntiAlias
        Using Br As New LinearGradientBrush(Pot, Color.White, Color.DarkGray, LinearGradientMode.ForwardDiagonal)
            g.FillEllipse(Br, Pot)
        End Using
        g.DrawEllipse(Pens.DimGray, Pot)
        ' The pointer sweeps 270 degrees, from down-left (minimum) to down-right (maximum).
        Dim Angle As Double = (135 + 270 * Fraction()) * Math.PI / 180
        Dim CX As Single = Pot.X + Pot.Width / 2.0F, CY As Single = Pot.Y + Pot.Height / 2.0F
        Using P As New Pen(Color.FromArgb(40, 40, 40), 2)
            ' The pointer runs from 15% to 45% of the knob's size out from the centre, leaving the
            ' middle clear.
            g.DrawLine(P, CX + CSng(Math.Cos(Angle) * Pot.Width * 0.15), CY + CSng(Math.Sin(Angle) * Pot.Height * 0.15), _
                       CX + CSng(Math.Cos(Angle) * Pot.Width * 0.45), CY + CSng(Math.Sin(Angle) * Pot.Height * 0.45))
        End Using
        g.SmoothingMode = OldMode
        Return True
    End Function

    Private Function Fraction() As Double
        ' A zero span would divide by zero, so the pointer rests at the minimum.
        If MaxValue = MinValue Then Return 0
        Return Math.Min(1, Math.Max(0, (CurValue - MinValue) / (MaxValue - MinValue)))
    End Function

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A right press raises RClick but still records the drag start. The move handler only acts
        ' on the left button, so a right drag changes nothing.
        If e.Button = MouseButtons.Right Then
            RaiseEvent RClick(Me)
        End If
        ' The start is recorded on each press, so a drag moves the value relative to where it was
        ' instead of jumping.
        DragStartY = e.Y
        DragStartValue = CurValue
        MyBase.Handler_MouseDown(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If HandlingMouseDown AndAlso e.Button = MouseButtons.Left Then
            ' Moving up lowers e.Y, so the difference is positive and raises the value. Example:
            ' range 0..1 dragged up 30 pixels adds 30/150 = 0.2.
            Dim NewValue As Single = DragStartValue + (DragStartY - e.Y) * (MaxValue - MinValue) / DragPixels
            NewValue = Math.Min(MaxValue, Math.Max(MinValue, NewValue))
            ' Redraw and ValueChanged happen only when the clamped value really changes, for
            ' example not when dragging past the maximum.
            If NewValue <> CurValue Then
                CurValue = NewValue
                Redraw()
                RaiseEvent ValueChanged(Me, CurValue)
            End If
        End If
        MyBase.Handler_MouseMove(sender, e)
    End Sub

End Class
