' Abstract channel base requiring an events object and a handler for automation first-point
' changes.
Imports AudioEngine.AutomationClass

Public MustInherit Class ChannelParentClass
    Public MustOverride ReadOnly Property EventsObj() As Object
    Public MustOverride Sub AutomationFistPointChanged(ByVal AutoType As Integer, ByVal ControllerN As Integer, ByVal NewValue As Double)

End Class
