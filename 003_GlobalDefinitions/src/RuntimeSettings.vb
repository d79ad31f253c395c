''' <summary>
''' Holds process-wide objects shared across forms. SetupGlobalObjs copies the DLL path, driver mode
''' and ASIO and WDM settings from GlobalSettings into the audio engine when it is called, so it has
''' to run after those settings are loaded. The file also defines frmTrackEditorSettings, whose
''' constructor overrides the field default so the ruler starts in minutes and seconds, with cursor
''' following switched on.
''' </summary>
Public Class RuntimeSettings
    Public Shared GlobalSettings As GlobalSettings = New GlobalSettings

    Public Shared wmfObj As New WMFLib.clsWMF

    Public Shared VSTOwnerForm As System.Windows.Forms.Form

    Public Shared frmMainObj As System.Windows.Forms.Form
    Public Shared frmRecordHelpObj As System.Windows.Forms.Form

    Public Shared Sub SetupGlobalObjs()
        AudioEngine.AE.DLLPath = Util.GetAbsolutePath(GlobalSettings.DLLPath, True)
        AudioEngine.AE.DriverMode = GlobalSettings.Engine.AudioMode
        AudioEngine.AE.ASIOSettings = GlobalSettings.Engine.ASIO
        AudioEngine.AE_WDM.WDMSettings = GlobalSettings.Engine.WDM

        BriteRel.Settings.InsertCaption = "Effect"
        BriteRel.Settings.InsertPluralCaption = "Effects"
    End Sub
End Class

Public Class frmTrackEditorSettings
    Enum RulerFormatEnum
        BarBeats
        MinutesSecs
    End Enum

    Public RulerFormat As RulerFormatEnum = RulerFormatEnum.BarBeats
    Public FollowCursor As Boolean = True

    Public Sub New()
        RulerFormat = RulerFormatEnum.MinutesSecs
    End Sub
End Class
