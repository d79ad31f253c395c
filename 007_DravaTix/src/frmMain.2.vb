Imports BriteRel
Imports Project
Imports AudioEngine
Imports GlobalDefinitions
Imports CommonForms
Imports VSTManager

Partial Public Class frmMain
  Implements TrackEditor.iMainForm
  Implements iMainFormKC

#Region "Declaration"

  Dim WithEvents ProjectOBJ As ProjectClass
  Public WithEvents TrackEditor As TrackEditor.frmTrackEditor
  Dim ProjectChannelEvents As cProjectChannelEvents
  Dim WithEvents PlaybackCursor As PlaybackCursor
  Dim WithEvents ScanVSTEvents As Manager.VSTManagerEventClass

  'RULER
  Public RulerMin As Double? = Nothing
  Public RulerMax As Double?

  Private wFormIsClosing As Boolean


#End Region

#Region "iMainForm"

  Private ReadOnly Property iMainForm_TrackEditor() As TrackEditor.frmTrackEditor Implements TrackEditor.iMainForm.TrackEditor
    Get
      Return Me.TrackEditor
    End Get
  End Property

  Public ReadOnly Property FormIsClosing() As Boolean Implements iMainFormKC.FormIsClosing
    Get
      Return wFormIsClosing
    End Get
  End Property

#End Region

  Private Sub TrackEditor_PlayerSeekRelative(ByVal AddPos As Double) Handles TrackEditor.PlayerSeekRelative
    If ProjectOBJ Is Nothing Then Exit Sub
    ' Seek is relative to the current cursor, so a negative AddPos moves backwards.
    ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + AddPos)
  End Sub

