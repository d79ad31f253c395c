' Binds the track editor form to a project and keeps one cached set of controls per channel in
' step with the project's channel list. Setting Project empties that cache and moves the title-bar
' context menu handler to the new project. It also takes the project's cursor and starts or stops
' the VU meter timer. UpdateChannelsControls then walks the channel order, reusing cached controls
' by channel ID or creating them, stacking visible channels and colouring their event views.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports AudioEngine
Imports GlobalDefinitions
Imports BriteRel
Imports Project

Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm

#Region "Declarations"
    Public Event StartClipMovement As StartClipMovementEventHandler
    Public Event PlayerSeekRelative As PlayerSeekRelativeEventHandler
    Public Event ClipGainShortCut As ClipGainShortCutEventHandler
    Public Event ShowDebugInfo(info As DebugInfo)
    Public Event ShowAdditionalDebugInfo(text As String)

#End Region

#Region "Properties"
    ''' <summary>
    ''' Windows Forms reads CreateParams when the window handle is created, so the CP_NOCLOSE_BUTTON
    ''' bit ORed into the class style affects only windows created afterwards.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim myCp As CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property
    Public Property Project As Project.ProjectClass Implements ProjectInterfaces.iTrackEditorForm.Project
        Get
            Return wProject
        End Get
        Set(value As Project.ProjectClass)
            ' Emptying the cache means GetChannelData finds nothing for the new project, so the
            ' next UpdateChannelsControls creates fresh controls for every visible channel.
            Channels.Clear()
            If wProject IsNot Nothing Then
                ' The old project is unhooked before wProject is replaced, so its context menu
                ' event no longer reaches this form once another project (or Nothing) is set.
                RemoveHandler wProject.ChannelEventsHandler.Show_ChannelTitleBar_ContextMenu, AddressOf Show_ChannelTitleBar_ContextMenu
            End If
            wProject = value

            If value Is Nothing Then
                PlaybackCursor = Nothing
            Else
                PlaybackCursor = value.Cursor
            End If
            If Not value Is Nothing Then
                VUMeterTimer.Enabled = True
                ' 50 ms gives up to 20 VU meter ticks per second.
                VUMeterTimer.Interval = 50

                AddHandler wProject.ChannelEventsHandler.Show_ChannelTitleBar_ContextMenu, AddressOf Show_ChannelTitleBar_ContextMenu
            Else
                VUMeterTimer.Enabled = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Linear search by channel ID. Returning Nothing tells UpdateChannelsControls that this
    ''' channel has no controls yet and must get new ones.
    ''' </summary>
    Private Function GetChannelData(ID As Long) As ChannelData
        For Each Channel In Channels
            If Channel.ID = ID Then Return Channel
        Next
        Return Nothing
    End Function

    Public Property Mode As GFTrackEventsCtrlParentClass.TrackEditorModeENUM
        Get
            Return wMode
        End Get
        Set(value As GFTrackEventsCtrlParentClass.TrackEditorModeENUM)
            wMode = value
            ' The mode is pushed only into channels already in the cache.
            For Each Channel In Channels
                Channel.TrackEventsCtrl.Mode = wMode
            Next
        End Set
    End Property


#End Region

#Region " UpdateControls2 "
    Public Sub UpdateChannelsControls() Implements Project.ProjectInterfaces.iTrackEditorForm.UpdateChannelsControls
        ' Example: two audio channels plus one MIDI channel, but only two IDs in ChannelsOrder,
        ' gives 3 <> 2, so the update waits until the lists agree.
        If wProject.AudioChannels.Count + wProject.MidiChannels.Count <> wProject.ChannelsOrder.Count Then
            'Don't redraw while project is being loaded.
            Exit Sub
        End If

        ' gY is the running top offset. Each reused channel advances it by its controller height
        ' plus a 1-pixel gap, so heights 80 and 60 give tops 0 and 81 before AddY is added.
        Dim gY As Integer = 0


        Dim AudioChannelIndex As Integer = 0
        Dim MidiChannelIndex As Integer = 0

        For ChannelIndex = 0 To wProject.ChannelsOrder.Count - 1
            Dim ClipboardChannelID = wProject.ChannelsOrder(ChannelIndex)

            ' Hidden channels take no vertical space and don't advance MidiChannelIndex, so MIDI
            ' colours follow visible MIDI channels only.
            If wProject.Channel(ClipboardChannelID).Visible = False Then Continue For

            Dim AudioChannel As Project.AudioChannel = wProject.AudioChannel(ClipboardChannelID)
            ' An ID is tried as an audio channel first. Anything that is neither audio nor MIDI
            ' throws and aborts the whole update.
            If AudioChannel IsNot Nothing Then
                Dim ChannelData As ChannelData = GetChannelData(AudioChannel.ID)

                If ChannelData IsNot Nothing Then
                    ChannelData.SetControlsY(gY + AddY)
                    ChannelData.SetControlsHeight(AudioChannel.HeightPixels)
                    gY = gY + ChannelData.AudioController.Rect.Height + 1

                Else
                    ChannelData = util_CreateControls(AudioChannel, gY)
                    Channels.Add(ChannelData)
                End If

                ChannelData.TrackEventsCtrl.EventsColor = Color.FromArgb(AudioChannel.EventsColorRGB)
                ChannelData.TrackEventsCtrl.UpdateEvents()
                AudioChannelIndex += 1
            Else
                Dim MidiChannel As Project.MidiChannel = wProject.MidiChannel(ClipboardChannelID)
                If MidiChannel Is Nothing Then Throw New Exception("Unknown channel type")
                Dim ChannelData As ChannelData = GetChannelData(MidiChannel.ID)

                If ChannelData IsNot Nothing Then
                    ChannelData.SetControlsY(gY + AddY)
                    ChannelData.SetControlsHeight(MidiChannel.HeightPixels)
                    gY = gY + ChannelData.MidiController.Rect.Height + 1

                Else
                    ChannelData = util_CreateControls(MidiChannel, gY)
                    Channels.Add(ChannelData)
                End If

                Dim wGFMidiChannelEventCtrl As GFMidiTrackEventsCtrl
                wGFMidiChannelEventCtrl = ChannelData.TrackEventsCtrl

                ' The palette colour is picked by position among visible MIDI channels, so hiding
                ' or reordering one channel can recolour the ones after it. The border is the same
                ' colour adjusted by -70.
                wGFMidiChannelEventCtrl.EventBackBrush = ColorSettings.MidiEventColor(MidiChannelIndex)
                wGFMidiChannelEventCtrl.EventBorderColor = Util.ColorBrightness(wGFMidiChannelEventCtrl.EventBackBrush, -70)

                wGFMidiChannelEventCtrl.EventsColor = Color.FromArgb(MidiChannel.EventsColorRGB)
                wGFMidiChannelEventCtrl.UpdateEvents()
                MidiChannelIndex += 1
            End If
        Next

        ' The container is repainted once, after every channel's position and height are set.
        GfControlContainer1.Refresh()
    End Sub

    ''' <summary>
    ''' Ctrl toggles this channel's selection and Shift changes nothing. Any other modifier state
    ''' clears the whole selection and selects only this channel.
    ''' </summary>
    Private Sub evTrackSettingsClicked(ByVal Sender As GFTrackEditSettingsCtrl, ByVal Button As KeyEventArgs)
        Dim gChannel As Object = Me.Project.Channel(Sender.ChannelID)


        Dim gAudioChannel = TryCast(gChannel, Project.AudioChannel)
        Dim gMidiChannel = TryCast(gChannel, Project.MidiChannel)

        If Button.Control = True Then 'If ctrl key pressed
            If gAudioChannel IsNot Nothing Then
                gAudioChannel.Selected = Not gAudioChannel.Selected
            Else
                gMidiChannel.Selected = Not gMidiChannel.Selected
            End If
        ElseIf Button.Shift = True Then

        Else
            Me.Project.Util.ClearChannelSelection()
            If gAudioChannel IsNot Nothing Then
                gAudioChannel.Selected = True
            Else
                gMidiChannel.Selected = True
            End If
        End If

    End Sub

#End Region


End Class
