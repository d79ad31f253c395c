' Keeps the application's persisted settings and checks which optional encoders this machine can
' use. GlobalSettings holds shared path templates, the engine and main-window settings objects and
' the MRU list. Its shared constructor resolves the settings folder, LoadSettings fills the
' objects from files and SaveSettings writes them back. Both report only VST-list failures,
' through their Boolean result and ErrorString. MainWindowSettings is one of the serialized
' objects. GFEnvironment probes for the LAME library and an AAC encoder once per run, caching each
' answer, and reads Windows Media Player's track folders from the registry.
Imports System.IO
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports AudioEngine.AE
Imports AudioEngine.WDM

Public Class GlobalSettings
  ''' <summary>
  ''' Brace placeholders such as {CommonApplicationData} are passed through Util.GetAbsolutePath
  ''' before use; the shared constructor overwrites this field with its resolved form.
  ''' </summary>
  Public Shared SettingsPath As String = "{CommonApplicationData}\Easy audio mixer 2\Settings"

  Public Const PathVSTListXML As String = "\vstlist.xml"

  ''' <summary>
  ''' Shared field initializers run before the shared constructor body, so this keeps the unresolved
  ''' form, e.g. "{CommonApplicationData}\Easy audio mixer 2\Settings\Engine.xml". That is why every
  ''' use wraps it in Util.GetAbsolutePath, while the VST list path joins the already resolved
  ''' SettingsPath directly.
  ''' </summary>
  Public Shared EngineSettingsPath As String = GlobalSettings.SettingsPath & "\Engine.xml"
  Public Shared MainWindowSettingsPath As String = GlobalSettings.SettingsPath & "\MainWindow.xml"

  Public Const PathAudioLibraryFolders As String = "\musiclibraryfolders.txt"
  Public Const PathAudioLibraryFile As String = "\musiclibraryfiles*.dat"
  Public Const AudioLibraryStartCounter As Integer = 3
  Public Const PathAudioLibraryWindowSettings As String = "\musiclibrarywindow.xml"


  Public Shared VSTPresetsPath As String = "{CommonApplicationData}\Easy audio mixer 2\VSTPresets"
  Public Shared EffectsTemplatePath As String = "{CommonApplicationData}\Easy audio mixer 2\Effects"
  Public Shared ProjectsTemplatePath As String = "{CommonApplicationData}\Easy audio mixer 2\Projects"
  Public Shared NewProjectsPath As String = "{MyDocuments}\Easy audio mixer 2"
  Public Shared EAM_QuickEffectPresetsPATH As String = "{CommonApplicationData}\Easy audio mixer 2\EAM Quick Presets"

  Public Shared IconPath As String = "{AppEXE}\Icons"
  Public Shared DLLPath As String = "{AppEXE}\Dlls"
  Public Shared VSTTesterPath As String = "{AppExe}\VstTester.exe"


  Public Shared MP3EncoderExe As String = "{AppEXE}\Mp3Encoder.exe"
  Public Shared VideoToolsExe As String = "{AppEXE}\VideoTools.exe"
  Public Shared HelpViewerExe As String = "{AppEXE}\HelpViewer.exe"
  Public Shared MP4EncoderExe As String = "{AppEXE}\MP4 Encoder.exe"

  Public Class ExitTasks_Class
    Public ResetVST As Boolean = False
  End Class


  ''' <summary>
  ''' SaveSettings reads ResetVST. When it is True, the VST list is cleared before it is written.
  ''' </summary>
  Public Shared ExitTasks As ExitTasks_Class = New ExitTasks_Class


  Public Class EngineSettings
    Public AlwaysOn As Boolean = False
    Public AudioMode As DriverMode_Enum = DriverMode_Enum.ASIO
    Public DefaultInput As String = ""

    Public WDM As New WDMSettings
    Public ASIO As New AudioEngine.ASIO.ASIOSettings

    Public VSTsEnabled As Boolean = True
    ''' <summary>
    ''' LoadSettings fills this with default folders when it is still empty after loading and VSTs
    ''' are enabled.
    ''' </summary>
    Public VSTPaths As New List(Of String)
    Public useWMFifAvailable As Boolean = True

  End Class
  Public Shared Engine As New EngineSettings

  Public Shared MainWindow As New MainWindowSettings


  <XmlIgnore()> Public Shared VSTSkipCustomPresets As Boolean
  <XmlIgnore()> Public Shared MRUList As MRUList = New MRUList

  Public Shared ErrorString As String

  Shared Sub New()
    GlobalSettings.SettingsPath = Util.GetAbsolutePath(GlobalSettings.SettingsPath, True)
    ' The resolved folder lives only in this local, which shadows the shared field, so
    ' VSTPresetsPath itself keeps its placeholder form.
    Dim VSTPresetsPath As String = Util.GetAbsolutePath(GlobalSettings.VSTPresetsPath, True)
    If Not Directory.Exists(VSTPresetsPath) Then
      Try
        MkDir(VSTPresetsPath)
      Catch ex As Exception
        MsgBox("Error creating VST Presets path" + vbCrLf + VSTPresetsPath, MsgBoxStyle.OkOnly, "Error")
        ' The flag stays at its default False unless the presets folder is missing and cannot be
        ' created.
        VSTSkipCustomPresets = True
        Return
      End Try
    End If

  End Sub

  Public Shared Function LoadSettings() As Boolean
    Dim bOK As Boolean = True
    ' The MRU list and both settings files are loaded first. The VST list is read only afterwards,
    ' and only when the loaded engine settings have VSTs enabled.
    MRUList.LoadSettings(GlobalSettings.SettingsPath & "\mru.txt")

    Util.DeSerializeOBJ_FromFile(Util.GetAbsolutePath(GlobalSettings.EngineSettingsPath, True), GlobalSettings.Engine)
    Util.DeSerializeOBJ_FromFile(Util.GetAbsolutePath(GlobalSettings.MainWindowSettingsPath, True), GlobalSettings.MainWindow)

    If Engine.VSTsEnabled Then
      ' Defaults are added only when the loaded list is empty, so a saved list with any entries is
      ' never extended.
      If Engine.VSTPaths.Count = 0 Then pvFillDefaultVSTsPath(Engine)
      ErrorString = ""
      If File.Exists(GlobalSettings.SettingsPath + GlobalSettings.PathVSTListXML) Then
        ' A missing vstlist.xml is not an error. Only a file that exists but fails to deserialize
        ' sets bOK to False.
        If Util.DeSerializeOBJ_FromFile(GlobalSettings.SettingsPath + GlobalSettings.PathVSTListXML, Vsts.VSTList) = False Then
          ErrorString += vbCrLf & "Loading VST List"
          bOK = False
        End If
      End If

    End If

    ' Results from the engine and main-window loads are ignored, so False means only that the VST
    ' list failed. ErrorString is reset only when VSTs are enabled.
    Return (bOK)
  End Function

  Private Shared Sub pvFillDefaultVSTsPath(ByVal wObj As EngineSettings)
    ' This adds up to three entries without checking for duplicates. The registry values are added
    ' without checking whether their folders exist.
    If Directory.Exists("C:\Program Files\Steinberg\VSTPlugins") Then wObj.VSTPaths.Add("C:\Program Files\Steinberg\VSTPlugins")
    Dim RegKeyValue As String = ""
    Try
      RegKeyValue = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VST", "VSTPluginsPath", Nothing))
    Catch ex As Exception
    End Try
    ' A missing value gives CStr(Nothing) = Nothing, and in VB Nothing <> "" is False, so nothing
    ' is added.
    If RegKeyValue <> "" Then wObj.VSTPaths.Add(RegKeyValue)
    RegKeyValue = ""
    Try
      RegKeyValue = CStr(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\VST", "VSTPluginsPath", Nothing))
    Catch ex As Exception
    End Try
    If RegKeyValue <> "" Then wObj.VSTPaths.Add(RegKeyValue)
  End Sub

  Public Shared Sub SaveEngineSettings()
    Util.SerializeOBJ_ToFile(Util.GetAbsolutePath(GlobalSettings.EngineSettingsPath, True), GlobalSettings.Engine)
  End Sub

  Public Shared Sub SaveVSTList()
    Util.SerializeOBJ_ToFile(GlobalSettings.SettingsPath & GlobalSettings.PathVSTListXML, Vsts.VSTList)
  End Sub

  Public Shared Function SaveSettings() As Boolean
    Dim bOK As Boolean = True
    Try
      Directory.CreateDirectory(GlobalSettings.SettingsPath)
    Catch ex As Exception
      MsgBox("Error creating path: " & GlobalSettings.SettingsPath)
      Return (False)
    End Try
    'Save VSTList
    ErrorString = ""
    ' With ResetVST set, an empty list is written, so the next LoadSettings starts with no known
    ' plug-ins.
    If GlobalSettings.ExitTasks.ResetVST Then
      Vsts.VSTList.Clear()
    End If
    ' As in LoadSettings, only this write affects the result. The engine, main-window and MRU
    ' saves below do not change bOK.
    If Util.SerializeOBJ_ToFile(GlobalSettings.SettingsPath & GlobalSettings.PathVSTListXML, Vsts.VSTList) = False Then
      ErrorString += vbCrLf & "Saving VST List"
      bOK = False
    End If
    'Save engine settings
    Util.SerializeOBJ_ToFile(Util.GetAbsolutePath(GlobalSettings.EngineSettingsPath, True), GlobalSettings.Engine)

    'Save Mainwindow settings
    Util.SerializeOBJ_ToFile(Util.GetAbsolutePath(GlobalSettings.MainWindowSettingsPath, True), GlobalSettings.MainWindow)

    GlobalSettings.MRUList.SaveSettings(GlobalSettings.SettingsPath & "\mru.txt")
    Return (bOK)

  End Function

End Class

Public Class MainWindowSettings
  Public LastSelectedExportFilter As Integer = 1
  Public MP3ExportBitrate As Integer = 192
  Public FirstRun As Boolean = True
  Public Encode_CheckPlayVideo As Boolean = False
  Public AlignTipShownCounter As Integer = 0
  ''' <summary>
  ''' Being a Const, this is never written to the settings file. It is the cap against which
  ''' AlignTipShownCounter is compared.
  ''' </summary>
  Public Const AlignTipShown_Max As Integer = 15

  Public ShowNewPageAtStartUp As Boolean = True
  'Space while playing: 0=Pause, 1=Stop, 2=Stop when record-ready, else Pause
  Public SpaceKeyBehaviour As Integer = 2

  Public ShowKeyboardController As Boolean = False
End Class


Public Class GFEnvironment

#Region "CONSTRUCTORS, VARS AND PROPERTIES"
  'Cache last Lame detected status
  Private Shared LamePrevResult As Boolean? ' Default value is Nothing

  'Cache last AAC encoder detected status
  Private Shared wIsAACEncoderPresent As Boolean?
  ''' <summary>
  ''' COM class ID passed to Type.GetTypeFromCLSID in IsAACEncoderPresent.
  ''' </summary>
  Private Shared CLSID_AACMFTEncoder As Guid = New Guid("93AF0C51-2275-45d2-A35B-F2BA21CAED00")

  ''' <summary>
  ''' LoadLibraryA with Ansi marshalling; it returns IntPtr.Zero when the DLL cannot be found or
  ''' loaded.
  ''' </summary>
  Private Declare Ansi Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpFileName As String) As IntPtr
  Private Declare Ansi Sub FreeLibrary Lib "kernel32" (ByVal handle As IntPtr)

