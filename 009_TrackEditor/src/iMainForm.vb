''' <summary>
''' Gives other code the main form's track editor, its closing flag, and its transport and Select
''' None click handlers. It also exposes adding an audio file to a channel at a beat position,
''' refreshing the volume button, and creating the add-audio-file dialog.
''' </summary>
Public Interface iMainForm

    ReadOnly Property TrackEditor() As frmTrackEditor
    ReadOnly Property FormIsClosing() As Boolean

    'Transport
    Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub btnRewind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub btnRecord_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

    'Track editor
    Sub mnuSelectNone_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub pvAddAudioFile(ByVal File As AudioEngine.AudioFileInfo, ByVal musicChannel As Project.AudioChannel, ByVal wBeatPos As Double, ByVal MoveEvents As Boolean)
    Sub UpdateVolumeButton()

    'Add audio file
    Function Create_frmAddAudioFile() As GlobalDefinitions.ifrmAddAudioFile

End Interface
