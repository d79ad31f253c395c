Imports AudioEngine

Namespace ProjectInterfaces
    Public Interface iTrackEditorForm
        Property AlignXValue() As Double
        ''' <summary>
        ''' Write-only: callers can set it but never read it back.
        ''' </summary>
        WriteOnly Property UseMultipleInput() As Boolean
    End Interface
End Namespace
