''' <summary>
''' Declares the contract for the main editor window. It covers click handlers for transport,
''' channel and menu commands, and adding an audio file to a channel at a beat position. It also
''' covers channel selection, noise gate and EQ option lists and selections, bottom panel refreshes,
''' clearing mute and solo, and undo, redo and save. Its events report noise gate, post EQ, FX
''' template and bottom panel changes, each tagged with a channel ID. A second, one-method interface
''' passes status text to a splash screen.
''' </summary>
Public Interface iMainFormKC
    Sub btnStart_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub btnStop_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub btnRecord_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub btnRewind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Sub mnuSelectNone_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    Sub pvAddAudioFile(ByVal File As AudioEngine.AudioFileInfo, ByVal musicChannel As Project.AudioChannel, ByVal wBeatPos As Double, ByVal MoveEvents As Boolean)
    Sub SelectChannel(ByVal ChannelID As Long)
    Sub UpdateVolumeButton()
    Event BottomPanelUpdate_Finished()
    Sub SelectNoiseGateSetting(ByVal ChannelID As Long, ByVal RadioButtonName As String)
    Sub GetNoiseGateOptions(ByRef OptionsCaption As List(Of KC_Classes.TextAndTag_Class))
    Function GetNoiseGateSelectedSetting() As String
    Sub SelectEQSetting(ByVal ChannelID As Long, ByVal RadioButtonName As String)
    Sub GetEQOptions(ByRef OptionsCaption As List(Of KC_Classes.TextAndTag_Class))

    Event FXTemplateListChanged(ByVal ChannelID As Long)
    Event NoiseGateClicked(ByVal ChannelID As Long, ByVal Caption As String)
    Event PostEQClicked(ByVal ChannelID As Long, ByVal Caption As String)
    Event BottomPanel_ValuesChanged(ByVal ChannelID As Long)
    Function GetEQSelectedSetting() As String
    Function Create_frmAddAudioFile() As GlobalDefinitions.ifrmAddAudioFile
    Sub ClearAllMute()
    Sub ClearAllSolo()
    Sub UpdateBottomPanel_VoiceRemovalTrackBar(ByVal ChannelID As Long, ByVal NewValue As Integer)
    Sub UpdateBottomPanel_FXTemplateList(ChannelID As Long)

    Sub btnAddMusicFile_Click(ByVal sender As Object)
    Function mnuAddMusicChannel_Click(ByVal sender As Object) As Long
    Function mnuAddRecordingChannel_Click(ByVal sender As Object) As Long
    Sub UndoClick()
    Sub RedoClick()
    Function SaveProjectClick() As Boolean
End Interface

''' <summary>
''' Lets callers push a new status string to any implementer without depending on a concrete form.
''' </summary>
Public Interface splashInterface
    Sub ChangeStatus(ByVal NewStatus As String)
End Interface
