' Keeps the selected clip when project events fire: both redraw and update notifications check
' whether that clip is still at the cursor's beat, and re-pick the current clip only if it is not.
Imports System.Windows.Forms

Imports GlobalDefinitions
Imports Project

Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    'Requise par le Concepteur Windows Form


#Region "Playlist redraw events"
    Private Sub wProject_RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Int64) Handles wProject.RedrawEventsCtrl
        ' Redraw requests take the same path as view updates and pass the channel on unchanged.
        wProject_UpdateEventsView(Sender, ChannelID)
    End Sub

    Private Sub wProject_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Int64) Handles wProject.UpdateEventsView

        Dim CurrentBeat As Double = Me.Project.Cursor.Position


        ' The lookup uses SelectedChannelID, not the ChannelID argument.
        Dim AllClipsAtPos As List(Of Project_Util.EventReference) = wProject.Util.GetEventsAtBeatN(CurrentBeat, SelectedChannelID)

        'Test if selected clip in list
        Dim KeepSelection As Boolean = False
        For Each Evt As Project_Util.EventReference In AllClipsAtPos
            ' The selection is kept only when both the channel and the event IDs match.
            If Evt.ChannelID = wSelectedClipChannelID And Evt.EventID = wSelectedClipID Then
                KeepSelection = True
                Exit For
            End If
        Next

        If KeepSelection = False Then
            ' An empty list also lands here, so the clip is re-picked from the cursor beat.
            UpdateCurrentClip(CurrentBeat)
        End If
    End Sub

#End Region


    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs in Finally, so the base form is disposed even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
