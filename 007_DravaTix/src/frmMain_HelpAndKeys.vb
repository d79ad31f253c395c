' Provides the main form's Help menu commands, registration and trial checks, master-volume button
' display, audio-input selection, project clean-up, and routing of keyboard shortcuts to the track
' editor. Most handlers act on the shared ProjectOBJ and first check that a project exists.
' OpenLink is the common route for every web link. The KeyDown handler keeps the time of the last
' accepted key in PrevKeyDown, so it can drop keys that arrive too quickly.
Imports GlobalDefinitions
Imports CommonForms
Imports Project
Imports AudioEngine
Imports TrackEditor
Imports VSTManager
Imports System.IO

Imports AudioChannel = Project.AudioChannel
Imports MidiChannel = Project.MidiChannel
Partial Public Class frmMain
    Inherits Form
    Implements TrackEditor.iMainForm
    Implements iMainFormKC

#If DEBUG Then
#End If
    ''' <summary>
    ''' Imports a fixed MIDI file and makes one new MIDI track for each of the 16 channels that
    ''' holds more than five events, so a channel with three events is skipped.
    ''' </summary>
    Private Sub test_LoadMidiFile()
        Dim wMidiImport As New MidiFileImport
        ' Imported events take their IDs from the project's counter, so their IDs follow the same
        ' numbering as the rest of the project.
        wMidiImport.GetEventID = AddressOf ProjectOBJ.GetIDCounter

        If Not wMidiImport.ImportFile("D:\Temp\Midi\Pop_Rock\LAYLA.MID") = True Then
            MsgBox("Error loading midi file")
        Else
            For n As Integer = 0 To 15
                If wMidiImport.Channels(n).Count > 5 Then
                    Dim wMidi As New MidiEventsData(wMidiImport.Channels(n))
                    wMidi.MidiClock = ProjectOBJ.AudioEngineOBJ.MidiClock
                    Dim NewChannelID As Long = ProjectOBJ.Edit.Track.AddNewMidiTrack
                    Dim MC As MidiChannel = ProjectOBJ.MidiChannel(NewChannelID)
                    Debug.Print("Midi: " & NewChannelID)
                    ' The input list is cleared first, so the imported event data is the new
                    ' channel's only input.
                    MC.AudioEngineChannel.Inputs.Clear()
                    MC.AudioEngineChannel.Inputs.Add(wMidi)
                    MC.AudioEngineEvents = wMidi
                    MC.ChannelName = "Channel " & n
                End If
            Next

            ' The tracks view is refreshed once, after all channels have been added.
            ProjectOBJ.RaiseEvent_UpdateTracksView(Me)
        End If
    End Sub

    ''' <summary>
    ''' A full version with a valid key returns at once. A full version with an invalid key must get
    ''' OK from the key dialog, or the program ends. After an accepted key, and for every non-full
    ''' version, the trial check below still runs.
    ''' </summary>
    Private Sub CheckSharewareStatus()
        Dim wRegCheck As New CheckRegistrationClass
        If CheckRegistrationClass.IsFullVersion Then
            If wRegCheck.CheckValidKey = False Then
                Dim wKeyDialog As New frmKeyDialog
                If wKeyDialog.ShowDialog <> DialogResult.OK Then
                    End
                End If
            Else
                Exit Sub
            End If
        End If

        ' Only a result above 30 shows the message, so 30 itself passes.
        If CheckRegistrationClass.CheckInstallDate > 30 Then
            If MsgBox("The evaluation period has ended. If you wish to continue using the software, " & vbCrLf & "you will need to purchase Easy audio mixer. Click OK to get more information" & vbCrLf & "about the ordering process.", MsgBoxStyle.OkCancel, "Trial period") = MsgBoxResult.Ok Then
                OpenLink(CheckRegistrationClass.RegLink)
            End If
        End If
    End Sub

    Private Sub mnuForum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenLink("http://www.mixerforum.example")
    End Sub

    Private Sub mnuCleanUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wMsg As String = "This will send all unused files from the audio folder " & vbCrLf & "to the Recycle bin. " & vbCrLf & "This will also clear the undo history." & vbCrLf & vbCrLf & "Continue ?"
        If MsgBox(wMsg, MsgBoxStyle.YesNo, "Clean up") = MsgBoxResult.Yes Then
            If ProjectOBJ Is Nothing = False Then
                ' Clean-up is refused during playback or recording, because it removes files and
                ' clears the undo history.
                If ProjectOBJ.IsPlayingOrRecording Then Exit Sub
                Dim wCleanUp As New frmCleanUp
                wCleanUp.Show(Me)
                ' The main form is disabled while CleanUp runs, so the user can't start other
                ' actions meanwhile.
                Me.Enabled = False
                ProjectOBJ.Util.CleanUp(True, wCleanUp)
                MsgBox("Clean up complete !", MsgBoxStyle.Information, "Easy audio mixer")
                Me.Enabled = True
                wCleanUp.AllowClose = True
                wCleanUp.Close()
            End If
        End If
    End Sub

    Public Sub UpdateVolumeButton() Implements TrackEditor.iMainForm.UpdateVolumeButton, iMainFormKC.UpdateVolumeButton
        ' CInt rounds the factor to a whole percent. For example, 0.5 gives 50 and the third icon,
        ' and 1.2 gives 120 and the fourth icon. A negative value also falls to Case Else.
        Dim wVol As Integer = CInt(AE_WDM.WDM_VolumeFactor * 100)
        btnVolume.Text = wVol & "%"
        Select Case wVol
            Case 0
                btnVolIcon.Image = ImageContainer1.Image1
            Case 1 To 33
                btnVolIcon.Image = ImageContainer1.Image2
            Case 34 To 68
                btnVolIcon.Image = ImageContainer1.Image3
            Case Else
                btnVolIcon.Image = ImageContainer1.Image4
        End Select
    End Sub

    Private Sub InputToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ProjectOBJ Is Nothing = False Then
            ' Playback stops before the input changes. StartStopIdleIfNecessary below runs whether
            ' or not the dialog was confirmed.
            ProjectOBJ.StopPlayback(True)
            Dim wChooseInput As New frmChooseInput
            wChooseInput.Project = ProjectOBJ
            ' When code calls this handler with the string "newproject" as sender instead of a
            ' menu item, the dialog shows its extra label.
            If TypeOf sender Is String Then
                If DirectCast(sender, String) = "newproject" Then wChooseInput.Label2.Visible = True
            End If
            If wChooseInput.ShowDialog(Me) = DialogResult.OK Then
                GlobalSettings.Engine.DefaultInput = wChooseInput.SelectedDeviceName
                ' The new default device is applied to every audio channel, and each channel then
                ' raises its properties update.
                ProjectOBJ.Audio.SetAllChannelsInputToDefaultDevice()
                For Each wChn As AudioChannel In ProjectOBJ.AudioChannels
                    wChn.RaiseEvent_UpdateProperties()
                Next
            End If
            ProjectOBJ.StartStopIdleIfNecessary()
        Else
            MsgBox("Please create a project first", MsgBoxStyle.Information, "Set audio input")
        End If
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wPath As String = GlobalSettings.HelpViewerExe
        ' A relative viewer path from the settings is resolved to an absolute one before the
        ' process starts.
        wPath = Util.GetAbsolutePath(wPath, False)
        Process.Start(wPath)
    End Sub

    Private Sub mnuBuy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenLink(CheckRegistrationClass.RegLink)
    End Sub

    ''' <summary>
    ''' Opens a web page in the user's browser. Mono opens no URL through the shell, so on Unix the
    ''' desktop's opener (xdg-open) is handed the link.
    ''' </summary>
    Friend Sub OpenLink(ByVal Url As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The URL is wrapped in quotes, so it reaches xdg-open as a single argument.
            Process.Start("xdg-open", """" & Url & """")
        Else
            Process.Start(Url)
        End If
    End Sub

    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If ProjectOBJ Is Nothing = False Then
            ' A key within 100 ms of the last accepted one is dropped, and an ignored key does not
            ' reset the timer. Keys at 1000 and 1050 ms give one action, and a key at 1120 ms is
            ' accepted.
            If Environment.TickCount - PrevKeyDown < 100 Then Exit Sub
            PrevKeyDown = Environment.TickCount
            Dim wForm As Form = Form.ActiveForm
            ' AndAlso binds tighter than OrElse. The key is forwarded when the main form is
            ' active, or when the track editor is active and not Nothing.
            If wForm Is Me OrElse wForm Is TrackEditor AndAlso TrackEditor Is Nothing = False Then
                Dim wControl As Control = wForm.ActiveControl
                ' A focused TextBox keeps its keys for normal typing instead of triggering
                ' shortcuts.
                If TypeOf wControl Is TextBox Then Exit Sub
                TrackEditor.frmTrackEditor_KeyDown(Me, e)
            End If
        End If
    End Sub

    Private Sub mnuShortCuts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        My.Forms.frmShortCuts.ShowDialog(Me)
    End Sub

End Class
