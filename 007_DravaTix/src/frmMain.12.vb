Imports System.IO

Imports Project
Imports TrackEditor
Imports AudioEngine
Imports GlobalDefinitions
Imports CommonForms

Partial Public Class frmMain
    Implements TrackEditor.iMainForm
    Implements iMainFormKC

    Public ReadOnly Property FormIsClosing As Boolean
        Get
            Return wFormIsClosing
        End Get
    End Property

    Private ReadOnly Property iMainForm_TrackEditor As TrackEditor.frmTrackEditor Implements TrackEditor.iMainForm.TrackEditor
        Get
            Return TrackEditor
        End Get
    End Property

    Private Sub TrackEditor_PlayerSeekRelative(ByVal AddPos As Double) Handles TrackEditor.PlayerSeekRelative
        If ProjectOBJ Is Nothing Then Return
        ' The offset is added to the current cursor position; at 10 with AddPos -2 it seeks to 8.
        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + AddPos)
    End Sub

    Private Sub frmMain_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' Only a single project may be open, so drops are ignored while one is loaded rather than
        ' replacing it.
        If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Return
        If ProjectOBJ IsNot Nothing Then
            Return
        End If

        Dim files As String() = e.Data.GetData(DataFormats.FileDrop)
        ' Only the first dropped file is used; any further files are ignored.
        Dim file As String = files(0)
        ' The extension match ignores case, and only ".dravatix" loads as a project; every other
        ' file, ".audioproj" included, must pass the audio format check to start a new project.
        If StrComp(Path.GetExtension(file), ".dravatix", CompareMethod.Text) = 0 Then
            LoadProject(file)
        Else
            Dim info As New AudioFileInfo(file)
            If info.Valid Then
                ShowNewProjectWindow(file)
            Else
                MsgBox("Invalid file format", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub

    Private Sub frmMain_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Any file drop is accepted as Move so DragDrop fires; other data is refused.
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel keeps the window open with nothing closed or saved.
        If SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then
            e.Cancel = True
            Return
        End If


        ' Set only after the user has not cancelled, so FormIsClosing is true only once closing is
        ' committed.
        wFormIsClosing = True
        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.Close()
        End If

        ' A settings save failure is reported but does not stop the close.
        If GlobalDefinitions.GlobalSettings.SaveSettings() = False Then
            MsgBox("Error saving settings: " & GlobalDefinitions.GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
        End If

        EamSettings.SaveSettings()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Text = "Easy audio mixer"

        'Features disabled
        BriteRel.Settings.ShowInOutSettings = False
        btnLoadAutoTuner.Visible = False
        mnuAudioInput.Visible = True
        DebugMenuItem.Visible = False

        ' If the custom renderer fails, the toolbar keeps its default renderer.
        Try
            mainBar.Renderer = New ToolBarRenderer

        Catch ex As Exception
        End Try

        AudioEngine.AE.DLLPath = Util.GetAbsolutePath(GlobalSettings.DLLPath, False)
        RuntimeSettings.frmMainObj = Me

        RuntimeSettings.VSTOwnerForm = Me
        SetGraphicalSettings()

        pvLoadCommonDialogs()
        pvUpdateMenusBySoftwareSettings()
        UpdateChannelTab(-1)

        SelectedChannelID = -1

        'Hide button Buy if software is the pro version
        If CheckRegistrationClass.IsFullVersion = True Then
            mnuBuy.Visible = False
        End If

        mnuVideo.Visible = True
        Panel1.Visible = True

        'Scale form to dpi
        Try
            ScaleToDPI()

        Catch ex As Exception
        End Try


        DebugShowButtons()
    End Sub

    Private Sub pvUpdateMenusBySoftwareSettings()
        'Features disabled
        mnuInstruments.Visible = False
        mnuPunchInwithMute.Visible = False
        mnuAddMusicChannel.Visible = True
        mnuAddRecordingChannel.Visible = True
        mnuAddAudioChannel.Visible = False
        mnuAddAuxiliar.Visible = False
        mnuAddSubGroup.Visible = False
        mnuAddMidiChannel.Visible = False
    End Sub

    Private Sub pvLoadCommonDialogs()
        OpenFileDialog1.DefaultExt = ".dravatix"
        OpenFileDialog1.Filter = "Easy audio mixer project|*.dravatix"

        'Backcompatibility with older versions
        OpenFileDialog1.Filter &= ";*.audioproj"

    End Sub


    Public Function CreateNewProject(ByVal [FileName] As String, _
                                    ByVal AddChannels As Boolean) As Boolean
        ' The old project is deactivated and detached from the editor before its reference is
        ' dropped.
        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.Deactivate()
            TrackEditor.Project = Nothing
            ProjectOBJ = Nothing
        End If

        'Dispose old project
        If TrackEditor IsNot Nothing Then
            TrackEditor.Close()
        End If

        'Open brand new project
        ProjectOBJ = New ProjectClass

        ' The project path must be accepted before the editor is rebuilt; on failure this returns
        ' False.
        If ProjectOBJ.SetProjectPath(Path.GetDirectoryName(FileName), True) = False Then
            Return False
        End If

        ProjectOBJ.FileName = Path.GetFileName(FileName)

        TrackEditor.Close()
        TrackEditor = New frmTrackEditor()
        TrackEditor.iMainFormObj = Me

        TrackEditor.Project = ProjectOBJ
        ProjectChannelEvents = ProjectOBJ.ChannelEventsHandler

        ' A freshly created editor is not yet visible, so it is always shown as a maximized MDI
        ' child.
        If TrackEditor.Visible = False Then
            TrackEditor.MdiParent = Me
            TrackEditor.Show()
            TrackEditor.WindowState = FormWindowState.Maximized
        End If

        ' Rebinds the cursor events to the new project's cursor.
        PlaybackCursor = ProjectOBJ.Cursor

        'Add an audio track, a music track and a master track
        Dim NewChannelID As Long
        If AddChannels = True Then
            NewChannelID = ProjectOBJ.Edit.Track.AddNewAudioTrack

            ProjectOBJ.Edit.Track.AddNewMusicTrack()
            ProjectOBJ.Edit.Track.AddNewMain()
        End If

        ' Activated only after the default tracks have been added.
        ProjectOBJ.Activate()
        TrackEditor.UpdateChannelsControls()

        ' Changing the width raises a resize on the editor after its channel controls are rebuilt.
        TrackEditor.Width += 1

        SelectedChannelID = -1
        UpdateMusicTab()
        UpdateClipTab()

        UpdateChannelTab(-1)
        UpdateChannelsMenu()

        UpdateRecordButtonToolTip()

        'Hide Tracks panel
        Panel1IsHidden = Not ProjectOBJ.Settings.ShowBottomPanel

        ' Raises ChannelAdded for every channel present, so its handlers run for tracks created
        ' before this point.
        For Each Chan As AudioChannel In ProjectOBJ.AudioChannels
            ProjectOBJ.ChannelEventsHandler.RaiseEvent_ChannelAdded(Chan.ID)
        Next

        CheckDefaultInput()
        ProjectLoadedORCreated()

        Return True
    End Function

    Private Sub CheckDefaultInput()
        ' With no ASIO inputs there is nothing to compare against, so the stored input is left
        ' alone.
        If AE.ASIOInputs.Count <= 0 Then
            Return
        End If

        Dim OldInputFound As Boolean = False
        For Each Item As AudioEngine.DeviceID In AE.ASIOInputs
            If StrComp(Item.Name, GlobalSettings.Engine.DefaultInput, CompareMethod.Text) = 0 Then
                'Old input found, no need to change anything
                OldInputFound = True
            End If
        Next

        'Old input not found
        If OldInputFound = False Then
            ' The stored default input is missing, so the input selection runs with sender
            ' "newproject".
            InputToolStripMenuItem_Click("newproject", Nothing)
        End If

    End Sub

    Private Sub test_AddAutoPoints(ByVal ChannelID As Long)
        Dim MyChan As AudioChannel = ProjectOBJ.get_AudioChannel(ChannelID)
        Dim newauto As New AutomationClass(ProjectOBJ.IDCounter, ProjectOBJ.IDCounter)

        newauto.AutomationType = AutomationClass.AutomationType_ENUM.ChannelVolume
        ' The target is the channel at ChannelsOrder(1), not necessarily ChannelID.
        newauto.DestinationID = ProjectOBJ.ChannelsOrder(1)

        For index As Integer = 0 To 10
            Dim point As New AudioEngine.AutomationClass.AutomationPointClass
            With point
                ' Eleven points at beats 1, 5, ... 41, with random values rounded to two decimals
                ' and even indexes selected.
                .BeatN = index * 4 + 1
                .ID = ProjectOBJ.IDCounter
                .Value = Math.Round(Rnd(), 2)
                .Selected = (index Mod 2 = 0)
            End With
            newauto.Points.Add(point)
        Next


        MyChan.Automation.Add(newauto)
    End Sub

    Private Sub testAddChannel(ByVal sender As Object, ByVal e As System.EventArgs)
        ProjectOBJ.Edit.Track.AddNewMain()
        TrackEditor.UpdateChannelsControls()
    End Sub




End Class
