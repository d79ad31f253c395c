' Declares what a track editor form offers the project: an alignment value, a multiple-input
' switch, its project link, and per-channel focus, refresh and redraw calls.
Imports AudioEngine

Namespace ProjectInterfaces
    Public Interface iTrackEditorForm
        Property AlignXValue() As Double
        WriteOnly Property UseMultipleInput() As Boolean
        Property Project() As ProjectClass
        Sub UpdateChannelsControls()
        Sub UpdateVScrollbar()
        Sub FocusChannel(ByVal ChannelID As Long)
        Sub UpdateChannelEvents(ByVal ChannelID As Long)
        Sub RedrawChannelEvents(ByVal ChannelID As Long)
        Function IsVideoVisible() As Boolean
    End Interface
End Namespace
