''' <summary>
''' Base of the volume bar and the pan control. A left press starts a change: the value follows the
''' mouse (ValueAtX) until the release; a right press puts back the default value (0) and asks the
''' owner to apply its default. The control keeps its own Value and reports every change.
''' </summary>
Public MustInherit Class GFDragBar
    Inherits GFControlClass

    Public Value As Double
    Public BackBrush As Brush

    Private wChanging As Boolean

    Public Event ValueChanged(ByVal NewValue As Double)
    Public Event StartValueChange()
    Public Event EndValueChange()
    Public Event SetDefaultValue()

    Protected MustOverride Function ValueAtX(ByVal X As Integer) As Double

    Private Sub SetFromX(ByVal X As Integer)
        Dim NewValue As Double = ValueAtX(X)
        If NewValue = Value Then Exit Sub
        Value = NewValue
        Redraw()
        RaiseEvent ValueChanged(Value)
    End Sub

    Public Overrides Sub Handler_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        MyBase.Handler_MouseDown(sender, e)
        If e.Button = MouseButtons.Right Then
            Value = 0
            Redraw()
            RaiseEvent SetDefaultValue()
        ElseIf e.Button = MouseButtons.Left Then
            wChanging = True
            RaiseEvent StartValueChange()
            SetFromX(e.X)
        End If
    End Sub

    Public Overrides Sub Handler_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If wChanging AndAlso HandlingMouseDown Then SetFromX(e.X)
        MyBase.Handler_MouseMove(sender, e)
    End Sub

    Public Overrides Sub Handler_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If wChanging Then
            wChanging = False
            RaiseEvent EndValueChange()
        End If
        MyBase.Handler_MouseUp(sender, e)
    End Sub

End Class
