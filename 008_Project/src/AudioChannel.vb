' Wraps an audio-engine channel as a mixer strip that the user interface can drive: properties
' such as Volume, Pan, Trim, Solo, Mute, Record and the input and output device IDs are kept in
' backing fields, pushed to AudioEngineChannel and reported back through the UpdateProperties,
' UpdateAllInserts and UpdateAllAux events. Insert effects live in AudioEngineChannel.FXList, and
' auxiliary sends live in Sends. The engine-side connectors for those sends come from
' Project.Audio. Changes that alter what the audio thread reads are made between LockChannel and
' UnlockChannel, or between Project.StallEngine and Project.ResumeEngine. When an automation lane
' exists for Volume, Pan or Trim, the getters read it instead of the backing field and the setters
' also write its editable point. AudioEngineChannel must be assigned before most members are used,
' because they dereference it without checking.
Option Explicit On
Imports AudioEngine.DeviceID
Imports BriteRel
Imports AudioEngine
Imports GlobalDefinitions
Imports Project.VstInstruments
Imports VSTManager
Public Class AudioChannel
    Inherits ChannelParentClass
    Implements iAudioChannel
    Implements iChannelCommonProperties
    ''' <summary>
    ''' Private and raised only by the Controller property, so that whoever handles it can supply
    ''' the strip's controller object.
    ''' </summary>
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
    Public Event Resize As BriteRel.iAudioChannel.ResizeEventHandler Implements BriteRel.iAudioChannel.Resize

    ''' <summary>
    ''' Only stores the value; no event is raised, so a redraw is left to the caller.
    ''' </summary>
    Public Sub SetHeight(NewHeight As Integer) Implements iChannelCommonProperties.SetHeight
        wHeightPixels = NewHeight
    End Sub

    ''' <summary>
    ''' Shared by every channel instance, so only one insert menu can be pending at a time; the
    ''' answer is left in InsertContextMenuAnswer for ShowInsertContextMenu to read.
    ''' </summary>
    Private Shared InsertContextMenu As ContextMenu
    Private Shared InsertContextMenuAnswer As String
    ''' <summary>
    ''' Prefers the item's Tag over its caption. The three items added in the shared constructor
    ''' have no Tag, so their captions "Bypass", "-" and "Remove" become the answer.
    ''' </summary>
    Private Shared Sub InsertContextMenu_Click(sender As Object, e As System.EventArgs)
        Dim MI As MenuItem = CType(sender, MenuItem)
        If MI.Tag Is Nothing Then
            InsertContextMenuAnswer = MI.Text
        Else
            InsertContextMenuAnswer = CStr(MI.Tag)
        End If
    End Sub
    ''' <summary>
    ''' Builds the shared insert menu once per type. The "-" caption makes the middle entry a
    ''' separator.
    ''' </summary>
    Shared Sub New()
        InsertContextMenu = New ContextMenu
        InsertContextMenu.MenuItems.Add("Bypass", AddressOf InsertContextMenu_Click)
        InsertContextMenu.MenuItems.Add("-", AddressOf InsertContextMenu_Click)
        InsertContextMenu.MenuItems.Add("Remove", AddressOf InsertContextMenu_Click)
    End Sub

    ''' <summary>
    ''' Automation helper bound to this channel, exposed through AutomationInfo.
    ''' </summary>
    Private iAutomationOBJ As iAutomation = New AudioChannel_iAutomation(Me)
    ''' <summary>
    ''' Replaced by the engine channel's own list when AudioEngineChannel is assigned, so the
    ''' instance created here only serves until then.
    ''' </summary>
    Public Automation As List(Of AudioEngine.AutomationClass) = New List(Of AudioEngine.AutomationClass)
    ''' <summary>
    ''' Re-sorted after each add in ShowAuxWorkAreaContextMenu; AuxData(Index) and ChangeAuxSettings
    ''' index and scan it directly.
    ''' </summary>
    Public Sends As List(Of SendClass) = New List(Of SendClass)

    Public Project As ProjectClass
    ''' <summary>
    ''' Taken from Project.IDCounter in New; loading a project writes the saved ID back.
    ''' </summary>
    Public ID As Long
    Public IsMusicChannel As Boolean
    Public IsVideoAudio As Boolean
    ''' <summary>
    ''' RecorderID of the FileWriter that records this channel's input.
    ''' </summary>
    Public FileWriterID As Long
    Public FxTemplate As String
    ''' <summary>
    ''' Outside every valid volume and pan range, so the setters can tell a reset request from a value.
    ''' </summary>
    Private Const Property_SetDefault As Double = -1.0E+30
    Private wAudioEngineChannel As AudioEngine.AudioChannel
    ''' <summary>
    ''' Setting it makes Automation the engine channel's own list, so what Automation_Add and
    ''' Automation_Remove do on the engine channel shows in Automation.
    ''' </summary>
    Public Property AudioEngineChannel As AudioEngine.AudioChannel
        Get
            Return wAudioEngineChannel
        End Get
        Set(value As AudioEngine.AudioChannel)
            wAudioEngineChannel = value
            Automation = value.AutomationObjs
        End Set
    End Property

#Region "Enumerations"
    Public Enum AudioChannelType
        Input
        Main
        SubGroup
        Aux
    End Enum
#End Region
#Region "Public Properties"
    Private wType As AudioChannelType

    ''' <summary>
    ''' Switching to any type other than Input also clears ShowRecordButton. Switching back to Input
    ''' does not set it again.
    ''' </summary>
    Public Property Type() As AudioChannelType
        Get
            Return wType
        End Get
        Set(ByVal value As AudioChannelType)
            wType = value
            If value <> AudioChannelType.Input Then
                ShowRecordButton = False
            End If
        End Set
    End Property

    Public Property AutomationMode As iAudioChannelDefinitions.AutomationMode_Enum Implements iAudioChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal value As iAudioChannelDefinitions.AutomationMode_Enum)
        End Set
    End Property

    ''' <summary>
    ''' Builds a snapshot of the insert at Index in FXList. An Index past the end raises the custom
    ''' exception, while a negative Index fails inside the list itself.
    ''' </summary>
    Public ReadOnly Property InsertData(ByVal Index As Integer) As BriteRel.iAudioChannelDefinitions.InsertDataClass Implements BriteRel.iAudioChannel.InsertData
        Get
            Dim IEnt As New BriteRel.iAudioChannelDefinitions.InsertDataClass
            With AudioEngineChannel.FXList
                If Index > .Count - 1 Then Throw New Exception("Audiochannel::InsertData - Invalid Insert index")
                IEnt.ID = CType(.Item(Index), DataFlow_ParentClass).ObjectID
                IEnt.InsertNumber = Index
                IEnt.Bypass = .Item(Index).Bypass
                IEnt.Name = .Item(Index).DisplayName
            End With
            Return IEnt
        End Get
    End Property

    ''' <summary>
    ''' Index is a position in Sends, not an aux ID. The display name is looked up from the project
    ''' channel whose ID the send targets.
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

    ''' <summary>
    ''' Linear search of Sends by aux ID. The Object argument is converted implicitly to Int64, and
    ''' Nothing is returned when no send targets that aux.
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

    Private wChannelName As String = "Channel X"
    ''' <summary>
    ''' Setting the name raises UpdateTitleBar; Title reads and writes through this property.
    ''' </summary>
    Public Property ChannelName As String Implements iAudioChannel.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal value As String)
            wChannelName = value
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    ''' <summary>
    ''' Returns the first send whose AuxID matches, or Nothing.
    ''' </summary>
    Public Function GetSend(AuxiliarID As Long) As SendClass
        For Each s As SendClass In Sends
            If s.AuxID = AuxiliarID Then Return s
        Next
        Return Nothing
    End Function

    Private wChannelNumber As Integer
    Public Property ChannelNumber As Integer Implements iAudioChannel.ChannelNumber
        Get
            Return wChannelNumber
        End Get
        Set(ByVal value As Integer)
            wChannelNumber = value
        End Set
    End Property

    Private wEnabled As Boolean = True
    Public Property Enabled() As Boolean Implements BriteRel.iAudioChannel.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Starts at -1, which FullOutputName shows as "-". When the flag masked in FullOutputName is
    ''' set, the low bits hold a project channel ID; otherwise they hold a device ID.
    ''' </summary>
    Private wOutputID As Long = -1
    Public Property OutputDeviceID() As Int64
        Get
            Return wOutputID
        End Get
        Set(ByVal value As Int64)
            ' The whole change happens with the engine stalled. If StallEngine fails, the
            ' exception is thrown before wOutputID is touched.
            Dim Result As ProjectClass.StallEngineResult
            If Project.StallEngine(Result) Then
                Dim OldValue As Int64
                OldValue = wOutputID
                wOutputID = value
                ' Only device targets are validated; a target that is a channel is kept as given.
                If (wOutputID And 281474976710656L) = 0 Then
                    Dim DevID As Int64
                    DevID = wOutputID And 17592186044415L
                    If Project_Audio.HardwareOutputIsValid(DevID) = False Then
                        Dim devType As Int64
                        ' An unknown hardware device is replaced by the value masked by the second
                        ' constant plus one, so the channel still points at a device rather than
                        ' at one that no longer exists.
                        devType = (wOutputID And 17592186044416L)
                        wOutputID = devType + 1
                    End If
                End If
                ' A non-Main channel is routed into its chosen target. A Main fader instead
                ' collects the channels feeding it, and the channels that were routed through its
                ' old output are rerouted.
                If Type <> AudioChannelType.Main Then
                    'Add input to selected device
                    Project.Audio.RouteChannelToOutput(Me)
                Else
                    Project.Audio.RouteChannelsToMainFader(Me)
                    Project.Audio.ReRouteChannels(OldValue)
                End If
                ' Device outputs are rebuilt after any routing change, before the engine resumes.
                Project.Audio.RouteOutputsToDevice()
                Project.ResumeEngine(Result)
            Else
                Throw New System.Exception("Set OutputDeviceID - Error suspending engine")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The flag tested with 4503599627370496L marks an input that FullInputName resolves through
    ''' the VST instrument list, using the low bits as the instrument ID.
    ''' </summary>
    Private wInputID As Long = -1
    Private wInputVSTChannel As Integer = 0
    Public Property InputDeviceID() As Int64
        Get
            Return wInputID
        End Get
        Set(ByVal value As Int64)
            ' -1 is stored without touching the engine, so it can be set while the engine is
            ' already closed.
            If value = -1 Then
                'audio engine already closed
                wInputID = value
            Else
                Dim Result As ProjectClass.StallEngineResult
                ' The engine is stalled unless both the old and the new ID carry the flag. When
                ' both carry it, Result keeps its default value when it is passed to ResumeEngine.
                If ((wInputID And 4503599627370496L) = 0) OrElse ((value And 4503599627370496L) = 0) Then
                    Project.StallEngine(Result)
                End If

                ' The new ID must be stored before SetupChannelInput, which is passed only the
                ' channel ID.
                wInputID = value
                Project.Audio.ClearChannelInput(ID)
                Project.Audio.SetupChannelInput(ID)
                Project.ResumeEngine(Result)
                ' Inputs that carry the flag also make the project recheck whether its idle
                ' processing must run.
                If (wInputID And 4503599627370496L) <> 0 Then
                    Project.StartStopIdleIfNecessary()
                End If
            End If
        End Set
    End Property

    Public Property InputDeviceVSTChannel As Integer
        Get
            Return wInputVSTChannel
        End Get
        Set(value As Integer)
            wInputVSTChannel = value
        End Set
    End Property

    ''' <summary>
    ''' Returns "-" when the flag is set but no instrument in the project's list has the masked ID.
    ''' </summary>
    Public ReadOnly Property FullInputName As String
        Get
            If (wInputID And 4503599627370496L) > 0 Then
                Dim ins As VstInstrument
                For Each ins In Project.VSTi.VSTInstrumentList
                    If ins.ID = (Me.wInputID And 17592186044415L) Then Return ins.DisplayName
                Next
            Else
                Return Project.Audio.GetInputName(wInputID)
            End If
            Return "-"
        End Get
    End Property

    Private wMonitorInput As Boolean
    Public Property MonitorInput As Boolean Implements iAudioChannel.MonitorInput
        Get
            Return wMonitorInput
        End Get
        Set(ByVal value As Boolean)
            wMonitorInput = value
            AudioEngineChannel.MonitorInput = value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Private wPhaseInvert As Boolean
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

    Private wEventsColorRGB As Integer = 1
    Public Property EventsColorRGB As Integer Implements iAudioChannel.EventsColorRGB, iChannelCommonProperties.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal value As Integer)
            wEventsColorRGB = value
        End Set
    End Property

    Private wTitleColorIndex As Integer = 1
    Public Property TitleColorIndex As Integer Implements iAudioChannel.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal value As Integer)
            wTitleColorIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Default height is 100 units scaled for the screen's vertical DPI.
    ''' </summary>
    Private wHeightPixels As Integer = DPI.ScaleY(100)

    Public ReadOnly Property HeightPixels As Integer Implements iAudioChannel.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Private wRecord As Boolean
    ''' <summary>
    ''' Forces False for any non-Input channel. Nothing changes while the project is playing or
    ''' recording, including the backing field and the events.
    ''' </summary>
    Public Property Record() As Boolean Implements BriteRel.iAudioChannel.Record
        Get
            Return wRecord
        End Get
        Set(ByVal value As Boolean)
            If value = True And Type <> AudioChannelType.Input Then
                value = False
            End If
            If Project.IsPlayingOrRecording = False Then
                ' In single-input mode every channel records from the input named in
                ' GlobalSettings.Engine.DefaultInput. When none resolves, the project is asked to
                ' prompt for one, and then the name is looked up again.
                If Project.Settings.MultipleInputs = False Then
                    'single input active
                    Dim TestInput As Int64 = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                    If value AndAlso TestInput = -1 Then
                        'check if there is an input selected
                        Project.RaiseEvent_AskForDefaultInput(Me.ID)
                        TestInput = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                        If TestInput = -1 Then
                            MsgBox("Please select an input using the Options->Input menu", MsgBoxStyle.Exclamation)
                            ' Leaves Record unchanged when the user still has not chosen an input.
                            Exit Property
                        End If
                    End If
                    ' Runs even when Record is being turned off, so it can move this channel's
                    ' input onto the default input.
                    If Me.InputDeviceID <> TestInput Then
                        Me.InputDeviceID = TestInput
                    End If
                Else
                    ' With multiple inputs, a channel without an input gets the default input, or
                    ' else the first ASIO input. If neither exists, it keeps -1.
                    If Me.InputDeviceID = -1 Then
                        Dim ID As Int64 = Project.Audio.GetInputDeviceID_By_Name(GlobalSettings.Engine.DefaultInput)
                        If ID <> -1 Then
                            Me.InputDeviceID = ID
                        ElseIf AE.ASIOInputs.Count > 0 Then
                            Me.InputDeviceID = AE.ASIOInputs.First.ID
                        End If
                    End If
                End If
                ' Single-input mode allows only one recording channel, so the others are turned
                ' off through their own setters. This runs whether value is True or False.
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
                ' Any change to Record takes the VU meter out of always-output mode, which also
                ' raises UpdateVUMeterMode.
                VU_Meter_AlwaysOutputMode = False
            End If
        End Set
    End Property

    Private wShowInput As Boolean
    Private wShowRecordButton As Boolean
    ''' <summary>
    ''' Visible only when the record button is visible too, which music channels and non-Input types
    ''' never show.
    ''' </summary>
    Public Property ShowInput As Boolean Implements iAudioChannel.ShowInput
        Get
            Return (wShowInput And ShowRecordButton)
        End Get
        Set(ByVal value As Boolean)
            wShowInput = value
        End Set
    End Property

    Public Property ShowRecordButton As Boolean Implements iAudioChannel.ShowRecordButton
        Get
            If Me.IsMusicChannel Then Return False
            Return wShowRecordButton
        End Get
        Set(value As Boolean)
            wShowRecordButton = value
        End Set
    End Property

    Private wSolo As Boolean
    ''' <summary>
    ''' Solo on a Main or SubGroup fader spreads to every other channel whose output's masked ID
    ''' equals the fader's target. A sub-group in that set passes the same value on to its own
    ''' feeders through this setter.
    ''' </summary>
    Public Property Solo() As Boolean Implements BriteRel.iAudioChannel.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal value As Boolean)
            wSolo = value
            If Type = AudioChannelType.Main OrElse Type = AudioChannelType.SubGroup Then
                Dim destID As Int64 = ID
                ' For Main the target is the fader's own output ID masked to its low bits; for
                ' SubGroup it is the channel's ID. Example: a SubGroup with ID 12 affects the
                ' channels whose masked output is 12.
                If Type = AudioChannelType.Main Then destID = OutputDeviceID And 17592186044415L
                'solo slave channels
                For Each channel In Project.AudioChannels
                    If channel.ID <> ID AndAlso (channel.OutputDeviceID And 17592186044415L) = destID Then
                        channel.Solo = value
                    End If
                Next
            End If
            ' Selected channels pass the change on through ChannelsLink without recording an undo
            ' step. The mute state of all channels is then recomputed, because solo changes which
            ' channels are heard.
            If Selected Then Project.ChannelsLink.PropertyChanged_NoUndo(Me, Project_ChannelsLink.PropertyID.Solo, False, True)
            Project.Util.UpdateChannelsMute(Project.IsRecording, Project.IsPlaying, Project.Settings.RecordMode)
            RaiseEvent UpdateProperties(Me)

            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Private wMute As Boolean
    ''' <summary>
    ''' Same flow as Solo but with no spreading to other channels; ChannelsLink is told only when
    ''' this channel is selected.
    ''' </summary>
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

    Private wPan As Double
    ''' <summary>
    ''' With a Pan automation lane the value comes from the lane rather than wPan. The converted
    ''' value is negated, so lane and fader use opposite sign conventions.
    ''' </summary>
    Public Property Pan() As Double Implements BriteRel.iAudioChannel.Pan
        Get
            If pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan) Then
                Dim Automation As AutomationClass = pvGetAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Pan)
                If Project.IsPlayingOrRecording Then
                    Dim MeasurePosition As Double = Automation.GetValueAtPosition(AE.PlaybackBeatPos)
                    Return -1 * Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, MeasurePosition)
                Else
                    ' While stopped, the point at index 1 is used, the same point
                    ' util_ChangeAutoValue writes.
                    Return -1 * Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, Automation.Points(1).Value)
                End If
            Else
                Return wPan
            End If
        End Get
        Set(ByVal value As Double)
            ' Passing Value_SetDefault resets Pan to centre (0) and tells ChannelsLink that this
            ' was a reset. Any other value is clamped, so 1.5 becomes 1 and -3 becomes -1.
            Dim ResetProperty As Boolean = False

            If value = Property_SetDefault Then
                value = 0
                ResetProperty = True
            Else
                value = GlobalDefinitions.Util.FixBound(value, -1, 1)
            End If
            ' The engine gets the new pan before the backing field and the automation lane are
            ' updated.
            AudioEngineChannel.Pan = value
            wPan = value


            ' True only when a Pan lane exists, in which case the events view is redrawn to show
            ' the moved point.
            If util_ChangeAutoValue(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, wPan) Then
                Project.RaiseEvent_UpdateEventsView(Me, ID)
            End If

            RaiseEvent UpdateProperties(Me)
            ' Only selected channels pass the change on to linked channels.
            If Selected Then Project.ChannelsLink.PropertyChanged(Me, Project_ChannelsLink.PropertyID.Pan, ResetProperty, False)
        End Set
    End Property

    Public ReadOnly Property TotalAux As Integer Implements iAudioChannel.TotalAux
        Get
            Return Sends.Count
        End Get
    End Property

    Public ReadOnly Property TotalInserts As Integer Implements iAudioChannel.TotalInserts
        Get
            Return AudioEngineChannel.FXList.Count
        End Get
    End Property

    Private wTrim As Double
    ''' <summary>
    ''' Reads automation the same way as Pan, without the negation.
    ''' </summary>
    Public Property Trim As Double Implements iAudioChannel.Trim
        Get
            Dim a As AudioEngine.AutomationClass
            Dim Pos As Double
            Dim Value As Double
            Dim tmp As Double
            If pvHasAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Trim) Then
                a = pvGetAutomation(AudioEngine.AutomationClass.AutomationType_ENUM.Trim)
                If Me.Project.IsPlayingOrRecording Then
                    Pos = a.GetValueAtPosition(AudioEngine.AE.PlaybackBeatPos)
                    Value = Me.Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, Pos)
                    Return Value
                Else
                    tmp = Me.Project.Edit.Automation.Audio_AutomationToValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, a.Points(1).Value)
                    Return tmp
                End If
            Else
                Return wTrim
            End If
        End Get
        Set(ByVal value As Double)
            ' Unlike Volume and Pan, the value goes straight to the engine without the clamp or
            ' the Value_SetDefault check, and no UpdateProperties event is raised.
            AudioEngineChannel.Trim = value
            wTrim = value
            If util_ChangeAutoValue(AudioEngine.AutomationClass.AutomationType_ENUM.Trim, wTrim) Then Project.RaiseEvent_UpdateEventsView(Me, Me.ID)
        End Set
    End Property

    Private wVolume As Double
    ''' <summary>
    ''' Automation is read like Pan, but without negation.
    ''' </summary>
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

            ' Value_SetDefault resets to 0. Other values are clamped to -60 through 6, so 10
            ' becomes 6 and -80 becomes -60.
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

    ''' <summary>
    ''' Assigning Nothing gives the enum's default value.
    ''' </summary>
    Private wAutomationMode As iAudioChannelDefinitions.AutomationMode_Enum = Nothing

#Region "Channel Selected"
    Private wSelected As Boolean
    ''' <summary>
    ''' Setting the value it already holds returns early, so the redraw and the ChannelSelected
    ''' event run only on a real change.
    ''' </summary>
    Public Property Selected As Boolean Implements iAudioChannel.Selected, iChannelCommonProperties.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            If wSelected = value Then Exit Property
            wSelected = value
            Project.RaiseEvent_RedrawTrackController(Me, ID)
            RaiseEvent ChannelSelected(ID)
        End Set
    End Property
    Public Event ChannelSelected(ID As Long)
#End Region

    Public Event ChannelNameChanged(ChannelID As Long, NewName As String, OldName As String)

    Public Event MsgToProject(Sender As Object, MsgID As MsgToProjectENUM, Data1 As Object, Data2 As Object)

    Public Event TitleBar_RightClick(ChannelID As Long)


    ''' <summary>
    ''' -1 shows as "-". When the channel flag is set, the target channel's name is shown. Otherwise
    ''' the device name is shown, and "-" when the device ID no longer resolves.
    ''' </summary>
    Public ReadOnly Property FullOutputName As String
        Get
            If wOutputID = -1 Then Return ("-")
            If (wOutputID And 281474976710656L) > 0 Then
                Dim tmp As Long
                tmp = wOutputID And 17592186044415L
                Return Project.AudioChannel(CLng(tmp)).ChannelName
            Else
                Dim d As DeviceID
                d = AE_Util.GetDeviceFromID(wOutputID And 17592186044415L)
                If d IsNot Nothing Then
                    Return Project.Audio.GetOutputName(wOutputID)
                Else
                    Return ("-")
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property OutputName() As String Implements BriteRel.iAudioChannel.OutputName
        Get
            Return Project_Audio.FormatDeviceName(FullOutputName)
        End Get
    End Property

    Public ReadOnly Property InputName() As String Implements BriteRel.iAudioChannel.InputName
        Get
            Return Project_Audio.FormatDeviceName(FullInputName)
        End Get
    End Property

    Private wVUMeterAlwaysOutput As Boolean

#End Region

#Region "Public Functions, Subs"
    Public AudioEngineEvents As AudioEngine.AudioEventsData

    ''' <summary>
    ''' Captures the engine's current sample rate and MIDI clock for the events container. The
    ''' events colour is DodgerBlue adjusted by the given channel offsets.
    ''' </summary>
    Public Sub New(Project As ProjectClass)
        Me.Project = Project
        ID = Project.IDCounter
        AudioEngineEvents = New AudioEngine.AudioEventsData(AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
        wEventsColorRGB = GlobalDefinitions.Util.AddRGB(Color.DodgerBlue, 0, -10, -30).ToArgb()
    End Sub

    Public Overrides ReadOnly Property EventsObj As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

    ''' <summary>
    ''' Reports whether Automation has any lane of the given type; pvGetAutomation returns the first
    ''' such lane, or Nothing.
    ''' </summary>
    Private Function pvHasAutomation(AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As Boolean
        For Each a As AudioEngine.AutomationClass In Automation
            If a.AutomationType = AutomationType Then Return True
        Next
        Return False
    End Function

    Private Function pvGetAutomation(AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM) As AudioEngine.AutomationClass
        For Each a As AudioEngine.AutomationClass In Automation
            If a.AutomationType = AutomationType Then Return a
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the editor of every insert whose ObjectID matches. The missing-owner-form exception is
    ''' raised only when a match is found.
    ''' </summary>
    Public Sub ShowInsertGUI(ID As Object) Implements iAudioChannel.ShowInsertGUI
        Dim VstID As Long = CLng(ID)
        For Each fx As AudioEngine.VSTFx In AudioEngineChannel.FXList
            If CType(fx, DataFlow_ParentClass).ObjectID = VstID Then
                If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
                fx.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks up the send by aux ID; resetting s at the end of each pass leaves it Nothing when no
    ''' send matches, and then nothing is changed.
    ''' </summary>
    Public Function ChangeAuxSettings(AuxID As Object, NewData As iAudioChannelDefinitions.AuxDataClass) As Boolean Implements iAudioChannel.ChangeAuxSettings
        Dim lAuxID As Long = CLng(AuxID)
        Dim s As SendClass = Nothing
        For k As Integer = 0 To Sends.Count - 1
            s = Sends(k)
            If s.AuxID = lAuxID Then
                Exit For
            End If
            s = Nothing
        Next
        If s IsNot Nothing Then
            ' The connector is fetched with False here. ShowAuxWorkAreaContextMenu passes True
            ' when it creates a send.
            Dim Connector As AudioEngine.InternalConnector = Project.Audio.GetAuxiliarConnector(Me, lAuxID, False)
            s.Level = NewData.Level
            s.Pan = NewData.Pan
            s.Muted = NewData.Muted
            Connector.Muted = NewData.Muted
            ' The send's level drives the connector's trim.
            Connector.Trim = s.Level
            Connector.Pan = NewData.Pan
            ' Switching between pre-fader and post-fader rewires the connector's input, so it is
            ' done under the connector's lock. Pre-fader takes Out_PreFader; post-fader takes the
            ' channel itself.
            If s.IsPreFader <> NewData.isPreFader Then
                Connector.LockChannel()
                s.IsPreFader = NewData.isPreFader
                If s.IsPreFader Then
                    Connector.InputObj = AudioEngineChannel.Out_PreFader
                Else
                    Connector.InputObj = AudioEngineChannel
                End If
                Connector.UnlockChannel()
            End If
        End If
        ' Returns False on every path.
        Return False
    End Function

    ''' <summary>
    ''' Refused while recording. The menu returns -1 when nothing is chosen, and any other ID goes
    ''' through the InputDeviceID setter, which reroutes the engine.
    ''' </summary>
    Public Function ShowInputDeviceMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iAudioChannel.ShowInputDeviceMenu
        If Project.IsRecording Then
            Return False
        Else
            Dim NewID As Long = Project.Audio.ShowInputDevicesMenu(wInputID, wInputVSTChannel, OwnerCtrl, X, Y)
            If NewID <> -1 Then
                InputDeviceID = NewID
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Refused while recording. The menu is told whether this is a Main fader and whether it is
    ''' anything other than an input channel.
    ''' </summary>
    Public Function ShowOutputDeviceMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements BriteRel.iAudioChannel.ShowOutputDeviceMenu
        If Project.IsRecording Then Return False

        Dim retval As Int64 = Project.Audio.ShowOutputDevicesMenu(wOutputID, OwnerCtrl, X, Y, Type = AudioChannelType.Main, Type <> AudioChannelType.Input)
        If retval <> -1 Then
            If Type = AudioChannelType.Main Then
                ' A Main fader cannot take an output that ValidMainFaderOutput rejects, so the
                ' choice is refused with a message.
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
    ''' Rebuilds FXList in the order given by each entry's InsertNumber and applies each entry's
    ''' Bypass. Example: three inserts listed with InsertNumber 2, 0 and 1 come out in that slot
    ''' order. Inserts that do not appear in InsertList are left out of the new list.
    ''' </summary>
    Public Function ChangeInsertSettings(InsertList As List(Of iAudioChannelDefinitions.InsertDataClass)) As Boolean Implements iAudioChannel.ChangeInsertSettings
        Dim NewList As New List(Of AudioEngine.VSTFx)
        ' The array has Count + 1 slots, indices 0 through Count. An InsertNumber above Count
        ' throws, and a repeated InsertNumber keeps the later entry.
        Dim Ordered(AudioEngineChannel.FXList.Count) As AudioEngine.VSTFx
        For Each ins As iAudioChannelDefinitions.InsertDataClass In InsertList
            Dim Found As AudioEngine.VSTFx = Nothing
            For Each fx As AudioEngine.VSTFx In AudioEngineChannel.FXList
                If CType(fx, DataFlow_ParentClass).ObjectID = ins.ID Then
                    Found = fx
                    Exit For
                End If
            Next
            If Found IsNot Nothing Then
                Ordered(ins.InsertNumber) = Found
                Found.Bypass = ins.Bypass
            End If
        Next
        For t As Integer = 0 To AudioEngineChannel.FXList.Count
            If Ordered(t) IsNot Nothing Then NewList.Add(Ordered(t))
        Next
        ' The new list replaces the old one under the channel lock, so the audio thread never sees
        ' a half-built list.
        AudioEngineChannel.LockChannel()
        AudioEngineChannel.FXList = NewList
        AudioEngineChannel.UnlockChannel()
        Return True
    End Function

    ''' <summary>
    ''' Clears the shared answer, shows the menu, then pumps messages so any pending click handler
    ''' has set the answer before it is read.
    ''' </summary>
    Public Sub ShowInsertContextMenu(ID As Object, OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowInsertContextMenu
        InsertContextMenuAnswer = ""
        InsertContextMenu.Show(OwnerCtrl, New Point(X, Y))
        Application.DoEvents()
        If InsertContextMenuAnswer <> "" Then
            ' Compared in lower case against the item captions. The separator answer matches
            ' neither case and does nothing.
            Select Case LCase(InsertContextMenuAnswer)
                Case "remove"
                    RemoveInsert(ID)
                    RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, Me.ID, Nothing)
                Case "bypass"
                    Dim vst As AudioEngine.VSTFx = Project.Util.GetChannelVST(Me, CLng(ID))
                    If vst IsNot Nothing Then vst.Bypass = Not vst.Bypass
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Records the undo step before removing anything: the FX list with VST data in the project's
    ''' undo folder, plus the FX template. The step is added even if no insert has the given ID.
    ''' </summary>
    Public Sub RemoveInsert(ByVal ID As Object)
        Dim RemState As UndoState.FxListPlusVSTData
        Dim FxTemplate As UndoState.ChannelFxTemplate

        Dim Undo As New UndoClass("remove insert", Me.ID, BriteRel.UndoStateTypeENUM.FxList, UndoClass.InternalType.None)
        RemState = New UndoState.FxListPlusVSTData
        RemState.ChannelID = Me.ID
        RemState.UndoFolder = Project.Paths.UndoPath
        RemState.UndoType = BriteRel.UndoStateTypeENUM.FxList
        RemState.SaveState(Project, Me.ID)
        FxTemplate = New UndoState.ChannelFxTemplate
        FxTemplate.SaveState(Project, Me.ID)
        Undo.States.Add(RemState)
        Undo.States.Add(FxTemplate)
        Project.Undo.AddUndo(Undo)

        ' Removal is done under the channel lock. The plugin is freed only after the lock is
        ' released, and the loop stops at once because the list has just changed.
        For Each item In AudioEngineChannel.FXList
            If CType(item, DataFlow_ParentClass).ObjectID = ID Then
                AudioEngineChannel.LockChannel()
                AudioEngineChannel.FXList.Remove(item)
                AudioEngineChannel.UnlockChannel()
                item.Free(False)
                Exit For
            End If
        Next
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    ''' <summary>
    ''' Removes every insert whose plugin path matches dllName, ignoring case. The scan restarts
    ''' after each removal because a For Each cannot go on over a list that has changed, and it ends
    ''' when a full pass finds nothing.
    ''' </summary>
    Public Sub Util_RemoveVSTofType(dllName As String)
        Dim Removed As Boolean = False
        Dim Found As Boolean
        Do
            Found = False
            For Each fx As AudioEngine.VSTFx In AudioEngineChannel.FXList
                If StrComp(fx.Info.dllPath, dllName, CompareMethod.Text) = 0 Then
                    AudioEngineChannel.LockChannel()
                    AudioEngineChannel.FXList.Remove(fx)
                    AudioEngineChannel.UnlockChannel()
                    fx.Free(False)
                    Removed = True
                    Found = True
                    Exit For
                End If
            Next
        Loop While Found
        ' UpdateAllInserts is raised only if something was removed.
        If Removed Then RaiseEvent UpdateAllInserts(Me)
    End Sub

    ''' <summary>
    ''' Copies one insert from another channel by saving its current program to a temp file, then
    ''' loading a new instance of the same plugin and restoring that program into it.
    ''' </summary>
    Private Function Util_CopyVST(SrcChnID As Long, SrcVstID As Long) As Boolean
        Dim SrcChn As AudioChannel = Project.AudioChannel(SrcChnID)
        Dim SrcVst As AudioEngine.VSTFx = Project.Util.GetChannelVST(SrcChn, SrcVstID)
        Dim dllPath As String = SrcVst.Info.dllPath
        Dim TmpFile As String = Project.Paths.GetTempPath() & "\Copyvst.dat"
        If Not SrcVst.Program_SaveToFile(TmpFile) Then
            Return False
        Else
            Dim vst As AudioEngine.VSTFx = VSTManager.Manager.GetVSTObj(dllPath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
            If vst.LoadVST(dllPath, Project.GetHashCode()) Then
                AddVstToChannel(vst, dllPath, False)
                ' A failed program restore only shows a message. The copied insert stays in place
                ' and the method still returns True.
                If Not vst.Program_LoadFromFile(TmpFile) Then MsgBox("Error loading vst status: " & vbCrLf & dllPath)
            Else
                MsgBox("Error loading vst: " & vbCrLf & dllPath)
                Return False
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' VSTUtil.ShowVSTFxMenu returns either a copy command or a plugin path. An empty answer means
    ''' the menu was dismissed.
    ''' </summary>
    Public Sub ShowInsertWorkAreaContextMenu(OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowInsertWorkAreaContextMenu
        Dim Answer As String = VSTUtil.ShowVSTFxMenu(OwnerCtrl, X, Y, Project, ID)
        If Answer <> "" Then
            If Answer.Contains(":copy:") Or Answer.Contains(":copyall:") Then
                Dim Parts() As String = Split(Answer, ":")
                ' The source is the text after the last colon. For ":copyall:" it is a channel ID;
                ' for ":copy:" it is "channel-insert", so "...:copy:5-12" copies insert 12 of
                ' channel 5.
                Dim Source As String = Parts(Parts.GetUpperBound(0))
                If Answer.Contains(":copyall:") Then
                    Dim TmpPath As String = Project.Paths.GetTempPath()
                    ' An empty temp path means the temp folder could not be created.
                    If TmpPath = "" Then
                        MsgBox("Error copying inserts. Can't create temp folder", MsgBoxStyle.Exclamation)
                    Else
                        TmpPath &= "\copyFX"
                        ' All inserts are copied by saving the source channel's FX into a temp
                        ' folder and loading that folder into this channel. The channel-list event
                        ' is raised only if both steps succeed.
                        If Project.Util.SaveChannelFX(CLng(Source), TmpPath) AndAlso Project.Util.LoadChannelFX(ID, TmpPath) Then
                            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                        Else
                            MsgBox("Error copying inserts")
                        End If
                    End If
                Else
                    Dim SrcIDs() As String = Split(Source, "-")
                    If Util_CopyVST(CLng(SrcIDs(0)), CLng(SrcIDs(1))) Then
                        RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                    End If
                End If
            Else
                ' Any other answer is a plugin path. The undo step is forced and stored with
                ' DataStoreMode 101, so it keeps the VST data too. The new insert opens its
                ' editor.
                Dim vst As AudioEngine.VSTFx = VSTManager.Manager.GetVSTObj(Answer, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                If vst.LoadVST(Answer, Project.GetHashCode()) Then
                    SaveUndoState("Add " & BriteRel.Settings.InsertCaption, UndoStateTypeENUM.FxList, 0, 101, True)
                    AddVstToChannel(vst, Answer, True)
                    RaiseEvent UpdateAllInserts(Me)
                    RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelVSTListChanged, ID, Nothing)
                Else
                    MsgBox("Error loading vst: " & vbCrLf & Answer, MsgBoxStyle.Critical, "Error")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A running engine needs the plugin wired to this channel and initialised with the current
    ''' buffer size and sample rate before it joins FXList, all under the lock. When the engine is
    ''' stopped, the plugin is only appended.
    ''' </summary>
    Public Sub AddVstToChannel(vst As AudioEngine.VSTFx, vstPath As String, ShowEditor As Boolean)
        Dim Info As GlobalDefinitions.Vsts.VstInfo = VSTManager.Manager.GetVstInfo(vstPath)
        vst.workMode = AudioEngine.VSTFx.workMode_Enum.WorkDirectlyWithBuffers
        If Project.AudioEngineOBJ.IsRunning Then
            AudioEngineChannel.LockChannel()
            vst.InputObj = AudioEngineChannel
            vst.Init(0, AudioEngine.AE.ASIO_BufferSize, AudioEngine.AE.SampleRate, False)
            AudioEngineChannel.FXList.Add(vst)
            AudioEngineChannel.UnlockChannel()
        Else
            AudioEngineChannel.FXList.Add(vst)
        End If
        ' The display name and presets path come from the VST manager's record for vstPath. After
        ' that the bypass handler is attached, so later bypass toggles raise UpdateInsert.
        vst.DisplayName = Info.DisplayName
        VSTManager.Manager.SetupVSTPresetsPath(vst, Info)
        If ShowEditor Then
            If RuntimeSettings.VSTOwnerForm Is Nothing Then Throw New Exception("RuntimeSettings.VSTOwnerForm is Nothing")
            vst.ShowEditor(RuntimeSettings.VSTOwnerForm, RuntimeSettings.VSTOwnerForm)
        End If
        util_AddVstEvents(vst)
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub util_AddVstEvents(vst As AudioEngine.VSTFx)
        AddHandler vst.BypassChanged, AddressOf evVST_BypassChanged
    End Sub

    ''' <summary>
    ''' Turns a plugin's bypass change into UpdateInsert for that insert's ObjectID, so only that
    ''' slot needs redrawing.
    ''' </summary>
    Private Sub evVST_BypassChanged(Sender As AudioEngine.VSTFx)
        RaiseEvent UpdateInsert(Me, CType(Sender, DataFlow_ParentClass).ObjectID)
    End Sub

    ''' <summary>
    ''' Returns the first insert whose plugin path matches, ignoring case, or Nothing.
    ''' </summary>
    Public Function util_GetVSTByName(DllName As String) As AudioEngine.VSTFx
        For Each fx As AudioEngine.VSTFx In AudioEngineChannel.FXList
            If StrComp(fx.Info.dllPath, DllName, CompareMethod.Text) = 0 Then Return fx
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The aux menu leaves its answer, an aux channel ID as text, in a field on Project.Audio. That
    ''' field is cleared first and read after pumping messages.
    ''' </summary>
    Public Sub ShowAuxWorkAreaContextMenu(OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowAuxWorkAreaContextMenu
        Project.Audio.AuxWorkAreaContextMenuAnswer = ""
        Project.Audio.ShowAuxWorkAreaContextMenu(OwnerCtrl, X, Y)
        Application.DoEvents()
        If Project.Audio.AuxWorkAreaContextMenuAnswer <> "" Then
            Dim s As SendClass
            s = New SendClass(Project)
            s.AuxID = CLng(Project.Audio.AuxWorkAreaContextMenuAnswer)
            Me.Sends.Add(s)
            ' Sends is sorted again after each add. The engine connector for the new send is
            ' created only after UpdateAllAux has been raised.
            Sends.Sort()
            RaiseEvent UpdateAllAux(Me)
            Project.Audio.GetAuxiliarConnector(Me, s.AuxID, True)
        End If
    End Sub

    Public Sub RaiseEvent_UpdateProperties()
        RaiseEvent UpdateProperties(Me)
    End Sub

    Public Sub RaiseEvent_UpdateAllAux()
        RaiseEvent UpdateAllAux(Me)
    End Sub

    Public Sub RaiseEvent_UpdateAllInserts()
        RaiseEvent UpdateAllInserts(Me)
    End Sub

    Public Sub RaiseEvent_StartPlayback()
        RaiseEvent StartPlayback()
    End Sub

    Public Sub RaiseEvent_StopPlayback()
        RaiseEvent StopPlayback()
    End Sub

    ''' <summary>
    ''' With ForceUndo, ShouldAddUndo is skipped and a step is always recorded. TypeID is passed on
    ''' to both ShouldAddUndo and the UndoClass.
    ''' </summary>
    Public Sub SaveUndoState(Title As String, UndoType As UndoStateTypeENUM, TypeID As Integer, DataStoreMode As Integer, ForceUndo As Boolean) Implements iAudioChannel.SaveUndoState
        Dim AddUndo As Boolean
        If Not ForceUndo Then
            AddUndo = Project.Undo.ShouldAddUndo(ID, UndoType, TypeID)
        Else
            AddUndo = True
        End If
        If AddUndo Then
            Dim undo As UndoClass
            undo = New UndoClass(Title, ID, UndoType, TypeID)
            Select Case UndoType

                ' Events and any type not listed still add an undo step, but with no saved states.
                Case UndoStateTypeENUM.Events
                Case UndoStateTypeENUM.FxList
                    ' DataStoreMode 100 saves only the FX list. Any other mode also saves each
                    ' plugin's data into the project's undo folder.
                    If DataStoreMode = 100 Then
                        Dim ufx1 As UndoState.FxList
                        ufx1 = New UndoState.FxList
                        ufx1.ChannelID = ID
                        ufx1.UndoType = BriteRel.UndoStateTypeENUM.FxList
                        ufx1.SaveState(Project, ID)
                        undo.States.Add(ufx1)
                    Else
                        Dim ufx1 As UndoState.FxListPlusVSTData
                        ufx1 = New UndoState.FxListPlusVSTData
                        ufx1.UndoFolder = Project.Paths.UndoPath
                        ufx1.ChannelID = ID
                        ufx1.UndoType = BriteRel.UndoStateTypeENUM.FxList
                        ufx1.SaveState(Project, ID)
                        undo.States.Add(ufx1)
                    End If
                    ' Every FxList step also saves the channel's FX template.
                    Dim Ufx2 As UndoState.ChannelFxTemplate
                    Ufx2 = New UndoState.ChannelFxTemplate
                    Ufx2.SaveState(Project, ID)
                    undo.States.Add(Ufx2)
                Case UndoStateTypeENUM.SignalSettings
                    Dim Us As UndoState.ChannelSignalSettings
                    Us = New UndoState.ChannelSignalSettings
                    Us.SaveState(Project, ID)
                    undo.States.Add(Us)
            End Select
            Project.Undo.AddUndo(undo)
        End If
    End Sub

    Public ReadOnly Property ShowAutomationButton As Boolean Implements iAudioChannel.ShowAutomationButton
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property ShowPhaseButton As Boolean Implements iAudioChannel.ShowPhaseButton
        Get
            Return False
        End Get
    End Property

    Private wEditMode As Definitions.EditModeENUM
    Public Property EditMode As Definitions.EditModeENUM Implements iChannelCommonProperties.EditMode
        Get
            Return wEditMode
        End Get
        Set(value As Definitions.EditModeENUM)
            wEditMode = value
        End Set
    End Property

    Public ReadOnly Property AutomationInfo As iAutomation Implements iAudioChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property

    Public Sub ClearChannelSelection() Implements iAudioChannel.ClearChannelSelection
        Me.Project.Util.ClearChannelSelection()
    End Sub

    ''' <summary>
    ''' An empty reply, which InputBox also returns on Cancel, leaves the name alone. Otherwise the
    ''' old properties are saved for undo before the rename.
    ''' </summary>
    Public Sub TitleBarDoubleClick() Implements iAudioChannel.TitleBarDoubleClick
        Dim a As String
        Dim undo As UndoClass
        a = InputBox("New Name", "Change track name", ChannelName)
        If a <> "" Then
            undo = New UndoClass("change track name", ID, BriteRel.UndoStateTypeENUM.ChannelSettings, UndoClass.InternalType.None)
            Dim undo2 As UndoState.ChannelPropertiesChange
            undo2 = New UndoState.ChannelPropertiesChange
            undo2.SaveState(Project, ID)
            undo.States.Add(undo2)
            Project.Undo.AddUndo(undo)
            ChannelName = a
            Project.RaiseEvent_RedrawTrackController(Me, ID)
        End If
    End Sub
    Public Sub TitleBarRightClick() Implements iAudioChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)
    End Sub

    Public Property VoiceRemoval() As Double
        Get
            Return AudioEngineChannel.VoiceRemoval
        End Get
        Set(ByVal value As Double)
            ' Values are clamped to 0 through 1 and kept only on the engine channel; the getter
            ' reads them back from there.
            AudioEngineChannel.VoiceRemoval = GlobalDefinitions.Util.FixBound(value, 0, 1)
        End Set
    End Property
    Public Event Update As BriteRel.iAudioChannel.UpdateEventHandler Implements BriteRel.iAudioChannel.Update
    Event UpdateVUMeterMode(ByVal Sender As Object) Implements BriteRel.iAudioChannel.UpdateVUMeterMode

    ''' <summary>
    ''' Setting the property raises UpdateVUMeterMode. The Record setter turns it off.
    ''' </summary>
    Public Property VU_Meter_AlwaysOutputMode As Boolean Implements iAudioChannel.VU_Meter_AlwaysOutputMode
        Get
            Return wVUMeterAlwaysOutput
        End Get
        Set(value As Boolean)
            wVUMeterAlwaysOutput = value
            RaiseEvent UpdateVUMeterMode(Me)
        End Set
    End Property

    Private wVisible As Boolean = True
    Public Property Visible As Boolean Implements iChannelCommonProperties.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal value As Boolean)
            wVisible = value
        End Set
    End Property

    Public ReadOnly Property iID() As Long Implements iChannelCommonProperties.iID
        Get
            Return ID
        End Get
    End Property

    Public Property Title As String Implements iChannelCommonProperties.Title
        Get
            Return ChannelName
        End Get
        Set(value As String)
            ChannelName = value
        End Set
    End Property

    ''' <summary>
    ''' Ignored during playback, when the getters read the automation lane anyway. Otherwise the new
    ''' point value is converted into the matching backing field, without being sent to the engine,
    ''' and UpdateProperties is raised.
    ''' </summary>
    Public Overrides Sub AutomationFistPointChanged(AutoType As Integer, ControllerN As Integer, NewValue As Double)
        If Project.IsPlayingOrRecording Then Exit Sub
        Select Case AutoType
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                Dim x As Double
                x = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wVolume = x
                RaiseEvent UpdateProperties(Me)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Trim
                Dim y As Double
                y = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wTrim = y
                RaiseEvent UpdateProperties(Me)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                Dim tmp As Double
                tmp = Project.Edit.Automation.Audio_AutomationToValue(CType(AutoType, AudioEngine.AutomationClass.AutomationType_ENUM), NewValue)
                wPan = tmp
                RaiseEvent UpdateProperties(Me)
        End Select
    End Sub
    ''' <summary>
    ''' Writes NewValue, converted to automation units, into the point at index 1 of the first lane
    ''' of AutoType. Returns whether such a lane exists.
    ''' </summary>
    Private Function util_ChangeAutoValue(AutoType As AudioEngine.AutomationClass.AutomationType_ENUM, NewValue As Double) As Boolean
        Dim a As AudioEngine.AutomationClass = Nothing
        For Each t In Automation
            If t.AutomationType = AutoType Then
                a = t
                Exit For
            End If
        Next
        If Not a Is Nothing Then
            Dim f As Double
            Dim fIdx As Integer
            f = a.Points.Item(1).Value
            fIdx = 0
            ' Point 0 follows point 1 only when the lane has at most two points and point 0 held
            ' the same value as point 1 before. Example: points 0.5, 0.5 set to 0.8 become 0.8,
            ' 0.8; points 0.3, 0.5 become 0.3, 0.8.
            If a.Points.Count > 2 Then
                fIdx = 2
            End If
            a.Points.Item(1).Value = Project.Edit.Automation.Audio_ValueToAutomation(AutoType, NewValue)
            If a.Points(fIdx).Value = f AndAlso fIdx = 0 Then
                a.Points.Item(fIdx).Value = a.Points.Item(1).Value
            End If
            Return True
        Else
            Return False
        End If
    End Function

#Region "DAWPan Support"
    ''' <summary>
    ''' Returns Nothing unless a GetControllerOBJ handler supplies a controller through the
    ''' argument.
    ''' </summary>
    Public ReadOnly Property Controller() As AudioChannelController
        Get
            Dim q As AudioChannelController = Nothing
            RaiseEvent GetControllerOBJ(q)
            Return q
        End Get
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Exposes the sentinel that callers pass to Volume or Pan to ask for a reset to 0 instead of
    ''' setting a value.
    ''' </summary>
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

End Class
