''' <summary>
''' The main window's tool bar: a ToolStrip without a grip, drawn flat by ToolBarRenderer.
''' </summary>
Public Class ToolBarPanel
    Inherits ToolStrip

    Public Sub New()
        MyBase.New()
        GripStyle = ToolStripGripStyle.Hidden
    End Sub

End Class

''' <summary>
''' Draws a tool bar without the rounded border and the line at its bottom edge.
''' </summary>
Public Class ToolBarRenderer
    Inherits ToolStripProfessionalRenderer

    Public Sub New()
        RoundedEdges = False
    End Sub

    Protected Overrides Sub OnRenderToolStripBorder(ByVal e As ToolStripRenderEventArgs)
        If TypeOf e.ToolStrip Is ToolStripDropDown Then MyBase.OnRenderToolStripBorder(e)
    End Sub

End Class

''' <summary>
''' A check box that looks like a push button, which stays down while checked.
''' </summary>
Public Class CheckButton
    Inherits CheckBox

    Public Sub New()
        Appearance = Appearance.Button
    End Sub

End Class
