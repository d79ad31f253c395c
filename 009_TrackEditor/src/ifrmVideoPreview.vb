' A video preview loads a file, seeks by seconds, starts or stops playback, and reports errors.
Imports System.Math
Imports Project
Friend Interface ifrmVideoPreview
    Function LoadVideo(ByVal wFile As String) As Boolean
    Sub Seek(ByVal NewPosSecs As Double)
    Sub StartPlayback()
    Sub StopPlayback()

    ReadOnly Property VideoFile() As String
    ReadOnly Property ErrorString() As String
End Interface