#Region "Form Related events"

  Private Sub frmMain_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      ' A drop is ignored while a project is open, and only the first dropped file is used.
      If ProjectOBJ IsNot Nothing Then Exit Sub
      Dim Files As String() = e.Data.GetData(DataFormats.FileDrop)
      Dim s As String = Files(0)

      ' Case-insensitive extension match; any other file is treated as audio and must pass
      ' AudioFileInfo validation.
      If StrComp(IO.Path.GetExtension(s), ".dravatix", vbTextCompare) = 0 Then
        LoadProject(s)
      Else
        Dim info As New AudioFileInfo(s)
        If info.Valid Then
          ShowNewProjectWindow(s)
        Else
          MsgBox("Invalid file format", MsgBoxStyle.Critical, "Error")
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Any file drop is accepted here; the file type is only checked on drop.
  ''' </summary>
  Private Sub frmMain_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      e.Effect = DragDropEffects.Move
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ' Only a user close is blocked while loading; other close reasons still proceed.
    If e.CloseReason = CloseReason.UserClosing Then
      If AppIsLoading Then
        e.Cancel = True
        Exit Sub
      End If
    End If

    Dim Cancelled As Boolean = True

    ' The save prompt runs before anything is torn down, so Cancel leaves the project and engine
    ' untouched.
    If SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then e.Cancel = True : Exit Sub

    ' Set before the project is closed so anything checking FormIsClosing during teardown sees the
    ' shutdown.
    wFormIsClosing = True   'just shutting down...

    If ProjectOBJ IsNot Nothing Then ProjectOBJ.Close()

    If Not GlobalSettings.SaveSettings Then
      MsgBox("Error saving settings: " & GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
    End If

    EamSettings.SaveSettings()

    ' The engine is freed last, after the project that uses it has been closed.
    AE.Global_Free()

  End Sub

  Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    Me.Text = "Easy audio mixer"

#If DEBUG Then
    Dim Debug As Boolean = True
#Else
    Dim Debug As Boolean = False
#End If

    Settings.ShowInOutSettings = False

    mnuAudioInput.Visible = True

    DebugMenuItem.Visible = False
    TabBottomPanel.TabPages.Remove(tabDebugPage)

    ' A renderer failure is ignored and the default toolbar look stays.
    Try
      Me.mainBar.Renderer = New ToolBarRenderer
    Catch ex As Exception

    End Try

    AE.DLLPath = Util.GetAbsolutePath(GlobalSettings.DLLPath, False)

    RuntimeSettings.frmMainObj = Me
    RuntimeSettings.VSTOwnerForm = Me

    SetGraphicalSettings()

    pvLoadCommonDialogs()
    pvUpdateMenusBySoftwareSettings()

    ' -1 means no channel is selected.
    UpdateChannelTab(-1)
    SelectedChannelID = -1

    If CheckRegistrationClass.IsFullVersion Then
      Me.mnuBuy.Visible = False
    End If

    Me.mnuVideo.Visible = True

    Me.Panel1.Visible = True

    ' A scaling failure is ignored so the form still loads.
    Try
      ScaleToDPI()
    Catch ex As Exception

    End Try

    DebugShowButtons()
  End Sub

  Private Sub pvUpdateMenusBySoftwareSettings()

#If DEBUG Then
    Const Debug As Boolean = True
#Else
    Const Debug As Boolean = False
#End If

    Me.mnuInstruments.Visible = False

    Dim ShowMidiSettings As Boolean = False

    Dim ShowMainTrack As Boolean = True

    Me.mnuPunchInwithMute.Visible = False

    Me.mnuAddMusicChannel.Visible = True
    Me.mnuAddRecordingChannel.Visible = True
    Me.mnuAddAudioChannel.Visible = False

    Me.mnuAddAuxiliar.Visible = False
    Me.mnuAddSubGroup.Visible = False
    Me.mnuAddMidiChannel.Visible = False


  End Sub

  Private Sub pvLoadCommonDialogs()

    Const CompanyName As String = "EasyAudioMixer"

    OpenFileDialog1.DefaultExt = ".dravatix"
    OpenFileDialog1.Filter = "Easy audio mixer project|*.dravatix"
#If DEBUG Then
    Const DEBUG As Boolean = True
#Else
    Const DEBUG As Boolean = False
#End If
    ' Debug builds also accept .audioproj in the same filter entry.
    If DEBUG Then
      OpenFileDialog1.Filter &= ";*.audioproj"
    End If

  End Sub

#End Region

#Region "Project"

  Public Function CreateNewProject(ByVal FileName As String, ByVal AddChannels As Boolean) As Boolean

    If TrackEditor IsNot Nothing Then TrackEditor.Close()

    If ProjectOBJ IsNot Nothing Then
      ProjectOBJ.Deactivate()
      TrackEditor.Project = Nothing
      ProjectOBJ = Nothing
    End If

    ProjectOBJ = New ProjectClass

    ' Returning False here leaves the previous project deactivated and the editor already closed.
    If Not ProjectOBJ.SetProjectPath(IO.Path.GetDirectoryName(FileName), True) Then Return False

    ProjectOBJ.FileName = IO.Path.GetFileName(FileName)

    If TrackEditor IsNot Nothing Then TrackEditor.Close()

    Me.TrackEditor = New TrackEditor.frmTrackEditor
    TrackEditor.iMainFormObj = Me
    Me.TrackEditor.Project = ProjectOBJ

    ProjectChannelEvents = ProjectOBJ.ChannelEventsHandler

    If Not Me.TrackEditor.Visible Then
      Me.TrackEditor.MdiParent = Me
      Me.TrackEditor.Show()
      Me.TrackEditor.WindowState = FormWindowState.Maximized
    End If

    Me.PlaybackCursor = ProjectOBJ.Cursor

    Dim MainTrackID As Int64

    If AddChannels Then
      MainTrackID = ProjectOBJ.Edit.Track.AddNewAudioTrack
      ProjectOBJ.Edit.Track.AddNewMusicTrack()
      ProjectOBJ.Edit.Track.AddNewMain()
    End If

    ' An activation failure is only printed; the method still returns True.
    If Not ProjectOBJ.Activate() Then
      Debug.Print("Error activating project")
    End If

    Me.TrackEditor.UpdateChannelsControls()

    With Me.TrackEditor
      .Width = .Width + 1
    End With

    SelectedChannelID = -1

    UpdateMusicTab()
    UpdateClipTab()
    UpdateChannelTab(-1)
    UpdateChannelsMenu()
    UpdateRecordButtonToolTip()
    Me.Panel1IsHidden = Not ProjectOBJ.Settings.ShowBottomPanel

    ' Raise ChannelAdded for every channel after activation so listeners pick up channels that
    ' already exist.
    For Each chan In ProjectOBJ.AudioChannels
      ProjectOBJ.ChannelEventsHandler.RaiseEvent_ChannelAdded(chan.ID)
    Next

    CheckDefaultInput()
    ProjectLoadedORCreated()

    Return True

  End Function

  ''' <summary>
  ''' With no ASIO inputs nothing is checked. Otherwise the input dialog opens when no input's name
  ''' matches the stored default, ignoring case.
  ''' </summary>
  Private Sub CheckDefaultInput()
    If AE.ASIOInputs.Count > 0 Then
      Dim found As Boolean = False
      For Each neInput In AE.ASIOInputs
        If StrComp(neInput.DisplayName, GlobalSettings.Engine.DefaultInput, vbTextCompare) = 0 Then found = True
      Next
      If Not found Then
        InputToolStripMenuItem_Click("newproject", Nothing)
      End If
    End If
  End Sub

#End Region

#Region "Debug"

  Private Sub test_AddAutoPoints(ByVal ChannelID As Int64)
    Dim channel As AudioChannel = ProjectOBJ.AudioChannel(ChannelID)
    Dim [auto] As New AutomationClass(ProjectOBJ.IDCounter, ProjectOBJ.IDCounter)
    [auto].AutomationType = AutomationClass.AutomationType_ENUM.AT_PAN
    ' Needs at least two channels in ChannelsOrder.
    [auto].DestinationID = ProjectOBJ.ChannelsOrder(1)
    ' Adds 11 pan points at beats 1, 5, … 41 (i*4+1) with random values rounded to 2 decimals.
    ' Every other point is selected.
    For i = 0 To 10
      Dim pnt As New AutomationClass.AutomationPointClass
      With pnt
        .BeatN = i * 4 + 1
        .ID = ProjectOBJ.IDCounter
        .Value = Math.Round(Rnd(), 2)
        .Selected = i Mod 2 = 0
      End With
      [auto].Points.Add(pnt)
    Next
    channel.Automation.Add([auto])
  End Sub

#End Region

End Class
