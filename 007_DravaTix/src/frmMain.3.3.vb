Imports System.Windows.Forms

Imports BriteRel
Imports AudioEngine
Imports Project
Imports WMFReader
Imports WMFWriter
Imports TrackEditor
Imports CommonForms
Imports VSTManager
Imports GlobalDefinitions

' -----------------------------------------------------------------------------------------------------------------------------------------------
' ---------------------------------------- frmMain.vb: tab, buttons, menu subs, update values, form events  -------------------------------------
' -----------------------------------------------------------------------------------------------------------------------------------------------
'
'   dato che credo che non sia possibile includere testi maggiori dei 64 KBytes ho deciso di suddividere il codice di frmMain
'   in piu' file ad ognuno dei quali ho attribuito uno scopo, eccolo:
'
'   - frmMain.vb: tab, buttons, menu subs, update values, form events
'   - frmMain_LoadSaveProject.vb: loading, saving, exporting
'   - frmMain_LoadingScan.vb: audio file showing scan event callback, foldr scanning
'   - frmMain_MultiThreading.vb: updating from cross-threads
'   - frmMain_keysub.vb: keys callbacks
'
' un consiglio o una supplica: tenete sempre aperti tutti i file in quanto si corre il rischio di avere nomi di variabili uguali tra
' file diversi, stesso discorso vale se avete implementato le interfacce in moduli diversi, ad esempio l'interfaccia iWindowOptimizable:
' se un sub Riordina e' presente in tre o piu' moduli potreste fare confusione, ehm... almeno mi e' successo spesso


Partial Public Class frmMain
    Implements iMainFormKC
    Implements iMainForm

    Private WithEvents ProjectOBJ As Project.ProjectClass
    Private WithEvents PlaybackCursor As Project.PlaybackCursor
    Private WithEvents ScanVSTEvents As VSTManager.Manager.VSTManagerEventClass

    ' --------------------------------------------------------------------------------
    ' --------------------------------- Form Events ----------------------------------
    ' --------------------------------------------------------------------------------

    Public ReadOnly Property FormIsClosing() As Boolean
        Get
            Return wFormIsClosing
        End Get
    End Property

    Private ReadOnly Property iMainForm_TrackEditor() As frmTrackEditor Implements iMainForm.TrackEditor
        Get
            Return Me.TrackEditor
        End Get
    End Property

    ''' <summary>
    ''' Drops are handled only while no project is open. Otherwise they are ignored without a
    ''' message. Only the first dropped file is used.
    ''' </summary>
    Private Sub frmMain_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop

        ' drag and drop: open program first of all
        If e.Data.GetDataPresent(DataFormats.FileDrop) AndAlso ProjectOBJ Is Nothing Then
            Dim AudioInfo As AudioFileInfo
            Dim FileDataName() As String = e.Data.GetData(DataFormats.FileDrop)
            Dim FilePath As String

            FilePath = FileDataName(0)

            ' avere un po di brani audio aperti non interferisce col fatto di aprire il miltitrack
            If StrComp(IO.Path.GetExtension(FilePath), ".dravatix", CompareMethod.Text) = 0 Then
                LoadProject(FilePath)
                Exit Sub
            End If

            AudioInfo = New AudioFileInfo(FilePath)
            If AudioInfo.Valid Then

                ShowNewProjectWindow(FilePath)
            Else
                MsgBox("Invalid file format", MsgBoxStyle.Critical, "Error")
            End If
        End If
    End Sub

    Private Sub frmMain_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter

        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Any file drop is accepted here, even with a project open. DragDrop then decides
            ' whether to act.
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

   
    ''' <summary>
    ''' Closing during loading is blocked only when the user closes. Other close reasons, such as a
    ''' system shutdown, skip that check and go straight to the save prompt.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' roba salvataggio
        If e.CloseReason = CloseReason.UserClosing Then

            If AppIsLoading Then
                ' try to close during the loading
                e.Cancel = True
                Exit Sub
            End If

        End If


        If SaveFileManager.ShowSaveChangesDialog(ProjectOBJ, True) = MsgBoxResult.Cancel Then
            e.Cancel = True
            Exit Sub
        End If

        ' This is set only after the save prompt was not cancelled, so a cancelled close leaves
        ' FormIsClosing False. It is set before ProjectOBJ.Close so anything reacting to the close
        ' can already see it.
        wFormIsClosing = True

        ' mi serve sistemare certe cosette prima che chiuda il progetto

        If ProjectOBJ IsNot Nothing Then
            ProjectOBJ.Close()
        End If


        ' A settings save failure is reported but does not cancel closing.
        If Not GlobalSettings.SaveSettings() Then
            MsgBox("Error saving settings: " & GlobalSettings.ErrorString, MsgBoxStyle.Critical, "Error")
        End If

        ' save settings
        EamSettings.SaveSettings()

    End Sub

    ' --------------------------------------------------------------------------------
    ' ------------------------------- TrackEditor ------------------------------------
    ' --------------------------------------------------------------------------------

    Private Sub TrackEditor_PlayerSeekRelative(AddPos As Double) Handles TrackEditor.PlayerSeekRelative
        ' With no project open there is nothing to seek.
        If ProjectOBJ Is Nothing Then
            Exit Sub
        End If
        ' The offset is added to the current cursor position and may be negative. For example, 10
        ' + (-2.5) seeks to 7.5.
        ProjectOBJ.Seek(ProjectOBJ.Cursor.Position + AddPos)
    End Sub
   
End Class
