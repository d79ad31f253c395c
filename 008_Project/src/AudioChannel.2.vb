Imports AudioEngine
Imports BriteRel
Imports GlobalDefinitions
Partial Public Class AudioChannel
    Inherits ChannelParentClass
    Implements iAudioChannel
    Implements iChannelCommonProperties

    Private Event GetControllerOBJ As BriteRel.iAudioChannel.GetControllerOBJEventHandler Implements BriteRel.iAudioChannel.GetControllerOBJ
    Public Event UpdateAllAux As BriteRel.iAudioChannel.UpdateAllAuxEventHandler Implements BriteRel.iAudioChannel.UpdateAllAux
    Public Event UpdateAllInserts As BriteRel.iAudioChannel.UpdateAllInsertsEventHandler Implements BriteRel.iAudioChannel.UpdateAllInserts
    Public Event UpdateAux As BriteRel.iAudioChannel.UpdateAuxEventHandler Implements BriteRel.iAudioChannel.UpdateAux
    Public Event UpdateInsert As BriteRel.iAudioChannel.UpdateInsertEventHandler Implements BriteRel.iAudioChannel.UpdateInsert
    Public Event UpdateProperties As BriteRel.iAudioChannel.UpdatePropertiesEventHandler Implements BriteRel.iAudioChannel.UpdateProperties
    Public Event UpdateALL As BriteRel.iAudioChannel.UpdateALLEventHandler Implements BriteRel.iAudioChannel.UpdateALL
    Public Event UpdateTitleBar As BriteRel.iAudioChannel.UpdateTitleBarEventHandler Implements BriteRel.iAudioChannel.UpdateTitleBar
    Public Event StartPlayback As BriteRel.iAudioChannel.StartPlaybackEventHandler Implements BriteRel.iAudioChannel.StartPlayback
    Public Event StopPlayback As BriteRel.iAudioChannel.StopPlaybackEventHandler Implements BriteRel.iAudioChannel.StopPlayback
    Public Event UpdateAutomatedProperties As BriteRel.iAudioChannel.UpdateAutomatedPropertiesEventHandler Implements BriteRel.iAudioChannel.UpdateAutomatedProperties

    Public Sub SetHeight(NewHeight As Integer) Implements iChannelCommonProperties.SetHeight
        wHeightPixels = NewHeight
    End Sub

    Public Property Type() As AudioChannelType
        Get
            Return wType
        End Get
        Set(ByVal value As AudioChannelType)
            wType = value
            ' Leaving the Input type hides the record button. Going back to Input does not show it
            ' again.
            If value <> AudioChannelType.Input Then
                ShowRecordButton = False
            End If
        End Set
    End Property

