Imports Project

''' <summary>
''' Imports channels from another project. wProject is that project, loaded for inspection (clips
''' only) and saveObj its save file, which loads the chosen channels' effects, automation and clip
''' effects. Each ticked channel becomes a new channel of activeProject with its settings, clips,
''' effects and automation.
''' </summary>
Public Class frmImportProject

    ''' <summary>
    ''' Copies the ticked input channels of wProject into activeProject. Load lists wProject's input
    ''' channels and records their IDs in ChannelIDs at the same index as the checked list. OK uses
    ''' that index to map ticked items back to channels and imports each one with ImportChannel,
    ''' then reorders and redraws the tracks once. wProject, activeProject and saveObj must all be
    ''' set before the form loads.
    ''' </summary>
    Public wProject As ProjectClass
    Public activeProject As ProjectClass
    Public saveObj As SaveFiles.EAMFormat1
    ''' <summary>
    ''' ChannelIDs(i) is the ID of item i in CheckedListBox1; both are filled together in Load and
    ''' must stay in step.
    ''' </summary>
    Private ChannelIDs As New List(Of Long)

    Private Sub frmImportProject_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        CheckedListBox1.Items.Clear()
        ChannelIDs.Clear()
        For Each wChn As AudioChannel In wProject.AudioChannels
            If wChn.Type = AudioChannel.AudioChannelType.Input Then
                CheckedListBox1.Items.Add(wChn.ChannelName, True)
                ChannelIDs.Add(wChn.ID)
            End If
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        ' CheckedIndices come in ascending order, so channels are added in their source order.
        For Each Index As Integer In CheckedListBox1.CheckedIndices
            ImportChannel(wProject.AudioChannel(ChannelIDs(Index)))
        Next
        ' As after every channel the main window adds, the main channels stay last.
        activeProject.Edit.Track.PutMainsAtLast()
        activeProject.RaiseEvent_UpdateTracksView(Me)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ImportChannel(ByVal SrcChn As AudioChannel)
        ' These loads run first so that SrcChn carries its effects, automation and clip effects
        ' before it is copied and saved below.
        saveObj.import_LoadChannelFX(SrcChn, wProject)
        saveObj.import_LoadChannelAutomation(SrcChn, wProject)
        saveObj.import_LoadChannelClipFX(SrcChn, wProject)

        Dim NewID As Long
        If SrcChn.IsMusicChannel Then NewID = activeProject.Edit.Track.AddNewMusicTrack() Else NewID = activeProject.Edit.Track.AddNewAudioTrack()
        Dim DestChn As AudioChannel = activeProject.AudioChannel(NewID)
        activeProject.Util.CopyChannelProperties(SrcChn, DestChn)

        DestChn.AudioEngineEvents.LockEventList()
        For Each wEvent As AudioEngine.WaveEventClass In SrcChn.AudioEngineEvents.EventsList
            Dim wClone As AudioEngine.WaveEventClass = wEvent.Clone()
            ' Clip IDs come from activeProject's counter, not from wProject.
            wClone.ID = activeProject.IDCounter
            DestChn.AudioEngineEvents.AddEvent(wClone)
        Next
        DestChn.AudioEngineEvents.UnLockEventList()

        For Each wAuto As AudioEngine.AutomationClass In SrcChn.Automation
            Dim wClone As AudioEngine.AutomationClass = wAuto.Clone()
            wClone.ID = activeProject.IDCounter
            ' Each automation point also takes a new ID from the same counter.
            For Each wPoint As AudioEngine.AutomationClass.AutomationPointClass In wClone.Points
                wPoint.ID = activeProject.IDCounter
            Next
            DestChn.AudioEngineChannel.Automation_Add(wClone)
            wClone.UnLockEventList()
        Next

        ' The file name holds the new channel ID, so each imported channel in one run gets its own
        ' file: NewID 42 gives dravatix_import_42 in the temp folder.
        Dim FxPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "dravatix_import_" & CStr(NewID))
        ' If saving fails, the channel is still imported, only without its effects.
        If wProject.Util.SaveChannelFX(SrcChn, FxPath) Then activeProject.Util.LoadChannelFX(NewID, FxPath)
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
