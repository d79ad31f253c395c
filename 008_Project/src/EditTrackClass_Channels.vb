Imports AudioEngine

''' <summary>
''' Adding and removing channels. The engine is stalled while the routing changes. None of these
''' adds an undo step: the callers add their own.
''' </summary>
Partial Public Class EditTrackClass

    Public Function AddNewAudioTrack() As Long
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.Input, -1, -1)
    End Function

    Public Function AddNewAuxiliar() As Long
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.Aux, -1, -1)
    End Function

    Public Function AddNewSubGroup() As Long
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.SubGroup, -1, -1)
    End Function

    ''' <summary>
    ''' The main fader takes the first stereo output that has none yet.
    ''' </summary>
    Public Function AddNewMain() As Long
        Return pvAddAudioTrack(AudioChannel.AudioChannelType.Main, -1, -1)
    End Function

    ''' <summary>
    ''' Adds an audio channel that reuses ChannelID and OutputID, as undoing a removal needs.
    ''' </summary>
    Public Function AddCustomAudioTrack(ByVal Type As AudioChannel.AudioChannelType, ByVal ChannelID As Long, ByVal OutputID As Long) As Boolean
        Return pvAddAudioTrack(Type, ChannelID, OutputID) <> -1
    End Function

    ''' <summary>
    ''' ChannelID and OutputID of -1 take a new ID and the default output. Returns the new
    ''' channel's ID, or -1 while recording, when the engine cannot be stalled.
    ''' </summary>
    Private Function pvAddAudioTrack(ByVal Type As AudioChannel.AudioChannelType, ByVal ChannelID As Long, ByVal OutputID As Long) As Long
        Dim Result As ProjectClass.StallEngineResult
        If Project.StallEngine(Result) = False Then Return -1
        Dim Chn As New AudioChannel(Project)
        If ChannelID <> -1 Then Chn.ID = ChannelID
        Chn.Type = Type
        ' Input channels show their record button and their input (music channels never do).
        Chn.ShowRecordButton = (Type = AudioChannel.AudioChannelType.Input)
        Chn.ShowInput = Chn.ShowRecordButton
        Chn.ChannelNumber = GetAudioChannelNumber(Type, False)
        Select Case Type
            Case AudioChannel.AudioChannelType.Input : Chn.ChannelName = "Channel " & Chn.ChannelNumber
            Case AudioChannel.AudioChannelType.Aux : Chn.ChannelName = "Aux " & Chn.ChannelNumber
            Case AudioChannel.AudioChannelType.SubGroup : Chn.ChannelName = "SubGroup " & Chn.ChannelNumber
            Case AudioChannel.AudioChannelType.Main : Chn.ChannelName = "Main " & Chn.ChannelNumber
        End Select
        Chn.EventsColorRGB = Project.Util.GetNextAudioChannelColor
        Chn.AudioEngineChannel = Project.Audio.Create_AE_AudioChannel(Chn)
        Project.AudioChannels.Add(Chn)
        Project.ChannelsOrder.Add(Chn.ID)
        pvChannelHandlers(Chn, True)

        If OutputID = -1 Then
            For I As Integer = 0 To AE.ASIOOutputs.Count - 2 Step 2
                OutputID = AE.ASIOOutputs(I).ID + Project_Audio.StereoFlag
                If Type <> AudioChannel.AudioChannelType.Main OrElse Project.Audio.ValidMainFaderOutput(OutputID) Then Exit For
                OutputID = -1
            Next
        End If
        ' With no output at all the channel stays unrouted.
        If OutputID <> -1 Then Chn.OutputDeviceID = OutputID
        Project.ResumeEngine(Result)
        Project.ChannelEventsHandler.RaiseEvent_ChannelAdded(Chn.ID)
        Return Chn.ID
    End Function

    ''' <summary>
    ''' A ChannelID other than -1 is reused, as undoing a removal needs.
    ''' </summary>
    Public Function AddNewMidiTrack(Optional ByVal ChannelID As Long = -1) As Long
        Dim Chn As New MidiChannel(Project)
        If ChannelID <> -1 Then Chn.ID = ChannelID
        Chn.ChannelNumber = GetMidiChannelNumber()
        Chn.ChannelName = "Midi " & Chn.ChannelNumber
        Chn.AudioEngineChannel = New AudioEngine.MidiChannel
        Chn.AudioEngineChannel.Inputs.Add(Chn.AudioEngineEvents)
        Project.MidiChannels.Add(Chn)
        Project.ChannelsOrder.Add(Chn.ID)
        pvChannelHandlers(Chn, True)
        Project.ChannelEventsHandler.RaiseEvent_ChannelAdded(Chn.ID)
        Return Chn.ID
    End Function

    ''' <summary>
    ''' Takes the channel out of the routing, the engine and the project, and frees its inputs
    ''' and effects. Its sends leave their aux channels, and the sends of other channels to a removed
    ''' aux go too. Channels routed into a removed main fader go back to the hardware output.
    ''' </summary>
    Public Function RemoveChannel(ByVal ChannelID As Long) As Boolean
        Dim ChnObj As Object = Project.Channel(ChannelID)
        If ChnObj Is Nothing Then Return False
        Dim Result As ProjectClass.StallEngineResult
        If Project.StallEngine(Result) = False Then Return False
        If TypeOf ChnObj Is AudioChannel Then
            Dim Chn As AudioChannel = CType(ChnObj, AudioChannel)
            Project.Audio.RemoveChannelFromOutput(Chn)
            Project.Audio.ClearChannelInput(ChannelID)
            For Each Send As SendClass In Chn.Sends
                If Project.AudioChannel(Send.AuxID) IsNot Nothing Then Project.Audio.RemoveAuxiliarConnector(Project.AudioChannel(Send.AuxID), Chn)
            Next
            For Each Other As AudioChannel In Project.AudioChannels
                If Other.Sends.RemoveAll(Function(S) S.AuxID = ChannelID) > 0 Then Other.RaiseEvent_UpdateAllAux()
            Next
            With Project.AudioEngineOBJ
                .InputChannels.Remove(Chn.AudioEngineChannel)
                .SubGroupsChannels.Remove(Chn.AudioEngineChannel)
                .AuxiliarChannels.Remove(Chn.AudioEngineChannel)
                .MainChannels.Remove(Chn.AudioEngineChannel)
            End With
            For Each FX As AudioEngine.VSTFx In Chn.AudioEngineChannel.FXList
                FX.Free(False)
            Next
            Chn.AudioEngineChannel.FXList.Clear()
            Project.AudioChannels.Remove(Chn)
            If Chn.Type = AudioChannel.AudioChannelType.Main Then Project.Audio.ReRouteChannels(Chn.OutputDeviceID)
            Project.Audio.RouteOutputsToDevice()
        Else
            Dim Chn As MidiChannel = CType(ChnObj, MidiChannel)
            Chn.OutputInstrumentID = 0
            Project.MidiChannels.Remove(Chn)
        End If
        Project.ChannelsOrder.Remove(ChannelID)
        pvChannelHandlers(ChnObj, False)
        Project.ResumeEngine(Result)
        Project.ChannelEventsHandler.RaiseEvent_ChannelRemoved(ChnObj)
        Return True
    End Function

    ''' <summary>
    ''' Connects (or disconnects) a channel's messages to Project_ChannelEventsHandler, and an audio
    ''' channel's update events to the project's.
    ''' </summary>
    Private Sub pvChannelHandlers(ByVal ChnObj As Object, ByVal Connect As Boolean)
        Dim H As Project_ChannelEventsHandler = Project.ChannelEventsHandler
        If TypeOf ChnObj Is AudioChannel Then
            Dim Chn As AudioChannel = CType(ChnObj, AudioChannel)
            If Connect Then
                AddHandler Chn.MsgToProject, AddressOf H.MsgToProject
                AddHandler Chn.TitleBar_RightClick, AddressOf H.ChannelTitleBar_RightClick
                AddHandler Chn.ChannelSelected, AddressOf H.handlerChannelSelected
                AddHandler Chn.UpdateAllAux, AddressOf Project.RaiseEvent_UpdateAllAux
                AddHandler Chn.UpdateAllInserts, AddressOf Project.RaiseEvent_UpdateAllChannelInserts
                AddHandler Chn.UpdateProperties, AddressOf Project.RaiseEvent_UpdateChannelProperties
                AddHandler Chn.UpdateAutomatedProperties, AddressOf Project.RaiseEvent_UpdateAutomatedProperties
                AddHandler Chn.UpdateALL, AddressOf Project.RaiseEvent_UpdateAllControls
                AddHandler Chn.UpdateTitleBar, AddressOf Project.RaiseEvent_UpdateChannelTitleBar
            Else
                RemoveHandler Chn.MsgToProject, AddressOf H.MsgToProject
                RemoveHandler Chn.TitleBar_RightClick, AddressOf H.ChannelTitleBar_RightClick
                RemoveHandler Chn.ChannelSelected, AddressOf H.handlerChannelSelected
                RemoveHandler Chn.UpdateAllAux, AddressOf Project.RaiseEvent_UpdateAllAux
                RemoveHandler Chn.UpdateAllInserts, AddressOf Project.RaiseEvent_UpdateAllChannelInserts
                RemoveHandler Chn.UpdateProperties, AddressOf Project.RaiseEvent_UpdateChannelProperties
                RemoveHandler Chn.UpdateAutomatedProperties, AddressOf Project.RaiseEvent_UpdateAutomatedProperties
                RemoveHandler Chn.UpdateALL, AddressOf Project.RaiseEvent_UpdateAllControls
                RemoveHandler Chn.UpdateTitleBar, AddressOf Project.RaiseEvent_UpdateChannelTitleBar
            End If
        ElseIf Connect Then
            Dim Chn As MidiChannel = CType(ChnObj, MidiChannel)
            AddHandler Chn.MsgToProject, AddressOf H.MsgToProject
            AddHandler Chn.TitleBar_RightClick, AddressOf H.ChannelTitleBar_RightClick
            AddHandler Chn.ChannelSelected, AddressOf H.handlerChannelSelected
        Else
            Dim Chn As MidiChannel = CType(ChnObj, MidiChannel)
            RemoveHandler Chn.MsgToProject, AddressOf H.MsgToProject
            RemoveHandler Chn.TitleBar_RightClick, AddressOf H.ChannelTitleBar_RightClick
            RemoveHandler Chn.ChannelSelected, AddressOf H.handlerChannelSelected
        End If
    End Sub

End Class
