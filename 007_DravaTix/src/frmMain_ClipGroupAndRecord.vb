Imports AudioEngine
Imports GlobalDefinitions
Imports Project
Imports WMFLib
Imports TrackEditor
Imports BriteRel
Imports CommonForms
Imports System.Drawing

Partial Public Class frmMain
    Implements iMainForm
    Implements iMainFormKC

    Private FxMenuItems As New List(Of FxMenuItemInfo)

    'The ID of the channel selected by fx
    Private SelectedChannelID As Long = -1

    ''' <summary>
    ''' SelectedChannelID above starts at -1, meaning no channel. Both project load and project
    ''' create reset it to -1.
    ''' </summary>
    Private FxAllowSelect As Boolean = True

    Private AllowVolumeChange As Boolean = True
    Private AllowPanChange As Boolean = True

#Region "Drag / Drop FX list"


#End Region

#Region "Record"


#End Region

#Region "Clip group"

    ''' <summary>
    ''' UpdateClipGain clears and refills this from the current selection, with one entry for a
    ''' single selected clip or one per selected clip otherwise, then sorts it so that entries of
    ''' one channel sit together. pvClipPanel_ChangeClipsGain walks it and sets each clip to its
    ''' InitialGain plus the slider offset. Every gain change is therefore measured from the values
    ''' captured at the last refill.
    ''' </summary>
    Private ClipPanelGainList As New List(Of Project.SelectedClipsGain)
    ''' <summary>
    ''' While True, UpdateClipGain returns at once and leaves the list, slider and text box
    ''' untouched. pvClipPanel_ChangeClipsGain sets it only for the length of each channel refresh.
    ''' </summary>
    Private Skip_UpdateClipGain As Boolean = False
    ''' <summary>
    ''' When True, the next pvClipPanel_ChangeClipsGain call opens a new undo entry even if
    ''' ShouldAddUndo returns False, and resets this to False.
    ''' </summary>
    Private ClipPanelGain_DoUndo As Boolean = False

    'Used to skip starting selection updated values
    Private PrevVol As Integer = 0
    Private StartGainList As New List(Of SelectedClipsGain)

    Private Sub btnCLIP_MultiGain_Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Exit Sub
    End Sub


    Private Sub btnCLIP_MultiGain_CopyVST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Exit Sub


    End Sub

#Region "AI Panel"

    Private Sub btnCLIP_CopyFrequency_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnCLIP_CopyGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_CopyGain.Click


    End Sub

    Private Sub btnCLIP_CopyShape_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_CopyShape.Click

    End Sub

    Private Sub btnCLIP_CopyEQFX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_CopyEQFX.Click

    End Sub

    Private Sub btnCLIP_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_Default.Click

    End Sub


    Private Sub btnCLIP_CopyFXCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_CopyFXCurrent.Click

    End Sub

    Private Sub btnCLIP_CopyGainCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_CopyGainCurrent.Click


    End Sub

    Private Sub btnCLIP_AITransferGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCLIP_AITransferGain.Click

    End Sub

#End Region

#End Region

#Region "Misc functs"


    Private Sub tabChannels_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' All eleven VST slot buttons get the same red back colour.
    ''' </summary>
    Private Sub lblPage3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        btnChnTAB_VST1.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST2.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST3.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST4.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST5.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST6.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST7.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST8.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST9.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST10.BackColor = System.Drawing.Color.Red
        btnChnTAB_VST11.BackColor = System.Drawing.Color.Red
    End Sub

#End Region

    Private Sub btnTestFastBounce_Click1(sender As Object, e As EventArgs) Handles btnTestFastBounce.Click

    End Sub



End Class
