''' <summary>
''' Fixes compile-time feature switches, the product name and window caption strings, the project
''' file extension, the transport step sizes and the undo depth as constants. Because they are
''' Const, each value is built into the code that uses it, so changing one means rebuilding that
''' code. Several Boolean switches are given 0 instead of False; VB converts 0 to False, so those
''' features are off. Of the Debug switches, only the auto tuner display is on. Forward and rewind
''' move in steps of 1, 5 or 10 beats.
''' </summary>
Public Class ProgramSettings
    Public Const Version As String = "2.4"
    Public Const AllowRecord As Boolean = True
    Public Const AllowMidiChannels As Boolean = 0
    Public Const AllowSubGroups As Boolean = False
    Public Const AllowAuxiliars As Boolean = False
    Public Const AllowMains As Boolean = True
    Public Const AllowTempoChanges As Boolean = False
    Public Const AllowMusicChannel As Boolean = True
    Public Const AllowVideo As Boolean = True
    Public Const AllowASIO As Boolean = True
    Public Const AllowVST As Boolean = True
    Public Const AllowVSTi As Boolean = 0
    Public Const AllowAutomation As Boolean = True
    Public Const ChannelShowAutomationButton As Boolean = 0
    Public Const AllowVSTAutomation As Boolean = 0

    Public Const Software As String = "EasyAudioMixer"
    Public Const FolderName = "Easy audio mixer 2"

    Public Const MainWindowCaption As String = "Easy audio mixer"

    Public Const ProjectExtension As String = ".dravatix"

    Public Const StopWhenEndReached As Boolean = True

    Public Const SingleChannelRecording As Boolean = True
    Public Const RecordingUsesDefaultDevice As Boolean = True
    Public Const RecordAutoCreateChannel As Boolean = True

    Public Const WaveEventsDropsShadow As Boolean = True

    Public Const WebsiteURL As String = "http://www.audio-mixer.example"
    Public Const CodecPackLink As String = "http://www.audio-mixer.example/links/eam-codecs.html"

    Public Const ChannelSettingsPanel As Boolean = True

    Public Const AllowTrackEditorClose As Boolean = 0
    Public Const AllowMutePunchIn As Boolean = False
    Public Const AllowSetTrackVisibility As Boolean = 0
    Public Const AllowMusicLibrary As Boolean = True
    Public Const ShowBottomPropertiesBar As Boolean = True

    Public Const ForwardRewindBeatsFINE As Double = 1
    Public Const ForwardRewindBeats As Double = 5
    Public Const ForwardRewindBeatsLARGE As Double = 10

    Public Const BackupActionCount As Integer = 10

    Public Const MainsAlwaysAtLast As Boolean = True

    Public Const DebugAutoCreateProject As Boolean = 0
    Public Const DebugAutoLoadProject As Boolean = 0
    Public Const DebugSkipFileModifiedCheck As Boolean = 0
    Public Const DebugShowAutoTuner As Boolean = True
End Class
