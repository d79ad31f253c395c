''' <summary>
''' The list of a channel's inserts, one row each: a bypass light and the name. A left click on the
''' light toggles bypass, dragging a row moves it in the chain, a double click opens the insert, and
''' a right click asks for the insert's menu (or the work-area menu below the rows). The panel
''' changes InsertList itself before it raises the event.
''' </summary>
Public Class GFInsertPanel
    Inherits GFControlClass

    Public Class InsertObj
        Public Name As String
        Public ID As Object
        Public Bypass As Boolean

        Public Sub New(ByVal Name As String, ByVal ID As Object, ByVal Bypass As Boolean)
            Me.Name = Name
            Me.ID = ID
            Me.Bypass = Bypass
        End Sub
    End Class

    Public InsertList As New List(Of InsertObj)
    ''' <summary>
    ''' Height of one row.
    ''' </summary>
    Public InsertTotalHeight As Integer = 18
    ''' <summary>
    ''' Container pixels of the last release, where the owner opens its menus.
    ''' </summary>
    Public MouseUpX As Integer
    Public MouseUpY As Integer

    Private Const DragThreshold As Integer = 4
    Private PressIndex As Integer = -1
    Private PressY As Integer
    Private DropIndex As Integer = -1
    Private Shared TextFont As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    Private Shared RowBrush As New SolidBrush(Color.FromArgb(255, 236, 238, 242))

    Public Event EffectBypassChanged(ByVal EffID As Object, ByVal Bypass As Boolean)
    Public Event EffectShowContextMenu(ByVal EffID As Object)
    Public Event EffectShowWindow(ByVal EffID As Object)
    Public Event ListOrderChanged()
    Public Event ShowWorkAreaContextMenu()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Called after Rect.Height changes; rows are laid out from Rect at paint time, so a redraw is
    ''' all that is needed.
    ''' </summary>
    Public Sub Resize()
        Redraw()
    End Sub

    Private Function RowRect(ByVal Index As Integer) As Rectangle
        Return New Rectangle(Rect.X, Rect.Y + Index * InsertTotalHeight, Rect.Width - 1, InsertTotalHeight - 1)
    End Function

    Private Function LightRect(ByVal Index As Integer) As Rectangle
        Dim R As Rectangle = RowRect(Index)
        Return New Rectangle(R.X + 3, R.Y + (R.Height - 10) \ 2, 10, 10)
    End Function

    ''' <summary>
    ''' Row under a container Y, or -1 below the last row.
    ''' </summary>
    Private Function RowAt(ByVal Y As Integer) As Integer
        If Y < Rect.Y OrElse InsertTotalHeight < 1 Then Return -1
        Dim Index As Integer = (Y - Rect.Y) \ InsertTotalHeight
        If Index >= InsertList.Count Then Return -1
        Return Index
    End Function

    Public Overrides Function Handler_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) As Boolean
        Dim g As Graphics = e.Graphics
        g.FillRectangle(Brushes.WhiteSmoke, Rect)
        g.DrawRectangle(Pens.Gray, Rect.X, Rect.Y, Rect.Width - 1, Rect.Height - 1)
        Using Fmt As StringFormat = GFLabel.AlignedFormat(ContentAlignment.MiddleLeft)
            For i As Integer = 0 To InsertList.Count - 1
                Dim Row As Rectangle = RowRect(i)
                If Row.Bottom > Rect.Bottom Then Exit For
                g.FillRectangle(RowBrush, Row)
                g.DrawLine(Pens.Gainsboro, Row.X, Row.Bottom, Row.Right, Row.Bottom)
                Dim Light As Rectangle = LightRect(i)
                g.FillEllipse(If(InsertList(i).Bypass, Brushes.Silver, Brushes.LimeGreen), Light)
                g.DrawEllipse(Pens.DimGray, Light)
                g.DrawString(InsertList(i).Name, TextFont, If(InsertList(i).Bypass, Brushes.Gray, Brushes.Black), _
                             New RectangleF(Light.Right + 3, Row.Y, Row.Right - Light.Right - 4, Row.Height), Fmt)
            Next
        End Using
        If DropIndex >= 0 Then
            Dim Y As Integer = Rect.Y + DropIndex * InsertTotalHeight
            Using P As New Pen(Color.RoyalBlue, 2)
                g.DrawLine(P, Rect.X + 1, Y, Rect.Right - 2, Y)
            End Using
        End If
        Return True
    End Function

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseDown(sender, e)
        PressIndex = If(e.Button = MouseButtons.Left, RowAt(e.Y), -1)
        PressY = e.Y
        DropIndex = -1
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseMove(sender, e)
        If PressIndex < 0 OrElse Not HandlingMouseDown Then Exit Sub
        If DropIndex < 0 AndAlso Math.Abs(e.Y - PressY) <= DragThreshold Then Exit Sub
        Dim NewDrop As Integer = CInt(Math.Round((e.Y - Rect.Y) / CDbl(InsertTotalHeight)))
        NewDrop = Math.Min(InsertList.Count, Math.Max(0, NewDrop))
        If NewDrop <> DropIndex Then
            DropIndex = NewDrop
            Redraw()
        End If
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseUp(sender, e)
        Dim Index As Integer = PressIndex, Drop As Integer = DropIndex
        PressIndex = -1
        DropIndex = -1
        If e Is Nothing Then
            Redraw()
            Exit Sub
        End If
        MouseUpX = e.X
        MouseUpY = e.Y
        If Drop >= 0 Then
            Redraw()
            ' Dropping a row on its own place (above or below itself) changes nothing.
            If Drop = Index OrElse Drop = Index + 1 Then Exit Sub
            Dim Moved As InsertObj = InsertList(Index)
            InsertList.RemoveAt(Index)
            If Drop > Index Then Drop -= 1
            InsertList.Insert(Drop, Moved)
            RaiseEvent ListOrderChanged()
        ElseIf e.Button = MouseButtons.Left Then
            If Index >= 0 AndAlso Index = RowAt(e.Y) AndAlso LightRect(Index).Contains(e.X, e.Y) Then
                InsertList(Index).Bypass = Not InsertList(Index).Bypass
                Redraw()
                RaiseEvent EffectBypassChanged(InsertList(Index).ID, InsertList(Index).Bypass)
            End If
        ElseIf e.Button = MouseButtons.Right Then
            Dim Row As Integer = RowAt(e.Y)
            If Row >= 0 Then
                RaiseEvent EffectShowContextMenu(InsertList(Row).ID)
            Else
                RaiseEvent ShowWorkAreaContextMenu()
            End If
        End If
    End Sub

    Protected Overrides Sub Handler_DoubleClick(ByVal sender As Object, ByVal X As Integer, ByVal Y As Integer, ByVal Button As KeyEventArgs)
        Dim Row As Integer = RowAt(Y)
        If Row >= 0 AndAlso Not LightRect(Row).Contains(X, Y) Then RaiseEvent EffectShowWindow(InsertList(Row).ID)
    End Sub

End Class
