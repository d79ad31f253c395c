' Declares the main form's shared state: the open project, the track editor, the playback cursor,
' the VST scan events, the ruler range and the clip-panel flags. It exposes the track editor and
' the closing flag through the editor's main-form interface. Drag-and-drop opens a dropped project
' file, or starts a new project from a valid audio file, but only while no project is open.
' Closing is blocked during app loading, and the save-changes prompt may cancel it; otherwise the
' closing flag is set, the project is closed, settings are saved and the audio engine is freed.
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
  Dim WithEvents PlaybackCursor As PlaybackCursor
  Dim WithEvents ScanVSTEvents As New Manager.VSTManagerEventClass

  'RULER
  Public RulerMin As Double? = Nothing
  Public RulerMax As Double?

  ''' <summary>
  ''' Set only once shutdown is committed, and read through FormIsClosing.
  ''' </summary>
  Private wFormIsClosing As Boolean

  'Bottom panel, clip tab and other state
  Private SelectedClipID As Long
  Private ClipsMultipleSelected As Boolean
  Private FxCheckedListBox_SkipCheckHandler As Boolean
  Private ClipPanel_UpdateCalled As Boolean
  Private frmKeyboardControllerOBJ As frmKeyboardController
  Private iSplash As splashInterface
  Private PrevKeyDown As Integer
  'Panel1 reads as hidden below this height (unscaled): above the collapsed height, below Panel1.Tag
  Private Const Panel1_HidenHeightCheck As Integer = 40


#End Region

#Region "iMainForm"

  Private ReadOnly Property iMainForm_TrackEditor() As TrackEditor.frmTrackEditor Implements TrackEditor.iMainForm.TrackEditor
    Get
      Return Me.TrackEditor
    End Get
  End Property

  Public ReadOnly Property FormIsClosing() As Boolean Implements Global.TrackEditor.iMainForm.FormIsClosing
    Get
      Return wFormIsClosing
    End Get
  End Property

#End Region

  Private Sub TrackEditor_PlayerSeekRelative(ByVal AddPos As Double) Handles TrackEditor.PlayerSeekRelative
    If ProjectOBJ Is Nothing Then Exit Sub
    ' The offset is added to the current cursor position, so position 10 with AddPos -2 seeks to
    ' 8; nothing happens without a project.
    ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + AddPos)
  End Sub

#Region "Form Related events"

  Private Sub frmMain_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      ' Drops are ignored while a project is open, and only the first dropped file is used.
      If ProjectOBJ IsNot Nothing Then Exit Sub
      Dim Files As String() = e.Data.GetData(DataFormats.FileDrop)
      Dim s As String = Files(0)

      ' The extension check ignores case, so ".DRAVATIX" also loads as a project.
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

  Private Sub frmMain_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
    If e.Data.GetDataPresent(DataFormats.FileDrop) Then
      e.Effect = DragDropEffects.Move
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub frmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ' Only user-initiated closes are refused while loading; other close reasons go on to the save
    ' prompt.
    If e.CloseReason = CloseReason.UserClosing Then
      If AppIsLoading Then
        e.Cancel = True
        Exit Sub
      End If
    End If

    Dim Cancelled As Boolean = True

    If SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then e.Cancel = True : Exit Sub

    ' Set before the project is closed, so any code reading FormIsClosing during that close sees
    ' True.
    wFormIsClosing = True   'just shutting down...

    If ProjectOBJ IsNot Nothing Then ProjectOBJ.Close()

    If Not GlobalSettings.SaveSettings Then
      MsgBox("Error saving settings: " & GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
    End If

    EamSettings.SaveSettings()

    ' The audio engine is released last, after the project is closed and the settings are saved.
    AE.Global_Free()

  End Sub

#End Region

#Region "Project"

#End Region

#Region "Debug"

#End Region

End Class
