' Program entry point. It points the working directory at the bass.dll folder that matches the
' process bitness and checks that the library loads. It then reads an optional XML parameter file
' named on the command line and opens the extract or mix dialog to suit. Afterwards the parameter
' object is written back to the same file, and Bass is freed on exit.
Option Explicit On
Imports VideoTools.Bass

Module mainModule

    Private AppParameters As New vtParameters
    Public wmfObj As New clsWMF

    Sub Main()
        Application.EnableVisualStyles()

        Dim CurrentDirectory As String = Util.GetAbsolutePath("{AppExe}\Dlls", False)
        ' A 4-byte pointer means a 32-bit process, which needs the x86 build of the native
        ' libraries.
        If IntPtr.Size = 4 Then
            CurrentDirectory &= "\x86"
        Else
            CurrentDirectory &= "\x64"
        End If
        My.Computer.FileSystem.CurrentDirectory = CurrentDirectory

        'Test access to bass.dll
        Try
            BassModule.BASS_GetVersion()
        Catch ex As Exception
            MsgBox("Error loading bass.dll")
            Exit Sub
        End Try

        wmfObj.Initialize()

        Dim Args() As String = Environment.GetCommandLineArgs()

        ' Args(0) is the executable itself, so a parameter file can only appear from the second
        ' entry on.
        If Args.Count > 1 Then
            If Not Util.DeSerializeOBJ_FromFile(Args(1), AppParameters) Then
                AppParameters = Nothing
            End If
        Else
            AppParameters = Nothing
        End If

        If Not AppParameters Is Nothing Then
            Select Case AppParameters.Mode
                Case vtParameters.ModeEnum.Encode
                    ShowVideoMix()
                Case vtParameters.ModeEnum.Extract
                    Dim fm As New frmVideoExtract
                    fm.LoadParameters(AppParameters)
                    fm.ShowDialog()
            End Select

            ' The file is rewritten after the dialog closes, whichever mode ran.
            Util.SerializeOBJ_ToFile(Args(1), AppParameters)
        Else
            ShowVideoMix()
        End If

        BassModule.BASS_Free()
    End Sub

    Private Sub ShowVideoMix()
        If wmfObj.Initialized Then
            Dim fm As New frmVideoMixWMF
            If Not AppParameters Is Nothing Then
                fm.LoadParameters(AppParameters)
            End If
            fm.ShowDialog()
        Else
            Dim fm As New frmVideoMixWMF
            If Not AppParameters Is Nothing Then
                fm.LoadParameters(AppParameters)
            End If
            fm.ShowDialog()
        End If
    End Sub

End Module
