' Renders the whole project to an audio file and, for compressed formats, converts that render.
' ExportToAudio bounces through the engine's FastBounce mode behind a dialog, writing straight to
' the target for Wave and to a temporary wave file otherwise. It then stops and frees the engine
' and passes the temporary file to a WMA encoder dialog, an external MP3 program or ExportToMP4,
' deleting the file afterwards. ExportToMP4 exchanges settings and tags with its encoder through a
' temporary property-list file and the shared ProjectTagINFO. The My namespace parts are a lazily
' created resource manager and a synchronized settings instance.
Imports System.IO
Imports GlobalDefinitions

Public Class Export

    ''' <summary>
    ''' Wave is 1 and the others follow in order, so the test wFormat &gt; Wave in ExportToAudio
    ''' selects every compressed format.
    ''' </summary>
    Public Enum AudioFormatEnum
        Wave = 1
        Wma
        Mp3
        Mp4
    End Enum

    ''' <summary>
    ''' Create returns a new form instance. ExportToAudio uses one instance to show the bounce and,
    ''' in ConvertToWMA mode, another to run the WMA encoder.
    ''' </summary>
    Public Interface iExportForm
        Property wmaEncoder() As AudioEngine.WmaEncoder
        Property AudioEngineOBJ() As AudioEngine.AE
        Property FastBounceObj() As AudioEngine.AE_FastBounce
        Property workMode() As Export.formMode
        Function ShowDialog(ByVal Owner As Form) As DialogResult
        Function Create() As iExportForm
    End Interface

    ''' <summary>
    ''' Nothing in this file assigns it. ExportToMP4 reads its fields and writes the encoder's
    ''' edited tags back, so it must be set before an MP4 export.
    ''' </summary>
    Public Shared ProjectTagINFO As FileTagInfo

    Public Class FileTagInfo
        Public tagTitle As String = ""
        Public tagArtist As String = ""
        Public tagAlbum As String = ""
        ''' <summary>
        ''' Unlike the other tags, tagTrack has no initial value, so it stays Nothing until it is
        ''' set.
        ''' </summary>
        Public tagTrack As String
        Public tagGenre As String = ""
        Public tagYear As String = ""
        Public tagComment As String = ""
        Public tagEncodedBy As String = ""
        Public tagBitRate As String = ""

        Public Sub New()
            MyBase.New()
            ' The current year is stored as text and serves as the default tag year.
            tagYear = Date.Now.Year
        End Sub

    End Class


    Public Enum formMode
        BounceProject
        ConvertToWMA
    End Enum

    ''' <summary>
    ''' Returns True in four cases: a finished Wave bounce, a WMA conversion whose dialog closes
    ''' with OK, an MP3 run whose encoder process started and exited, or a True result from
    ''' ExportToMP4. A cancelled bounce or a failed engine start gives False.
    ''' </summary>
    Public Shared Function ExportToAudio(ByVal Project As ProjectClass, ByVal FilePath As String, ByVal wFormat As AudioFormatEnum, ByVal OwnerForm As Form, ByVal ShowDoneDialog As Boolean, ByVal ExportFormOBJ As iExportForm, ByVal SilenceSamples As Boolean) As Boolean
        Project.AudioEngineOBJ.FastBounceObj.FilePath = FilePath
        If wFormat > AudioFormatEnum.Wave Then
            Try
                ' Compressed formats bounce to a temporary file first. GetTempFileName creates
                ' that file empty, and a failure here ends the export before the engine starts.
                Project.AudioEngineOBJ.FastBounceObj.FilePath = Path.GetTempFileName
            Catch ex As Exception
                MsgBox("Error creating temporary wave file", MsgBoxStyle.Critical)
                Return False
            End Try
        End If
        '------- set Export dialog ------
        With Project
            ' The clock converts the project length to a sample count, so the bounce covers the
            ' whole project.
            .AudioEngineOBJ.FastBounceObj.TotalSamples = .AudioEngineOBJ.MidiClock.GetSample_From_BeatN(.Util.GetProjectLength, 0)
        End With
        If Project.AudioEngineOBJ.Init(AudioEngine.AE.EngineRunMode_ENUM.FastBounce, 0) = True Then
            ' A new dialog instance runs the bounce. It is given the FastBounce object and the
            ' engine before it is shown.
            Dim Dlg As iExportForm = ExportFormOBJ.Create
            Project.AudioEngineOBJ.FastBounceObj.SilenceSamples = SilenceSamples
            Dlg.FastBounceObj = Project.AudioEngineOBJ.FastBounceObj
            Dlg.AudioEngineOBJ = Project.AudioEngineOBJ
            '----------- execute dialog ------
            Dim Answer As DialogResult = Dlg.ShowDialog(OwnerForm)
            ' The engine is stopped and freed before any encoder opens the bounced file, and after
            ' a cancelled bounce too.
            Project.AudioEngineOBJ.Stop()
            Project.AudioEngineOBJ.Free(False, True)
            If Answer = Windows.Forms.DialogResult.OK Then
                Select Case wFormat
                    Case AudioFormatEnum.Wave
                        If ShowDoneDialog = True Then
                            MsgBox("Done !", MsgBoxStyle.Information, "Export")
                        End If
                        Return True
                    Case AudioFormatEnum.Wma
                        Dim Encode As New AudioEngine.WmaEncoder
                        ' The encoder reads the temporary wave and writes to the user's target
                        ' path.
                        Encode.SourceWAVE_File = Project.AudioEngineOBJ.FastBounceObj.FilePath
                        Encode.OutputWMA_File = FilePath
                        If Encode.OpenFiles = True Then
                            ' A second dialog instance in ConvertToWMA mode runs the encoding. The
                            ' temporary wave is deleted whether or not that dialog closes with OK.
                            With ExportFormOBJ.Create
                                .wmaEncoder = Encode
                                .workMode = formMode.ConvertToWMA
                                Dim Encoded As Boolean = (.ShowDialog(OwnerForm) = Windows.Forms.DialogResult.OK)
                                If Encoded AndAlso ShowDoneDialog = True Then
                                    MsgBox("Done !", MsgBoxStyle.Information, "Export")
                                End If
                                IO.File.Delete(Project.AudioEngineOBJ.FastBounceObj.FilePath)
                                Return Encoded
                            End With
                        Else
                            MsgBox(Encode.errorString, MsgBoxStyle.Critical, "Export")
                        End If
                        ' Reached only when OpenFiles fails. The delete is wrapped so that a
                        ' locked or missing file does not raise.
                        Try
                            IO.File.Delete(Project.AudioEngineOBJ.FastBounceObj.FilePath)
                        Catch ex As Exception

                        End Try
                        Return False
                    Case AudioFormatEnum.Mp3
                        Dim EncoderRan As Boolean = False
                        ' The arguments are four quoted items: the temporary wave, the target
                        ' file, the bitrate switch taken from the main window setting, and the
                        ' start switch.
                        Dim PrStr As String = """" & Project.AudioEngineOBJ.FastBounceObj.FilePath & """ " & """" & FilePath & """ " & """-bitrate:" & GlobalSettings.MainWindow.MP3ExportBitrate & """ ""-start"""
                        Try
                            ' WaitForExit blocks the UI thread until the encoder ends. Its exit
                            ' code is not checked, so EncoderRan only means the process was
                            ' launched and finished.
                            With System.Diagnostics.Process.Start(Util.GetAbsolutePath(GlobalSettings.MP3EncoderExe, True), PrStr)
                                .WaitForExit()
                            End With
                            EncoderRan = True
                        Catch ex As Exception
                            MsgBox("Error running mp3 converter", MsgBoxStyle.Critical, "Easy audio mixer")
                        End Try
                        ' DoEvents lets queued window messages run after the long blocking wait,
                        ' before the temporary wave is deleted.
                        Application.DoEvents()
                        IO.File.Delete(Project.AudioEngineOBJ.FastBounceObj.FilePath)
                        Return EncoderRan
                    Case AudioFormatEnum.Mp4
                        Dim rt As Boolean = ExportToMP4(Project.AudioEngineOBJ.FastBounceObj.FilePath, FilePath)
                        Application.DoEvents()
                        IO.File.Delete(Project.AudioEngineOBJ.FastBounceObj.FilePath)
                        Return rt
                End Select
            Else
                ' A cancelled bounce removes the temporary file too.
                If wFormat > AudioFormatEnum.Wave Then
                    ' Wave exports wrote straight to the user's path, so only compressed formats
                    ' have a temporary file to remove here.
                    Try : IO.File.Delete(Project.AudioEngineOBJ.FastBounceObj.FilePath) : Catch ex As Exception : End Try
                End If
                Return False
            End If
        Else
            ' Shown when the engine fails to start in FastBounce mode, with the engine's own
            ' ErrorString as the reason.
            MsgBox("Error: " & Project.AudioEngineOBJ.ErrorString, MsgBoxStyle.Exclamation, "Export")
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes tags, file paths and option flags to a temporary property-list file, runs the MP4
    ''' encoder with that file's quoted path, waits, and then reads the same file back. Returns
    ''' False only when the file cannot be saved or the encoder cannot be started. Otherwise it
    ''' returns True, even if encoding did not finish.
    ''' </summary>
    Private Shared Function ExportToMP4(ByVal SrcFile As String, ByVal DestFile As String) As Boolean
        Dim prg As PropertyListClass
        prg = New PropertyListClass
        With ProjectTagINFO
            prg.Add("Title", .tagTitle)
            prg.Add("Artist", .tagArtist)
            prg.Add("Album", .tagAlbum)
            prg.Add("Track", .tagTrack)
            prg.Add("Year", .tagYear)
            prg.Add("Genre", .tagGenre)
            prg.Add("Comment", .tagComment)
            prg.Add("Bitrate", .tagBitRate)
            prg.Add("Input File", SrcFile)
            prg.Add("Output File", DestFile)
            ' These three flags are passed to the encoder as True.
            prg.Add("Disable Input Box", True)
            prg.Add("Disable Output Box", True)
            prg.Add("CloseWhenDone", True)
        End With
        Dim parfile As String = Path.GetTempFileName
        If prg.SaveToFile(parfile) = False Then
            MsgBox("Error: Can't save parameters file", MsgBoxStyle.Critical)
            Return False
        End If
        Try
            Dim pro As Process = System.Diagnostics.Process.Start(Util.GetAbsolutePath(GlobalSettings.MP4EncoderExe, True), """" & parfile & """")
            pro.WaitForExit()
        Catch ex As Exception
            MsgBox("Error running mp4 encoder", MsgBoxStyle.Critical, "Easy audio mixer")
            Return False
        End Try
        prg = PropertyListClass.LoadFromFile(parfile)
        If Not prg Is Nothing Then
            ' Tags are copied back only when the file reports EncodingFinished as "true" in any
            ' letter case, so edits made in the encoder carry over to the next export.
            If LCase(prg("EncodingFinished")) = "true" Then
                With ProjectTagINFO
                    .tagTitle = prg("Title")
                    .tagArtist = prg("Artist")
                    .tagAlbum = prg("Album")
                    .tagTrack = prg("Track")
                    .tagYear = prg("Year")
                    .tagGenre = prg("Genre")
                    .tagComment = prg("Comment")
                    .tagBitRate = prg("Bitrate")
                End With
            End If
        End If
        IO.File.Delete(parfile)
        Return True
    End Function

End Class

Namespace My.Resources
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
Friend Module Resources

    Private resourceMan As Global.System.Resources.ResourceManager

    Private resourceCulture As Global.System.Globalization.CultureInfo

    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            ' Created on first access and cached in resourceMan for later calls.
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Project.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            ' Nothing by default. A Nothing culture makes the ResourceManager use the thread's
            ' current UI culture.
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
End Module
End Namespace

Namespace My

    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single shared instance so that access from several threads is
        ''' serialized.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As MySettings
            Get
                ' My.Settings returns that same shared default instance.
                Return MySettings.Default
            End Get
        End Property
    End Module
End Namespace