#Region "iAudioChannel Members"

    Public Property AutomationMode() As BriteRel.iAudioChannelDefinitions.AutomationMode_Enum Implements BriteRel.iAudioChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal value As BriteRel.iAudioChannelDefinitions.AutomationMode_Enum)

        End Set
    End Property

    ''' <summary>
    ''' The aux ID is used as a channel ID to get the send's name. An index outside Sends throws.
    ''' </summary>
    Public ReadOnly Property AuxData(ByVal Index As Integer) As BriteRel.iAudioChannelDefinitions.AuxDataClass Implements BriteRel.iAudioChannel.AuxData
        Get
            Dim Cls As New BriteRel.iAudioChannelDefinitions.AuxDataClass
            With Sends(Index)
                Cls.AuxNumber = .AuxChannelNumber
                Cls.ID = .AuxID
                Cls.isPreFader = .IsPreFader
                Cls.Level = .Level
                Cls.Pan = .Pan
                Cls.Muted = .Muted
                Cls.Name = Project.AudioChannel(Cls.ID).ChannelName
            End With
            Return Cls
        End Get
    End Property

    Public Property ChannelName() As String Implements BriteRel.iAudioChannel.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal value As String)
            wChannelName = value
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    ''' <summary>
    ''' Returns the first send for this aux ID, or Nothing.
    ''' </summary>
    Public Function GetSend(ByVal AuxiliarID As Long) As SendClass
        For Each Item In Sends
            If Item.AuxID = AuxiliarID Then Return Item
        Next
        Return Nothing
    End Function

    Public Property ChannelNumber() As Integer Implements BriteRel.iAudioChannel.ChannelNumber
        Get
            Return wChannelNumber
        End Get
        Set(ByVal value As Integer)
            wChannelNumber = value
        End Set
    End Property

    Public Property Enabled() As Boolean Implements BriteRel.iAudioChannel.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property OutputDeviceID() As Int64
        Get
            Return wOutputID
        End Get
        Set(ByVal value As Int64)
            ' The engine is stalled for the whole rerouting. If the stall fails, an exception is
            ' thrown before wOutputID changes.
            Dim Result As ProjectClass.StallEngineResult
            If Project.StallEngine(Result) Then
                Dim OldValue As Int64
                OldValue = wOutputID
                wOutputID = value
                ' Only outputs without the channel-output flag are hardware outputs. If that
                ' device is no longer valid, the ID is replaced by the type flag alone plus 1.
                If (wOutputID And 281474976710656L) = 0 Then
                    Dim DevID As Int64
                    DevID = wOutputID And 17592186044415L
                    If Project_Audio.HardwareOutputIsValid(DevID) = False Then
                        Dim devType As Int64
                        devType = (wOutputID And 17592186044416L)
                        wOutputID = devType + 1
                    End If
                End If
                ' A Main fader is handled differently: channels are routed to it, and channels
                ' that used the old output are rerouted.
                If Type <> AudioChannelType.Main Then
                    'Add input to selected device
                    Project.Audio.RouteChannelToOutput(Me)
                Else
                    Project.Audio.RouteChannelsToMainFader(Me)
                    Project.Audio.ReRouteChannels(OldValue)
                End If
                Project.Audio.RouteOutputsToDevice()
                Project.ResumeEngine(Result)
            Else
                Throw New System.Exception("Set OutputDeviceID - Error suspending engine")
            End If
        End Set
    End Property
    Public Property InputDeviceID() As Int64
        Get
            Return wInputID
        End Get
        Set(ByVal value As Int64)
            ' -1 is stored without touching the engine, per the comment below.
            If value = -1 Then
                'audio engine already closed
                wInputID = value
            Else
                Dim Result As ProjectClass.StallEngineResult
                ' The engine is stalled only when the old or the new input lacks the VST
                ' instrument flag. A switch between two VST instrument inputs runs without a
                ' stall.
                If ((wInputID And 4503599627370496L) = 0) OrElse ((value And 4503599627370496L) = 0) Then
                    Project.StallEngine(Result)
                End If

                wInputID = value
                Project.Audio.ClearChannelInput(ID)
                Project.Audio.SetupChannelInput(ID)
                Project.ResumeEngine(Result)
                ' A VST instrument input may need the idle processing started.
                If (wInputID And 4503599627370496L) <> 0 Then
                    Project.StartStopIdleIfNecessary()
                End If
            End If
        End Set
    End Property
    Public Property InputDeviceVSTChannel() As Integer
        Get
            Return wInputVSTChannel
        End Get
        Set(ByVal value As Integer)
            wInputVSTChannel = value
        End Set
    End Property
    Public Property EventsColorRGB() As Integer Implements BriteRel.iAudioChannel.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal value As Integer)
            wEventsColorRGB = value
        End Set
    End Property

    Public ReadOnly Property HeightPixels() As Integer Implements BriteRel.iAudioChannel.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Public ReadOnly Property InputName() As String Implements BriteRel.iAudioChannel.InputName
        Get
            Return Project_Audio.FormatDeviceName(FullInputName)
        End Get
    End Property
    ReadOnly Property FullInputName() As String
        Get
            Dim DevID As Int64
            ' Inputs with the VST instrument flag are looked up among the project's VST
            ' instruments by their masked ID. If none matches, "-" is shown.
            If (wInputID And 4503599627370496L) > 0 Then
                For Each vstInstrument In Project.VSTi.VSTInstrumentList
                    If vstInstrument.ID = (wInputID And 17592186044415L) Then
                        Return vstInstrument.DisplayName
                    End If
                Next
            Else
                Return Project.Audio.GetInputName(wInputID)
            End If
            Return "-"
        End Get
    End Property

    Public ReadOnly Property InsertData(ByVal Index As Integer) As BriteRel.iAudioChannelDefinitions.InsertDataClass Implements BriteRel.iAudioChannel.InsertData
        Get
            Dim IEnt As New BriteRel.iAudioChannelDefinitions.InsertDataClass
            With AudioEngineChannel.FXList
                ' Only indexes above the last insert are rejected here.
                If Index > .Count - 1 Then Throw New Exception("Audiochannel::InsertData - Invalid Insert index")
                IEnt.ID = CType(.Item(Index), DataFlow_ParentClass).ObjectID
                IEnt.InsertNumber = Index
                IEnt.Bypass = .Item(Index).Bypass
                IEnt.Name = .Item(Index).DisplayName
            End With
            Return IEnt
        End Get
    End Property

    Public Property MonitorInput() As Boolean Implements BriteRel.iAudioChannel.MonitorInput
        Get
            Return wMonitorInput
        End Get
        Set(ByVal value As Boolean)
            wMonitorInput = value
            AudioEngineChannel.MonitorInput = value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property Mute() As Boolean Implements BriteRel.iAudioChannel.Mute
        Get
            Return wMute
        End Get
        Set(ByVal value As Boolean)
            wMute = value
            If Selected Then Project.ChannelsLink.PropertyChanged_NoUndo(Me, Project_ChannelsLink.PropertyID.Mute, False, True)
            Project.Util.UpdateChannelsMute(Project.IsPlaying, Project.IsRecording, Project.Settings.RecordMode)
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property

    Public ReadOnly Property OutputName() As String Implements BriteRel.iAudioChannel.OutputName
        Get
            Return Project_Audio.FormatDeviceName(FullOutputName)
        End Get
    End Property
    ReadOnly Property FullOutputName() As String
        Get
            Dim DevID As Int64
            ' A flagged output is another channel, such as a subgroup or aux, so its channel name
            ' is shown.
            If (wOutputID And 281474976710656L) > 0 Then ' Is Device Is a Channel Output
                DevID = wOutputID And 17592186044415L
                Dim chn As AudioChannel
                chn = Project.AudioChannel(DevID)
                Return chn.ChannelName
            Else
                Dim tDev As DeviceID = AE_Util.GetDeviceFromID(wOutputID And 17592186044415L)
                If tDev Is Nothing Then
                    'no output assigned
                    Return "-"
                End If
                Return Project.Audio.GetOutputName(wOutputID)
            End If
        End Get
    End Property

    Public Property Pan() As Double Implements BriteRel.iAudioChannel.Pan
        Get
            ' While the channel has pan automation, the getter reads automation instead of wPan.
            ' During playback or recording it uses the value at the playback position, otherwise
            ' point 1. The converted value is negated, so automation and wPan use opposite signs
            ' for pan.
            If pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan) Then
                Dim Automation As AutomationClass = pvGetAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
                If Project.IsPlayingOrRecording Then
                    Dim MeasurePosition As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return -1 * Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, MeasurePosition)
                Else
                    Return -1 * Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, Automation.Points(1).Value)
                End If
            Else
                Return wPan
            End If
        End Get
        Set(ByVal value As Double)
            Dim ResetProperty As Boolean = False

            ' Property_SetDefault is a sentinel that resets the value to 0. It also tells linked
            ' channels this is a reset. Any other value is clamped, for example 1.4 becomes 1.
            If value = Property_SetDefault Then
                value = 0
                ResetProperty = True
            Else
                value = GlobalDefinitions.Util.FixBound(value, -1, 1)
            End If
            AudioEngineChannel.Pan = value
            wPan = value


            If util_ChangeAutoValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, wPan) Then
                Project.RaiseEvent_UpdateEventsView(Me, ID)
            End If

            RaiseEvent UpdateProperties(Me)
            ' Linked propagation happens only from the selected channel, with undo. Mute and Solo
            ' use the NoUndo variant instead.
            If Selected Then Project.ChannelsLink.PropertyChanged(Me, Project_ChannelsLink.PropertyID.Pan, ResetProperty, False)
        End Set
    End Property

    Public Property PhaseInvert() As Boolean Implements BriteRel.iAudioChannel.PhaseInvert
        Get
            Return wPhaseInvert
        End Get
        Set(ByVal value As Boolean)
            wPhaseInvert = value
            RaiseEvent UpdateProperties(Me)
            AudioEngineChannel.PhaseInvert = value
        End Set
    End Property

    Public Property Record() As Boolean Implements BriteRel.iAudioChannel.Record
        Get
            Return wRecord
        End Get
        Set(ByVal value As Boolean)
            ' Only Input channels can be armed; arming any other type is turned into a disarm.
            If value = True And Type <> AudioChannelType.Input Then
                value = False
            End If
            ' While playing or recording, the whole setter is ignored, and the armed state does
            ' not change.
            If Project.IsPlayingOrRecording = False Then
                ' In single-input mode, the channel's input is synced to the global default input
                ' on disarm as well as on arm.
                If Project.Settings.MultipleInputs = False Then
                    'single input active
                    Dim TestInput As Int64 = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                    ' If arming finds no default input, the user is asked to choose one and the
                    ' lookup is repeated. If there is still none, the channel stays unarmed.
                    If value AndAlso TestInput = -1 Then
                        'check if there is an input selected
                        Project.RaiseEvent_AskForDefaultInput(Me.ID)
                        TestInput = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                        If TestInput = -1 Then
                            MsgBox("Please select an input using the Options->Input menu", MsgBoxStyle.Exclamation)
                            Exit Property
                        End If
                    End If
                    If Me.InputDeviceID <> TestInput Then
                        Me.InputDeviceID = TestInput
                    End If
                Else
                    ' In multiple-input mode, an input is assigned only if the channel has none.
                    ' The default input is tried first, then the first ASIO input.
                    If Me.InputDeviceID = -1 Then
                        Dim ID As Int64 = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                        If ID <> -1 Then
                            Me.InputDeviceID = ID
                        ElseIf AE.ASIOInputs.Count > 0 Then
                            Me.InputDeviceID = AE.ASIOInputs.First.ID
                        End If
                    End If
                End If
                ' Single-input mode allows one armed channel. Each other channel is disarmed
                ' through its own setter, which also syncs its input.
                If Project.Settings.MultipleInputs = False Then
                    For Each channel In Project.AudioChannels
                        If channel IsNot Me Then
                            If channel.Record Then
                                channel.Record = False
                            End If
                        End If
                    Next
                End If
                wRecord = value
                RaiseEvent UpdateProperties(Me)
                Project.StartStopIdleIfNecessary()
                ' Arming or disarming always switches the VU meter back out of always-output mode.
                VU_Meter_AlwaysOutputMode = False
            End If
        End Set
    End Property

    Event Resize(ByVal Sender As Object, ByVal IsChangingDPI As Boolean) Implements BriteRel.iAudioChannel.Resize

    ''' <summary>
    ''' Opens the editor of each insert with this ID, and needs an owner form.
    ''' </summary>
    Public Sub ShowInsertGUI(ByVal ID As Object) Implements BriteRel.iAudioChannel.ShowInsertGUI
        Dim lID As Int64
        lID = ID
        For Each obj In AudioEngineChannel.FXList
            If CType(obj, DataFlow_ParentClass).ObjectID = lID Then
                If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
                obj.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
            End If
        Next
    End Sub
    Public Property Solo() As Boolean Implements BriteRel.iAudioChannel.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal value As Boolean)
            wSolo = value
            ' Solo on a Main or SubGroup channel is passed to the channels routed into it. For a
            ' Main, these are channels sharing its masked output ID. For a SubGroup, these are
            ' channels whose masked output ID equals its own ID. The recursive set lets nested
            ' subgroups cascade.
            If Type = AudioChannelType.Main OrElse Type = AudioChannelType.SubGroup Then
                Dim destID As Int64 = ID
                If Type = AudioChannelType.Main Then destID = OutputDeviceID And 17592186044415L
                'solo slave channels
                For Each channel In Project.AudioChannels
                    If channel.ID <> ID AndAlso (channel.OutputDeviceID And 17592186044415L) = destID Then
                        channel.Solo = value
                    End If
                Next
            End If
            If Selected Then Project.ChannelsLink.PropertyChanged_NoUndo(Me, Project_ChannelsLink.PropertyID.Solo, False, True)
            Project.Util.UpdateChannelsMute(Project.IsRecording, Project.IsPlaying, Project.Settings.RecordMode)
            RaiseEvent UpdateProperties(Me)

            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property TitleColorIndex() As Integer Implements BriteRel.iAudioChannel.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal value As Integer)
            wTitleColorIndex = value
        End Set
    End Property

    Public ReadOnly Property TotalAux() As Integer Implements BriteRel.iAudioChannel.TotalAux
        Get
            Return Sends.Count
        End Get
    End Property

    Public ReadOnly Property TotalInserts() As Integer Implements BriteRel.iAudioChannel.TotalInserts
        Get
            Return AudioEngineChannel.FXList.Count
        End Get
    End Property

    Public Property Trim() As Double Implements BriteRel.iAudioChannel.Trim
        Get
            If pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Trim) Then
                Dim Automation As AutomationClass = pvGetAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Trim)
                If Project.IsPlayingOrRecording Then
                    Dim MeasurePosition As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, MeasurePosition)
                Else
                    Return Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, Automation.Points(1).Value)
                End If
            Else
                Return wTrim
            End If
        End Get
        Set(ByVal value As Double)
            ' Trim is passed through unclamped. Unlike Volume and Pan, it raises no
            ' UpdateProperties and is not sent to linked channels.
            AudioEngineChannel.Trim = value
            wTrim = value

            If util_ChangeAutoValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, wTrim) Then
                Project.RaiseEvent_UpdateEventsView(Me, ID)
            End If
        End Set
    End Property

    Public Property Volume() As Double Implements BriteRel.iAudioChannel.Volume
        Get
            If pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Volume) Then
                Dim Automation As AutomationClass = pvGetAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Volume)
                If Project.IsPlayingOrRecording Then
                    Dim MeasurePosition As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, MeasurePosition)
                Else
                    Return Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, Automation.Points(1).Value)
                End If
            Else
                Return wVolume
            End If
        End Get
        Set(ByVal value As Double)
            Dim IsResetProperty As Boolean = False

            ' Same sentinel handling as Pan. Other values are clamped to -60 to 6, for example -75
            ' becomes -60.
            If value = Property_SetDefault Then
                value = 0
                IsResetProperty = True
            Else
                value = GlobalDefinitions.Util.FixBound(value, -60, 6)
            End If

            'update engine
            AudioEngineChannel.Volume = value
            wVolume = value

            If util_ChangeAutoValue(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, wVolume) Then
                Project.RaiseEvent_UpdateEventsView(Me, ID)
            End If

            RaiseEvent UpdateProperties(Me)
            If Selected Then Project.ChannelsLink.PropertyChanged(Me, Project_ChannelsLink.PropertyID.Volume, IsResetProperty, False)
        End Set
    End Property


    Private Function pvHasAutomation(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Boolean
        For Each Item In Automation
            If Item.AutomationType = AutomationType Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing if there is no automation of this type. Callers check pvHasAutomation first.
    ''' </summary>
    Private Function pvGetAutomation(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As AutomationClass
        For Each Item In Automation
            If Item.AutomationType = AutomationType Then Return Item
        Next
        Return Nothing
    End Function

    Public Function ChangeAuxSettings(ByVal AuxID As Object, ByVal NewData As BriteRel.iAudioChannelDefinitions.AuxDataClass) As Boolean Implements BriteRel.iAudioChannel.ChangeAuxSettings
        Dim LID As Int64
        Dim ASend As SendClass
        Dim AConn As AudioEngine.InternalConnector
        LID = AuxID
        ASend = Nothing
        ' A send is found by aux ID. If none matches, nothing is changed.
        For N As Integer = 0 To Sends.Count - 1
            ASend = Sends.Item(N)
            If ASend.AuxID = LID Then Exit For
            ASend = Nothing
        Next
        If Not (ASend Is Nothing) Then
            AConn = Project.Audio.GetAuxiliarConnector(Me, LID, False)
            ASend.Level = NewData.Level
            ASend.Pan = NewData.Pan
            ASend.Muted = NewData.Muted
            ' The send record and the engine connector are kept in step; the connector's Trim
            ' takes the send level.
            AConn.Muted = NewData.Muted
            AConn.Trim = ASend.Level
            AConn.Pan = NewData.Pan

            ' Switching between pre-fader and post-fader rewires the connector's input under its
            ' lock. The pre-fader tap or the channel output is used.
            If ASend.IsPreFader <> NewData.isPreFader Then
                AConn.LockChannel()
                ASend.IsPreFader = NewData.isPreFader
                If (ASend.IsPreFader) Then
                    AConn.InputObj = AudioEngineChannel.Out_PreFader
                Else
                    AConn.InputObj = AudioEngineChannel
                End If
                AConn.UnlockChannel()
            End If
        End If
    End Function

    Public Function ShowInputDeviceMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements BriteRel.iAudioChannel.ShowInputDeviceMenu
        ' Device changes are blocked while recording.
        If Project.IsRecording Then Return False
        Dim retVal As Int64
        retVal = Project.Audio.ShowInputDevicesMenu(wInputID, wInputVSTChannel, OwnerCtrl, X, Y)
        ' -1 means the menu was closed without a choice.
        If retVal <> -1 Then
            InputDeviceID = retVal
            Return True
        End If
        Return False
    End Function

    Public Function ShowOutputDeviceMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements BriteRel.iAudioChannel.ShowOutputDeviceMenu
        If Project.IsRecording Then Return False

        Dim retval As Int64 = Project.Audio.ShowOutputDevicesMenu(wOutputID, OwnerCtrl, X, Y, Type = AudioChannelType.Main, Type <> AudioChannelType.Input)
        If retval <> -1 Then
            If Type = AudioChannelType.Main Then
                ' Two Main faders may not share one output. This is checked before the value is
                ' assigned, so a rejected choice leaves the routing unchanged.
                If Project.Audio.ValidMainFaderOutput(retval) = False Then
                    MsgBox("Selected output already has a Main fader assigned to it", MsgBoxStyle.OkOnly, "Easy audio mixer")
                    Return False
                End If
            End If
            OutputDeviceID = retval
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when no send has this aux ID. Otherwise it uses the index overload.
    ''' </summary>
    Public ReadOnly Property AuxData(ByVal ID As Object) As BriteRel.iAudioChannelDefinitions.AuxDataClass Implements BriteRel.iAudioChannel.AuxData
        Get
            Dim LID As Int64
            Dim ASend As SendClass
            LID = ID
            For N As Integer = 0 To Sends.Count - 1
                ASend = Sends.Item(N)
                If ASend.AuxID = LID Then Return AuxData(N)
            Next
            Return Nothing
        End Get
    End Property

    Public Function ChangeInsertSettings(ByVal InsertList As List(Of BriteRel.iAudioChannelDefinitions.InsertDataClass)) As Boolean Implements BriteRel.iAudioChannel.ChangeInsertSettings
        Dim VstObj As AudioEngine.VSTFx
        Dim NewFXList As New List(Of AudioEngine.VSTFx)
        ' The array has Count + 1 slots, since a VB upper bound is inclusive. Each InsertNumber
        ' must be between 0 and Count. If two entries share a number, the later one wins.
        Dim VSTList() As AudioEngine.VSTFx = New AudioEngine.VSTFx(AudioEngineChannel.FXList.Count) {}

        For Each inst In InsertList
            VstObj = Nothing
            For Each item In AudioEngineChannel.FXList
                If CType(item, DataFlow_ParentClass).ObjectID = inst.ID Then
                    VstObj = item
                    Exit For
                End If
            Next
            If VstObj IsNot Nothing Then
                VSTList(inst.InsertNumber) = VstObj
                VstObj.Bypass = inst.Bypass
            End If
        Next
        ' Empty slots are skipped, so gaps close up. An insert that is missing from InsertList, or
        ' whose ID does not match, is left out of the new list.
        For N As Integer = 0 To AudioEngineChannel.FXList.Count
            If VSTList(N) IsNot Nothing Then NewFXList.Add(VSTList(N))
        Next



        ' The new list is swapped in under the channel lock, so the engine never sees a half-built
        ' chain.
        AudioEngineChannel.LockChannel()
        AudioEngineChannel.FXList = NewFXList
        AudioEngineChannel.UnlockChannel()
        Return True
    End Function

    Shared Sub New()
        InsertContextMenu = New System.Windows.Forms.ContextMenu
        InsertContextMenu.MenuItems.Add("Bypass", AddressOf InsertContextMenu_Click)
        InsertContextMenu.MenuItems.Add("-", AddressOf InsertContextMenu_Click)
        InsertContextMenu.MenuItems.Add("Remove", AddressOf InsertContextMenu_Click)
    End Sub

    Private Shared Sub InsertContextMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Item As System.Windows.Forms.MenuItem = CType(sender, System.Windows.Forms.MenuItem)
        ' A menu item's Tag, when set, is used instead of its visible text as the answer.
        If Item.Tag Is Nothing Then
            InsertContextMenuAnswer = Item.Text
        Else
            InsertContextMenuAnswer = CStr(Item.Tag)
        End If
    End Sub

    Public Sub ShowInsertContextMenu(ByVal ID As Object, ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) Implements BriteRel.iAudioChannel.ShowInsertContextMenu
        Dim VstObj As AudioEngine.VSTFx
        InsertContextMenuAnswer = ""
        ' The answer goes through a Shared field that the click handler sets. It is cleared first
        ' so an answer from an earlier menu cannot be acted on again. DoEvents lets a pending
        ' click be handled before the answer is read.
        InsertContextMenu.Show(OwnerCtrl, New Point(X, Y))
        Application.DoEvents()
        If InsertContextMenuAnswer <> "" Then
            Select Case LCase(InsertContextMenuAnswer)
                Case "remove"
                    Me.RemoveInsert(ID)
                    RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, Me.ID, Nothing)
                Case "bypass"
                    'get vst 
                    VstObj = Project.Util.GetChannelVST(Me, CLng(ID))
                    If VstObj IsNot Nothing Then
                        VstObj.Bypass = Not VstObj.Bypass
                    End If


            End Select
        End If

    End Sub
    Public Sub RemoveInsert(ByVal ID As Object)
        Dim RemState As UndoState.FxListPlusVSTData
        Dim FxTemplate As UndoState.ChannelFxTemplate

        ' The undo state, with plug-in data and the FX template, is saved before anything is
        ' removed. This happens even if no insert has the given ID.
        Dim Undo As New UndoClass("remove insert", Me.ID, UndoState.UndoStateTypeENUM.FxList, UndoClass.InternalType.None)
        RemState = New UndoState.FxListPlusVSTData
        RemState.ChannelID = Me.ID
        RemState.UndoFolder = Project.Paths.UndoPath
        RemState.UndoType = UndoState.UndoStateTypeENUM.FxList
        RemState.SaveState(Project, Me.ID)
        FxTemplate = New UndoState.ChannelFxTemplate
        FxTemplate.SaveState(Project, Me.ID)
        Undo.States.Add(RemState)
        Undo.States.Add(FxTemplate)
        Project.Undo.AddUndo(Undo)

        For Each item In AudioEngineChannel.FXList
            If CType(item, DataFlow_ParentClass).ObjectID = ID Then
                ' The insert leaves the list under the lock and is freed only after that.
                AudioEngineChannel.LockChannel()
                AudioEngineChannel.FXList.Remove(item)
                AudioEngineChannel.UnlockChannel()
                item.Free(False)
                Exit For
            End If
        Next
        RaiseEvent UpdateAllInserts(Me)
    End Sub
    Public Sub Util_RemoveVSTofType(ByVal dllName As String)
        Dim removevst As Boolean = False

' Scans again from the start after every removal, because the list was changed during the For
' Each. The path comparison ignores case, so every insert from the same DLL is removed.
restart:
        For Each item In AudioEngineChannel.FXList
            If StrComp(item.Info.dllPath, dllName, CompareMethod.Text) = 0 Then
                AudioEngineChannel.LockChannel()
                AudioEngineChannel.FXList.Remove(item)
                AudioEngineChannel.UnlockChannel()
                item.Free(False)
                removevst = True
                GoTo restart
            End If
        Next
        If removevst Then RaiseEvent UpdateAllInserts(Me)
    End Sub
    Private Function Util_CopyVST(ByVal SrcChnID As Long, ByVal SrcVstID As Long) As Boolean
        Dim CopyChn As AudioChannel = Project.AudioChannel(SrcChnID)
        Dim CopyObj As VSTFx = Project.Util.GetChannelVST(CopyChn, SrcVstID)
        Dim dllPath As String = CopyObj.Info.dllPath
        ' The source program goes through a temp file with a fixed name, which is overwritten on
        ' every copy.
        Dim TempPath As String = Project.Paths.GetTempPath & "\Copyvst.dat"
        If CopyObj.Program_SaveToFile(TempPath) = False Then
            Return False
        End If
        Dim NewInsert As AudioEngine.VSTFx = VSTManager.Manager.GetVSTObj(dllPath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
        If NewInsert.LoadVST(dllPath, Project.GetHashCode) Then
            AddVstToChannel(NewInsert, dllPath, False)
            ' A failed program load only shows a message. The insert stays added and True is
            ' returned.
            If (NewInsert.Program_LoadFromFile(TempPath) = False) Then
                MsgBox("Error loading vst status: " & vbCrLf & dllPath)
            End If
        Else
            MsgBox("Error loading vst: " & vbCrLf & dllPath)
            Return False
        End If
        Return True
    End Function

    Public Sub ShowInsertWorkAreaContextMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) Implements BriteRel.iAudioChannel.ShowInsertWorkAreaContextMenu
        Dim Ret As String = VSTUtil.ShowVSTFxMenu(OwnerCtrl, X, Y, Me.Project, ID)
        If Ret <> "" Then
            ' The last colon-separated field names the source. "copyall" gives a channel ID and
            ' copies the whole FX chain through a temp folder. "copy" gives "channelID-vstID" for
            ' one insert. Any other answer is the plug-in DLL path.
            If Ret.Contains(":copy:") Or Ret.Contains(":copyall:") Then
                Dim Data() As String
                Dim ToCopy As String
                Data = Split(Ret, ":")
                ToCopy = Data(Data.GetUpperBound(0))
                If Ret.Contains(":copyall:") Then
                    Dim td As String = Project.Paths.GetTempPath
                    If td = "" Then
                        MsgBox("Error copying inserts. Can't create temp folder", MsgBoxStyle.Exclamation)
                        Exit Sub
                    End If
                    td &= "\copyFX"
                    If Project.Util.SaveChannelFX(ToCopy, td) AndAlso Project.Util.LoadChannelFX(ID, td) Then
                        RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                    Else
                        MsgBox("Error copying inserts")
                    End If
                Else
                    Dim Info() As String = Split(ToCopy, "-")
                    If Util_CopyVST(CLng(Info(0)), CLng(Info(1))) Then
                        RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                    End If
                End If
            Else
                Dim vst As VSTFx
                vst = VSTManager.Manager.GetVSTObj(Ret, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                If vst.LoadVST(Ret, Project.GetHashCode) Then
                    ' Any DataStoreMode other than 100 stores plug-in data as well. ForceUndo
                    ' skips the ShouldAddUndo check.
                    SaveUndoState("Add " & BriteRel.Settings.InsertCaption, BriteRel.UndoStateTypeENUM.Insert, 0, 101, True)

                    AddVstToChannel(vst, Ret, True)
                    RaiseEvent UpdateAllInserts(Me)

                    RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                Else
                    MsgBox("Error loading vst: " & vbCrLf & Ret, MsgBoxStyle.Critical, "Error")
                End If
            End If
        End If
    End Sub


    Public Sub AddVstToChannel(ByVal vst As AudioEngine.VSTFx, ByVal vstPath As String, ByVal ShowEditor As Boolean)
        Dim VstEnt As GlobalDefinitions.Vsts.VstInfo
        VstEnt = VSTManager.Manager.GetVstInfo(vstPath)
        vst.workMode = AudioEngine.VSTFx.workMode_Enum.VSTi
        ' While the engine runs, the insert is wired to the channel and initialized before it
        ' joins the list, all under the lock. When the engine is stopped, it is only added.
        If Project.AudioEngineOBJ.IsRunning Then
            AudioEngineChannel.LockChannel()
            vst.InputObj = AudioEngineChannel
            vst.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
            AudioEngineChannel.FXList.Add(vst)
            AudioEngineChannel.UnlockChannel()
        Else
            AudioEngineChannel.FXList.Add(vst)
        End If

        vst.DisplayName = VstEnt.DisplayName
        VSTManager.Manager.SetupVSTPresetsPath(vst, VstEnt)
        If ShowEditor Then
            ' Opening an editor requires an owner form. Without one, an exception is thrown after
            ' the insert has already been added.
            If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            vst.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
        End If

        util_AddVstEvents(vst)
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    ''' <summary>
    ''' Each call adds another handler. AddVstToChannel already calls this, so a second call for the
    ''' same insert would double the UpdateInsert events.
    ''' </summary>
    Public Sub util_AddVstEvents(ByVal vst As AudioEngine.VSTFx)
        AddHandler vst.BypassChanged, AddressOf evVST_BypassChanged
    End Sub
    Private Sub evVST_BypassChanged(ByVal Sender As VSTFx)
        RaiseEvent UpdateInsert(Me, CType(Sender, DataFlow_ParentClass).ObjectID)
    End Sub

    Public Function util_GetVSTByName(ByVal DllName As String) As AudioEngine.VSTFx
        For Each item In AudioEngineChannel.FXList
            If StrComp(item.Info.dllPath, DllName, CompareMethod.Text) = 0 Then Return item
        Next
        Return Nothing
    End Function

#End Region

#Region "Audio Channel Data"
    Public Sub New(ByVal Project As ProjectClass)
        Me.Project = Project
        ' The channel ID comes from the project's ID counter.
        Me.ID = Project.IDCounter
        AudioEngineEvents = New AudioEngine.AudioEventsData(AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)

        Me.wEventsColorRGB = GlobalDefinitions.Util.AddRGB(Color.DodgerBlue, 0, -10, -30).ToArgb()
    End Sub
    ''' <summary>
    ''' -1 means no input or output is assigned.
    ''' </summary>
    Dim wInputID As Int64 = -1
    Dim wInputVSTChannel As Int32 = 0
    Dim wOutputID As Int64 = -1
    Dim wAutomationMode As iAudioChannelDefinitions.AutomationMode_Enum = CType(0, iAudioChannelDefinitions.AutomationMode_Enum)


    Dim wEventsColorRGB As Int32 = 1

    Dim wTitleColorIndex As Int32 = 1
    Dim wHeightPixels As Int32 = BriteRel.DPI.ScaleY(100)

    Public Property ShowInput() As Boolean Implements BriteRel.iAudioChannel.ShowInput
        Get
            ' The input is shown only when the record button is shown. Music channels never show
            ' it.
            Return wShowInput And ShowRecordButton
        End Get
        Set(ByVal value As Boolean)
            wShowInput = value
        End Set
    End Property
    Public Property ShowRecordButton() As Boolean Implements BriteRel.iAudioChannel.ShowRecordButton
        Get
            If IsMusicChannel Then Return False
            Return wShowRecordButton
        End Get
        Set(ByVal value As Boolean)
            wShowRecordButton = value
        End Set
    End Property
    Public Overrides ReadOnly Property EventsObj() As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

#End Region

#Region "Audio Channel Functions"
    Public Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer)
        Project.Audio.AuxWorkAreaContextMenuAnswer = ""
        Project.Audio.ShowAuxWorkAreaContextMenu(OwnerCtrl, X, Y)
        Application.DoEvents()
        If Project.Audio.AuxWorkAreaContextMenuAnswer <> "" Then
            ' The chosen aux ID is converted from the menu's string answer. Sends are kept sorted.
            ' The connector is requested after the send is in the list.
            Dim Aux As New SendClass(Me.Project)
            Aux.AuxID = Project.Audio.AuxWorkAreaContextMenuAnswer
            Sends.Add(Aux)
            Sends.Sort()
            RaiseEvent UpdateAllAux(Me)

            Project.Audio.GetAuxiliarConnector(Me, Aux.AuxID, True)
        End If
    End Sub

    Public Property Selected() As Boolean Implements BriteRel.iAudioChannel.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            ' Redraw and ChannelSelected fire only on an actual change.
            If wSelected <> value Then
                wSelected = value
                Project.RaiseEvent_RedrawTrackController(Me, ID)
                RaiseEvent ChannelSelected(ID)
            End If
        End Set
    End Property

    Public Sub RaiseEvent_UpdateProperties() Implements BriteRel.iAudioChannel.RaiseEvent_UpdateProperties
        RaiseEvent UpdateProperties(Me)
    End Sub
    Public Sub RaiseEvent_UpdateAllAux() Implements BriteRel.iAudioChannel.RaiseEvent_UpdateAllAux
        RaiseEvent UpdateAllAux(Me)
    End Sub
    Public Sub RaiseEvent_UpdateAllInserts() Implements BriteRel.iAudioChannel.RaiseEvent_UpdateAllInserts
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub RaiseEvent_StartPlayback() Implements BriteRel.iAudioChannel.RaiseEvent_StartPlayback
        RaiseEvent StartPlayback()
    End Sub
    Public Sub RaiseEvent_StopPlayback() Implements BriteRel.iAudioChannel.RaiseEvent_StopPlayback
        RaiseEvent StopPlayback()
    End Sub

    Public Sub SaveUndoState(ByVal Title As String, ByVal UndoType As BriteRel.UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
        ' ForceUndo bypasses ShouldAddUndo. For CH_Properties, an undo entry is still added, with
        ' no states in it.
        If ForceUndo OrElse Project.Undo.ShouldAddUndo(ID, UndoType, TypeID) Then
            Dim Undo As New UndoClass(Title, ID, UndoType, TypeID)
            Select Case UndoType
                Case BriteRel.UndoStateTypeENUM.Signal
                    Dim U As New UndoState.ChannelSignalSettings
                    U.SaveState(Project, ID)
                    Undo.States.Add(U)
                Case BriteRel.UndoStateTypeENUM.CH_Properties

                Case BriteRel.UndoStateTypeENUM.Insert
                    ' Mode 100 stores only the FX list. Every other mode also stores plug-in data.
                    ' The FX template is saved in both cases.
                    If DataStoreMode = 100 Then
                        Dim U As New UndoState.FxList
                        U.ChannelID = ID
                        U.UndoType = UndoState.UndoStateTypeENUM.FxList
                        U.SaveState(Project, ID)
                        Undo.States.Add(U)
                    Else
                        Dim U As New UndoState.FxListPlusVSTData
                        U.UndoFolder = Project.Paths.UndoPath
                        U.ChannelID = ID
                        U.UndoType = UndoState.UndoStateTypeENUM.FxList
                        U.SaveState(Project, ID)
                        Undo.States.Add(U)
                    End If
                    '*********SAVE TEMPLATE
                    Dim FxTemplate As New UndoState.ChannelFxTemplate
                    FxTemplate.SaveState(Project, ID)
                    Undo.States.Add(FxTemplate)
            End Select
            Project.Undo.AddUndo(Undo)
        End If
    End Sub


    Public ReadOnly Property ShowAutomationButton() As Boolean Implements BriteRel.iAudioChannel.ShowAutomationButton
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ShowPhaseButton() As Boolean Implements BriteRel.iAudioChannel.ShowPhaseButton
        Get
            Return False
        End Get
    End Property

    Public Property EditMode() As Definitions.EditModeENUM Implements BriteRel.iAudioChannel.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal value As Definitions.EditModeENUM)
            wEditMode = value
        End Set

    End Property
    Public ReadOnly Property AutomationInfo() As iAutomation Implements BriteRel.iAudioChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property

    Public Sub ClearChannelSelection() Implements BriteRel.iAudioChannel.ClearChannelSelection

        Project.Util.ClearChannelSelection()
    End Sub
    Public Sub TitleBarDoubleClick() Implements BriteRel.iAudioChannel.TitleBarDoubleClick
        Dim NewLabel As String
        ' Cancel or an empty entry leaves the name unchanged. Undo is saved before the rename.
        NewLabel = InputBox("New Name", "Change track name", ChannelName)
        If NewLabel <> "" Then
            Dim Undo As New UndoClass("change track name", Me.ID, UndoState.UndoStateTypeENUM.ChannelSettings, UndoClass.InternalType.None)
            Dim cp As New UndoState.ChannelPropertiesChange
            cp.SaveState(Project, Me.ID)
            Undo.States.Add(cp)
            Project.Undo.AddUndo(Undo)

            ChannelName = NewLabel
            Project.RaiseEvent_RedrawTrackController(Me, ID)
        End If
    End Sub
    Public Sub TitleBarRightClick() Implements BriteRel.iAudioChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)
    End Sub

    Public Property VoiceRemoval() As Double Implements BriteRel.iAudioChannel.VoiceRemoval
        Get
            Return AudioEngineChannel.VoiceRemoval
        End Get
        Set(ByVal value As Double)
            ' Voice removal is kept only in the engine channel and clamped to 0 to 1, for example
            ' 1.2 becomes 1.
            AudioEngineChannel.VoiceRemoval = GlobalDefinitions.Util.FixBound(value, 0, 1)
        End Set
    End Property
    Event Update(ByVal Sender As Object) Implements BriteRel.iAudioChannel.Update
    Event UpdateVUMeterMode(ByVal Sender As Object) Implements BriteRel.iAudioChannel.UpdateVUMeterMode

    Public Property VU_Meter_AlwaysOutputMode() As Boolean Implements BriteRel.iAudioChannel.VU_Meter_AlwaysOutputMode
        Get
            Return wVUMeterAlwaysOutput
        End Get
        Set(ByVal value As Boolean)
            wVUMeterAlwaysOutput = value
            RaiseEvent UpdateVUMeterMode(Me)
        End Set
    End Property
    Public Property Visible() As Boolean Implements BriteRel.iAudioChannel.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal value As Boolean)
            wVisible = value
        End Set
    End Property
    Public ReadOnly Property iID() As Long Implements BriteRel.iAudioChannel.iID
        Get
            Return ID
        End Get
    End Property
    Public Property Title() As String Implements BriteRel.iAudioChannel.Title
        Get
            Return ChannelName
        End Get
        Set(value As String)
            ChannelName = value
        End Set
    End Property

    ''' <summary>
    ''' Ignored during playback or recording. It writes only the backing field and raises
    ''' UpdateProperties, so the setter's automation write and engine update do not run again.
    ''' </summary>
    Public Overrides Sub AutomationFistPointChanged(AutoType As Integer, ControllerN As Integer, NewValue As Double)
        If Project.IsPlayingOrRecording Then Exit Sub
        Dim RealValue As Double


        Select Case CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                RealValue = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wVolume = RealValue
                RaiseEvent UpdateProperties(Me)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                RealValue = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wTrim = RealValue
                RaiseEvent UpdateProperties(Me)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                RealValue = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wPan = RealValue
                RaiseEvent UpdateProperties(Me)
        End Select


    End Sub

    ''' <summary>
    ''' Writes a new value into this channel's automation for the given type, if the channel has
    ''' one. Point 1 holds the current value. Returns True when automation was changed, so the
    ''' caller can refresh the events view. It assumes the automation has at least two points.
    ''' </summary>
    Private Function util_ChangeAutoValue(ByVal AutoType As AudioEngine.AutomationClass.AutomationType_ENUM, ByVal NewValue As Double) As Boolean
        Dim auto As AudioEngine.AutomationClass
        For Each Item In Automation
            If Item.AutomationType = AutoType Then
                auto = Item
                Exit For
            End If
        Next
        If auto IsNot Nothing Then
            Dim LastValue As Double
            LastValue = auto.Points(1).Value
            Dim LastIndex As Integer = 0
            If auto.Points.Count > 2 Then LastIndex = 2

            'change current value
            auto.Points(1).Value = Project.Edit.Automation.Audio_ValueToAutomation(AutoType, NewValue)
            'update last point if needed
            If auto.Points(LastIndex).Value = LastValue AndAlso LastIndex = 0 Then auto.Points(LastIndex).Value = auto.Points(1).Value
            Return True
        End If
        Return False
    End Function
    Public Overloads ReadOnly Property Controller() As BriteRel.AudioChannelController Implements BriteRel.iAudioChannel.Controller
        Get
            Dim ControllerObj As BriteRel.AudioChannelController
            ' A handler is expected to fill ControllerObj. With no handler, Nothing is returned.
            RaiseEvent GetControllerOBJ(ControllerObj)
            Return ControllerObj
        End Get
    End Property

    Public ReadOnly Property Value_SetDefault As Double Implements BriteRel.iAudioChannel.Value_SetDefault
        Get
            Return Property_SetDefault
        End Get
    End Property

    Private ReadOnly Property iAudioChannel_ID As Long Implements BriteRel.iAudioChannel.ID
        Get
            Return ID
        End Get
    End Property
#End Region

End Class
