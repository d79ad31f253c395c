' A settings dialog for choosing the audio driver mode (ASIO or DirectShow), the output device, a
' default input, the DirectShow buffer multiplier and the music library folders. On load it reads
' the current engine and library state into the list boxes. Library folders are kept as one
' pipe-separated string in MusicLibraryPaths, which the add and remove buttons edit and
' UpdateAudioLibrary splits again for display. Nothing is saved until OK: ValidateAudioSelection
' requires an output device and writes the mode, device and input into GlobalSettings, then
' btnOK_Click applies the folders, an optional library clear and the buffer value. Option Compare
' Text makes the name comparisons below case-insensitive.
Option Compare Text
Imports System.ComponentModel
Imports GlobalDefinitions

Public Class frmEAMConfig

    ''' <summary>
    ''' Pairs a device ID with its display name; ToString returns Name, so the list shows the name
    ''' and the name is what gets saved.
    ''' </summary>
    Private Class InputDeviceItem
        Public ID As Long
        Public Name As String

        Public Overrides Function ToString() As String
            Return Name
        End Function
        Public Sub New(ByVal ID As Long, ByVal Name As String)
            Me.ID = ID
            Me.Name = Name
        End Sub
    End Class

    Private MusicLibraryPaths As String
    ''' <summary>
    ''' Cleared after the first warning, so the restart message appears at most once per dialog.
    ''' </summary>
    Private ShowASIOChangeWarning As Boolean = True
    ''' <summary>
    ''' Stays True until the end of Load, so setting chkAsio.Checked there does not show the restart
    ''' warning.
    ''' </summary>
    Private Loading As Boolean = True

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAsio.CheckedChanged
        ' The output list is rebuilt on every toggle so it matches the checkbox: ASIO drivers when
        ' checked, DirectShow devices when not.
        If ShowASIOChangeWarning And Not Loading Then
            MsgBox("This will take effect the next time start the application", MsgBoxStyle.OkOnly, "Easy audio mixer")
            ShowASIOChangeWarning = False
        End If
        UpdateOutputBoxes()
    End Sub

    Private Sub frmEAMConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        chkAsio.Enabled = True
        ' Setting Checked here can raise CheckedChanged, which fills ListBox2 before
        ' UpdateOutputBoxes runs below.
        chkAsio.Checked = GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.ASIO

        MusicLibraryPaths = GlobalObjs.MusicLibrary.GetScanDirsString()
        UpdateInputBoxes()
        UpdateOutputBoxes()
        UpdateAudioLibrary()
        If AudioEngine.AE.DriverMode = AudioEngine.AE.DriverMode_Enum.ASIO Then
            TrackBar1.Enabled = False
        Else
            ' Assigning a multiplier outside the trackbar's range throws, so 2 is used instead.
            Try
                TrackBar1.Value = AudioEngine.AE_WDM.WDM_BufferMul
            Catch ex As Exception
                TrackBar1.Value = 2
            End Try

        End If
        Loading = False
    End Sub

    Private Sub UpdateAudioLibrary()
        Dim paths() As String

        ' Leading, trailing or doubled separators give empty entries, e.g. "|C:\a" splits to ""
        ' and "C:\a"; the loop skips them.
        paths = Split(MusicLibraryPaths, "|")

        ListBox3.Items.Clear()

        For i As Integer = 0 To paths.Count - 1
            If paths(i) <> "" Then
                ListBox3.Items.Add(paths(i))
            End If
        Next
    End Sub
    Private Sub UpdateInputBoxes()
        'add all inputs to the box
        ListBox1.Items.Clear()
        Dim lastdevice As AudioEngine.DeviceID
        For i As Integer = 0 To AudioEngine.AE.ASIOInputs.Count - 1
            Dim device As AudioEngine.DeviceID
            device = AudioEngine.AE.ASIOInputs.Item(i)
            ListBox1.Items.Add(New InputDeviceItem(device.ID, device.DisplayName))
            ' After every second input (i = 1, 3, ...) a combined item pairs it with the previous
            ' one, with the previous ID offset by &H100000000000; inputs A, B, C, D list as A, B,
            ' A+B, C, D, C+D.
            If (i + 1) Mod 2 = 0 Then
                ListBox1.Items.Add(New InputDeviceItem(lastdevice.ID + &H100000000000L, Project.Project_Audio.JoinInputNames(lastdevice.DisplayName, device.DisplayName)))
            End If
            lastdevice = device
        Next

        ' The first item whose name matches the saved DefaultInput is selected; with no match
        ' nothing is selected.
        For Each inputItem As InputDeviceItem In ListBox1.Items
            If inputItem.Name = GlobalSettings.Engine.DefaultInput Then
                ListBox1.SelectedItem = inputItem
                Exit For

            End If
        Next

    End Sub
    Private Sub UpdateOutputBoxes()
        If chkAsio.Checked Then
            ListBox2.Items.Clear()
            For Each driverName As String In AudioEngine.AE.ASIODriversList
                ListBox2.Items.Add(driverName)
                If AudioEngine.AE.ASIOSettings.DriverName = driverName Then
                    ListBox2.SelectedItem = driverName
                End If
            Next
        Else
            ListBox2.Items.Clear()
            ' The engine lists the DirectShow devices only when it starts in that mode.
            If AudioEngine.AE_WDM.WDM_OutputDeviceList Is Nothing Then AudioEngine.AE_WDM.LoadDeviceList()
            For Each deviceName As String In AudioEngine.AE_WDM.WDM_OutputDeviceList
                ListBox2.Items.Add(deviceName)
                If AudioEngine.AE_WDM.WDMSettings.DeviceName = deviceName Then
                    ListBox2.SelectedItem = deviceName
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Set by the clear button but only acted on in btnOK_Click, so Cancel drops the request.
    ''' </summary>
    Private ClearAudioLibrary As Boolean
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' Validation also writes the mode, device and input settings; if it fails, nothing is
        ' saved and the form stays open.
        If Not ValidateAudioSelection() Then Exit Sub
        GlobalObjs.MusicLibrary.ScanCompleted = False
        GlobalObjs.MusicLibrary.SetScanDirs(MusicLibraryPaths)
        If ClearAudioLibrary Then
            GlobalObjs.MusicLibrary.ClearAllFiles()
        End If
        ' The multiplier is always applied to the engine, but saved to settings only if the
        ' running engine is in DirectShow mode, whatever the checkbox says.
        AudioEngine.AE_WDM.WDM_BufferMul = TrackBar1.Value
        If AudioEngine.AE.DriverMode = AudioEngine.AE.DriverMode_Enum.DirectShow Then
            GlobalSettings.Engine.WDM.BufferMul = AudioEngine.AE_WDM.WDM_BufferMul
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Function ValidateAudioSelection() As Boolean
        If ListBox2.SelectedItem Is Nothing Then
            MsgBox("Please select an output device (Audio Tab)", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Return False
        Else
            If chkAsio.Checked Then
                GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.ASIO
                GlobalSettings.Engine.ASIO.DriverName = ListBox2.SelectedItem.ToString()

            Else
                GlobalSettings.Engine.AudioMode = AudioEngine.AE.DriverMode_Enum.DirectShow
                GlobalSettings.Engine.WDM.DeviceName = ListBox2.SelectedItem.ToString()
            End If

            ' Saves the list text (a device name or a joined pair name), not the ID; with no
            ' selection an empty string is saved.
            If Not ListBox1.SelectedItem Is Nothing Then
                GlobalSettings.Engine.DefaultInput = ListBox1.SelectedItem.ToString
            Else
                GlobalSettings.Engine.DefaultInput = ""
            End If
            Return True
        End If
    End Function

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the string from every item except the selected one, each followed by "|"; items a,
    ''' b, c with b selected give "a|c|".
    ''' </summary>
    Private Sub btnRemoveMusicPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveMusicPath.Click
        If ListBox3.SelectedItem Is Nothing Then Exit Sub
        Dim newLib As String = ""
        For i As Integer = 0 To (ListBox3.Items.Count - 1)
            If i <> ListBox3.SelectedIndex Then
                newLib += (ListBox3.Items.Item(i) + "|")
            End If
        Next
        MusicLibraryPaths = newLib
        UpdateAudioLibrary()
    End Sub

    Private Sub btnAddMusicPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMusicPath.Click
        If FolderBrowserDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Adds the folder after a separator; duplicate folders are not checked.
            MusicLibraryPaths += ("|" + FolderBrowserDialog1.SelectedPath)
            UpdateAudioLibrary()
        End If
    End Sub

    Private Sub btnClearLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearLibrary.Click
        ' Disabling the button makes the clear request one-way for this dialog.
        btnClearLibrary.Enabled = False
        ClearAudioLibrary = True
    End Sub

    Private Sub TrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll, TrackBar1.ValueChanged
        lblbuffersize.Text = "x" & TrackBar1.Value
    End Sub

End Class
