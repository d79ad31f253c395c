' Settings and results exchanged through the XML parameter file. Mode selects the extract or
' encode workflow, the matching options object configures it, and Result carries outcome values
' back when the file is rewritten.
Imports System.Xml.Serialization

Public Class vtParameters

    Public Enum ModeEnum
        Extract
        Encode
    End Enum

    ''' <summary>
    ''' Defaults to Extract, the first enum member, when the XML omits it.
    ''' </summary>
    Public Mode As ModeEnum
    Public FileVersion As String = "1.0"

    Public Class ExtractOptionsClass
        Public SourceVideo As String
        Public SnapshotsFolder As String
        Public OutputAudioFile As String
        Public FrameIntervalSecs As Double
        Public SnapFilesPrefix As String
        Public ExtractAudioOnly As Boolean
        Public StartWhenLoaded As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public CloseWhenFinished As Boolean
    End Class

    Public Class EncodeOptionsClass
        Public SourceVideo As String
        Public SourceAudio As String
        Public OutputFile As String
        Public GetBitrateFromSource As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public BrowseOutputFileOnLoad As Boolean
        Public StartWhenLoaded As Boolean
        Public CloseWhenFinished As Boolean
        Public OptionPlayVideoFile As Boolean
        Public WMF_VideoKbps As Integer
        Public WMF_AudioBytesPerSec As Integer
    End Class

    Public Class ResultClass
        ''' <summary>
        ''' Starts at -1, so a file written back without this field being changed still shows -1.
        ''' </summary>
        Public ExitCode As Integer = -1
        Public ExitString As String
        Public ExtraInfo As String
        Public TotalSnaps As Integer
        Public OptionPlayVideoFile As Boolean
    End Class

    ''' <summary>
    ''' Created up front so that each section exists even when the XML lacks it.
    ''' </summary>
    Public ExtractOptions As New ExtractOptionsClass
    Public EncodeOptions As New EncodeOptionsClass
    Public Result As New ResultClass

End Class