#End Region


#Region "FUNCTIONS AND SUBS"


  Public Shared Function IsLAMEPresent() As Boolean
    ' The first call probes and stores the answer. Later calls return the cached value, so a DLL
    ' installed while running is not seen.
    If LamePrevResult.HasValue = False Then
      ' Where lame_enc.dll can't be (Unix), the MP3 export's Mp3Encoder.exe stand-in hands on to the
      ' lame program: the encoder is present when lame runs.
      If Environment.OSVersion.Platform = PlatformID.Unix Then
        LamePrevResult = pvProgramRuns("lame", "--version")
        Return CBool(LamePrevResult)
      End If
      Dim LameLib As IntPtr = LoadLibrary("lame_enc.dll")
      If LameLib = IntPtr.Zero Then
        LamePrevResult = False
        Return (False)
      Else
        ' The library is loaded only to prove it can be, then released at once.
        FreeLibrary(LameLib)
        LamePrevResult = True
        Return (True)
      End If
    Else
      Return CBool(LamePrevResult)
    End If
  End Function
  ''' <summary>Whether the program starts and exits with 0.</summary>
  Private Shared Function pvProgramRuns(ByVal FileName As String, ByVal Arguments As String) As Boolean
    Try
      ' Process.Start throws when the program cannot be found, which lands in the Catch and yields
      ' False.
      With Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Output is drained before WaitForExit so a child that fills the redirected pipe cannot
        ' block while this waits.
        .StandardOutput.ReadToEnd()
        .WaitForExit()
        Return .ExitCode = 0
      End With
    Catch ex As Exception
      Return False
    End Try
  End Function
  Public Shared Function IsAACEncoderPresent() As Boolean
    If wIsAACEncoderPresent.HasValue Then
      Return CBool(wIsAACEncoderPresent)
    End If
    Try
      Dim wObjectEncoder As Object
      ' Where there is no COM (Unix), creating the object would end the process. There the CLSID
      ' stands for the AAC transform of the Media Foundation stand-in that MP4 Encoder uses, which
      ' encodes through ffmpeg: it is present when ffmpeg encodes AAC.
      If Environment.OSVersion.Platform = PlatformID.Unix Then
        wIsAACEncoderPresent = pvProgramRuns("ffmpeg", "-v quiet -f lavfi -i anullsrc -t 0.1 -c:a aac -f null -")
        Return CBool(wIsAACEncoderPresent)
      End If
      ' When the class is not registered, activation throws and the Catch caches False.
      wObjectEncoder = Activator.CreateInstance(Type.GetTypeFromCLSID(CLSID_AACMFTEncoder))
      If wObjectEncoder Is Nothing Then
        wIsAACEncoderPresent = False
        Return False
      End If
    Catch ex As Exception
      wIsAACEncoderPresent = False
      Return (False)
    End Try
    wIsAACEncoderPresent = True
    Return (True)
  End Function
#End Region

#Region "From WindowsMEdia PLayer Registry KEYS"
  Public Shared Function GetWindowsMediaFolders() As List(Of String)
    Dim wKey As Microsoft.Win32.RegistryKey = Nothing
    Try
      wKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\MediaPlayer\Preferences\")
    Catch ex As Exception
    End Try
    ' A missing key returns Nothing rather than an empty list. Callers must check for Nothing.
    If wKey Is Nothing Then Return Nothing
    Try
      Dim wTotal As Object = wKey.GetValue("TrackFoldersDirectories")
      ' The count must be stored as a DWORD, which the registry API returns as Integer. Any other
      ' type returns Nothing.
      If wTotal Is Nothing OrElse TypeOf (wTotal) Is Integer = False Then Return Nothing
      Dim wDirectories As New List(Of String)
      ' A count of 3 reads TrackFoldersDirectories0 to TrackFoldersDirectories2. Non-string
      ' entries are skipped, so the list can be shorter than the count. A count of 0 gives an
      ' empty list.
      For i As Integer = 0 To CInt(wTotal) - 1
        Dim wDir As Object = wKey.GetValue("TrackFoldersDirectories" & i)
        If wDir Is Nothing OrElse TypeOf (wDir) Is String = False Then Continue For
        wDirectories.Add(CStr(wDir))
      Next
      Return wDirectories
    Finally
      ' The key is closed on every path out of the Try, including the early Return Nothing.
      wKey.Close()
    End Try
  End Function

#End Region

End Class
