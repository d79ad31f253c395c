''' <summary>
''' Display settings shared by every channel strip. The host sets the captions from its own
''' settings and switches the in/out row.
''' </summary>
Public NotInheritable Class Settings
    ''' <summary>
    ''' Shows the input/output device row of the audio and MIDI strips.
    ''' </summary>
    Public Shared ShowInOutSettings As Boolean = True
    Public Shared LightColors As Boolean = False
    Public Shared InsertCaption As String = "Insert"
    Public Shared InsertPluralCaption As String = "Inserts"
End Class
