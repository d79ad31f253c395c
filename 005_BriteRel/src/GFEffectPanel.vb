Imports System.Drawing.Drawing2D

''' <summary>
''' Indexes of the first three buttons of a GFEffectPanel, for SetButtonVisibility.
''' </summary>
Public Enum GfEffectButtonEnum
    Close = 0
    Options = 1
    Save = 2
End Enum

''' <summary>
''' A quick-effect strip for the main window: the effect's title (Text, else Tag) over a row of five
''' buttons. Buttons 0 to 2 pick preset 1 to 3, button 3 the default setting and button 4 removes the
''' effect. The picked button (SelectedButtonIndex, -1 for none) is drawn lit.
''' </summary>
Public Class GFEffectPanel
    Inherits Control

    Private Shared ReadOnly Captions() As String = {"1", "2", "3", "On", "Off"}
    Private ButtonVisible() As Boolean = {True, True, True, True, True}
    Private wSelectedButtonIndex As Integer = -1
    Private HoverIndex As Integer = -1

    Public Event ButtonClicked(ByVal Sender As GFEffectPanel, ByVal Index As Integer)

    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        Size = New Size(DPI.ScaleX(180), DPI.ScaleY(44))
        Font = New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    End Sub

    Public Property SelectedButtonIndex() As Integer
        Get
            Return wSelectedButtonIndex
        End Get
        Set(ByVal value As Integer)
            wSelectedButtonIndex = value
            Invalidate()
        End Set
    End Property

    Public Sub SetButtonVisibility(ByVal Index As Integer, ByVal Visible As Boolean)
        ButtonVisible(Index) = Visible
        Invalidate()
    End Sub

    ''' <summary>
    ''' The visible buttons share the row below the title equally; a hidden button has an empty
    ''' rectangle.
    ''' </summary>
    Private Function ButtonRect(ByVal Index As Integer) As Rectangle
        If Not ButtonVisible(Index) Then Return Rectangle.Empty
        Dim Count As Integer = 0, Position As Integer = 0
        For i As Integer = 0 To Captions.Length - 1
            If ButtonVisible(i) Then
                If i < Index Then Position += 1
                Count += 1
            End If
        Next
        Dim Top As Integer = DPI.ScaleY(18)
        Dim W As Single = (ClientSize.Width - 2) / CSng(Count)
        Return New Rectangle(CInt(1 + Position * W), Top, CInt(W) - 2, Math.Max(1, ClientSize.Height - Top - 2))
    End Function

    Private Function ButtonAt(ByVal P As Point) As Integer
        For i As Integer = 0 To Captions.Length - 1
            If ButtonRect(i).Contains(P) Then Return i
        Next
        Return -1
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        g.Clear(BackColor)
        Dim Title As String = If(Text <> "", Text, CStr(Tag))
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleLeft), TitleBrush As New SolidBrush(ForeColor), TitleFont As New Font(Font, FontStyle.Bold)
            g.DrawString(Title, TitleFont, TitleBrush, New RectangleF(2, 0, ClientSize.Width - 4, DPI.ScaleY(17)), Fmt)
        End Using
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleCenter)
            For i As Integer = 0 To Captions.Length - 1
                Dim R As Rectangle = ButtonRect(i)
                If R.IsEmpty OrElse R.Width < 2 Then Continue For
                Dim C1 As Color = Color.FromArgb(250, 250, 250), C2 As Color = Color.FromArgb(208, 210, 216)
                If i = wSelectedButtonIndex Then C1 = Color.FromArgb(255, 226, 140) : C2 = Color.FromArgb(240, 156, 40)
                If i = HoverIndex Then C1 = ColorsUtil.AddRGB(C1, 10, 10, 10) : C2 = ColorsUtil.AddRGB(C2, 16, 16, 16)
                Using Br As New LinearGradientBrush(R, C1, C2, LinearGradientMode.Vertical)
                    g.FillRectangle(Br, R)
                End Using
                g.DrawRectangle(Pens.DimGray, R)
                g.DrawString(Captions(i), Font, Brushes.Black, R, Fmt)
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim Index As Integer = ButtonAt(e.Location)
        If Index <> HoverIndex Then
            HoverIndex = Index
            Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        HoverIndex = -1
        Invalidate()
    End Sub

    ''' <summary>
    ''' A preset or default button becomes the selected one; the remove button clears the selection.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        If e.Button <> MouseButtons.Left Then Exit Sub
        Dim Index As Integer = ButtonAt(e.Location)
        If Index < 0 Then Exit Sub
        SelectedButtonIndex = If(Index = 4, -1, Index)
        RaiseEvent ButtonClicked(Me, Index)
    End Sub

End Class
