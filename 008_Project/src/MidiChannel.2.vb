Option Strict On


Imports BriteRel
Imports VstInstruments
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports GlobalDefinitions
Imports AudioEngine

Partial Public Class MidiChannel
    Inherits ChannelParentClass
    Implements iMidiChannel, iChannelCommonProperties
    
    Public Sub New(ByVal Project As ProjectClass)
        MyBase.New()
        Me.Project = Project
        ID = Project.IDCounter
        AudioEngineEvents = New MidiEventsData
        ' The shared menu is built by the first instance only. Later instances reuse it.
        If mnuOutputMidiChannel Is Nothing Then
            pvCreate_MidiOutputChannelMenu()
        End If
    End Sub


    Public Event UpdateAutomatedProperties As iMidiChannel.UpdateAutomatedPropertiesEventHandler Implements iMidiChannel.UpdateAutomatedProperties

    Public Event StartPlayback As iMidiChannel.StartPlaybackEventHandler Implements iMidiChannel.StartPlayback

    Public Event StopPlayback As iMidiChannel.StopPlaybackEventHandler Implements iMidiChannel.StopPlayback

    Private iAutomationOBJ As MidiChannel_iAutomation = New MidiChannel_iAutomation(Me)

    Friend Editor_HasSelectedEvents As Boolean

    Public Property UseGMSet() As Boolean
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property AutomationMode() As iAudioChannelDefinitions.AutomationMode_Enum Implements iMidiChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(ByVal NewValue As iAudioChannelDefinitions.AutomationMode_Enum)
            wAutomationMode = NewValue
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property ChannelName() As String Implements iMidiChannel.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal NewValue As String)
            wChannelName = NewValue
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    Public Property OutputInstrumentID() As Long
        Get
            Return wOutputInstID
        End Get
        Set(ByVal NewValue As Long)
            ' The channel is detached from the previous instrument before the ID changes, so it
            ' never feeds two instruments. When the old ID is 0, the call still runs.
            Project.VSTi.Util_RemoveMidiChannelFromVSTi(wOutputInstID, AudioEngineChannel.ObjectID)
            wOutputInstID = NewValue
            ' An ID of 0 means no instrument, so nothing is attached and OutputName shows "-".
            If NewValue <> 0 Then
                Dim VSTInstr As VstInstrument = Project.VSTi.GetVSTInstrument(NewValue)
                VSTInstr.VSTFx.MidiInputs.Add(AudioEngineChannel)
            End If
        End Set
    End Property

    Public Property ChannelNumber() As Integer Implements iMidiChannel.ChannelNumber
        Get
            Return wChannelNumber
        End Get
        Set(ByVal NewValue As Integer)
            wChannelNumber = NewValue
        End Set
    End Property

    Public Property Enabled() As Boolean Implements iMidiChannel.Enabled
        Get
            Return wEnabled
        End Get
        Set(ByVal NewValue As Boolean)
            wEnabled = NewValue
        End Set
    End Property

    Public Property EventsColorRGB() As Integer Implements iMidiChannel.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal NewValue As Integer)
            wEventsColorRGB = NewValue
        End Set
    End Property

    Public ReadOnly Property HeightPixels() As Integer Implements iMidiChannel.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Public ReadOnly Property InputName() As String Implements iMidiChannel.InputName
        Get
            Return wInput
        End Get
    End Property

    Public Property MonitorInput() As Boolean Implements iMidiChannel.MonitorInput
        Get
            Return wMonitorInput
        End Get
        Set(ByVal NewValue As Boolean)
            wMonitorInput = NewValue
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property Mute() As Boolean Implements iMidiChannel.Mute
        Get
            Return wMute
        End Get
        Set(ByVal NewValue As Boolean)
            wMute = NewValue
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property

    Public ReadOnly Property OutputName() As String Implements iMidiChannel.OutputName
        Get
            If wOutputInstID = 0 Then Return "-"
            Dim VSTInstr As VstInstrument = Project.VSTi.GetVSTInstrument(wOutputInstID)
            Return VSTInstr.DisplayName
        End Get
    End Property

    Public Property OutputMidiChannel() As Integer Implements iMidiChannel.OutputMidiChannel
        Get
            Return AudioEngineChannel.OutputChannel
        End Get
        Set(ByVal NewValue As Integer)
            ' Keeps only the low four bits, so the channel is always 0..15. For example, 16
            ' becomes 0, 17 becomes 1 and -1 becomes 15.
            AudioEngineChannel.OutputChannel = NewValue And 15
            wOutputMidiChannelN = AudioEngineChannel.OutputChannel
        End Set
    End Property

    Public Property Pan() As Integer
        Get
            Return wPan
        End Get
        Set(ByVal NewValue As Integer)
            wPan = NewValue
            AudioEngineChannel.Pan = wPan
            ' Controller 10 is the MIDI pan controller, so a pan automation lane picks up the
            ' manual change.
            util_ChangeAutoValue(10, NewValue)
        End Set
    End Property

    Private Property PanEngine() As Double Implements iMidiChannel.Pan
        Get
            ' Maps the stored 0..127 pan onto -1..1. For example, 0 gives -1, 127 gives 1 and the
            ' default 64 gives about 0.0079. Running 64 back through the setter yields 64 again.
            Return wPan / 127 * 2 - 1
        End Get
        Set(ByVal value As Double)
            ' Maps the engine range -1..1 onto 0..127 and truncates. -1 gives 0, 0 gives Int(63.5)
            ' = 63 and 1 gives 127. A value outside -1..1 is passed on unclamped.
            value = Int((value + 1) * 63.5)
            Pan = CInt(value)
        End Set
    End Property


#Region "Automation"

    ''' <summary>
    ''' Finds the first MIDI controller lane for ControllerN and writes the new value into it,
    ''' scaled from 0..127 to 0..1. For example, 64 becomes about 0.504. The lane must hold at least
    ''' two points, because Points(1) is read without a count check. Nothing happens when no lane
    ''' matches.
    ''' </summary>
    Private Sub util_ChangeAutoValue(ByVal ControllerN As Integer, ByVal NewValue As Integer)
        Dim Auto As AutomationClass = Nothing
        For Each AutoItem As AutomationClass In Automation
            If AutoItem.AutomationType = AutomationClass.AutomationType_ENUM.MidiControllers AndAlso AutoItem.MidiControllerNumber = ControllerN Then
                Auto = AutoItem
                Exit For
            End If
        Next
        If Auto IsNot Nothing Then
            Dim ValueD As Double = Auto.Points(1).Value
            Dim ValueIndex As Integer
            ValueIndex = 0
            ' With more than two points, only Points(1) is changed and the rest of the curve is
            ' left as it is.
            If Auto.Points.Count > 2 Then ValueIndex = 2
            Auto.Points(1).Value = NewValue / 127
            ' With two points or fewer, Points(0) follows Points(1) only if both held the same
            ' value before this change. A flat lane stays flat and a sloped one keeps its start.
            If Auto.Points(ValueIndex).Value = ValueD AndAlso ValueIndex = 0 Then
                Auto.Points(ValueIndex).Value = NewValue / 127
            End If
        End If
    End Sub


#End Region


    Public Property Record() As Boolean Implements iMidiChannel.Record
        Get
            Return wRecord
        End Get
        Set(ByVal NewValue As Boolean)
            wRecord = NewValue
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property


#Region "iMidiChannel"


    <Browsable(False)> _
    Public Event Resize As iMidiChannel.ResizeEventHandler Implements iMidiChannel.Resize

#End Region


    Public Function ShowInputDeviceMenu(ByVal Owner As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowInputDeviceMenu
        Dim mnu As New ContextMenu
        mnu.MenuItems.Add("Input 1", AddressOf InputMenu_Click)
        mnu.MenuItems.Add("Input 2", AddressOf InputMenu_Click)
        Dim OldName As String = wInput
        ' Show returns once the menu closes. DoEvents then lets the queued click handler update
        ' wInput before the comparison below.
        mnu.Show(Owner, New Point(X, Y))
        Application.DoEvents()
        ' True only when a different input was picked. Picking the current one counts as no
        ' change.
        If OldName <> wInput Then Return True
        Return False
    End Function

    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wInput = CType(sender, MenuItem).Text
    End Sub


    Public Function ShowOutputDeviceMenu(ByVal Owner As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowOutputDeviceMenu
        Dim mnu As New ContextMenu
        For Each VSTInstr As VstInstrument In Project.VSTi.VSTInstrumentList
            Dim MnuItem As MenuItem = mnu.MenuItems.Add(VSTInstr.DisplayName, AddressOf OutputMenu_Click)
            MnuItem.Tag = VSTInstr.ID
        Next
        Dim OldVal As String = CStr(wOutputInstID)
        ' The click handler sets OutputInstrumentID, which moves the channel between instruments.
        ' The return value below reports whether the ID changed.
        mnu.Show(Owner, New Point(X, Y))
        Application.DoEvents()
        If CDbl(OldVal) <> wOutputInstID Then Return True
        Return False
    End Function

    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ID As Long = CLng(CType(sender, MenuItem).Tag)
        OutputInstrumentID = ID
    End Sub


    Public Property Solo() As Boolean Implements iMidiChannel.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal NewValue As Boolean)
            wSolo = NewValue
            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property TitleColorIndex() As Integer Implements iMidiChannel.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal NewValue As Integer)
            wTitleColorIndex = NewValue
        End Set
    End Property


#Region "iAudioChannel"

    Public Property Volume() As Integer Implements iMidiChannel.Volume
        Get
            Return wVolume
        End Get
        Set(ByVal NewValue As Integer)
            wVolume = NewValue
            AudioEngineChannel.Volume = NewValue
            ' Controller 7 is the MIDI channel volume controller.
            util_ChangeAutoValue(7, NewValue)
        End Set
    End Property
#End Region


    Public Property ShowInput() As Boolean Implements iMidiChannel.ShowInput
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property ShowRecordButton() As Boolean Implements iMidiChannel.ShowRecordButton
        Get
            Return True
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


#Region "iMidiChannel"

    Public Property Velocity() As Integer Implements iMidiChannel.Velocity
        Get
            Return wVelocity
        End Get
        Set(ByVal NewValue As Integer)
            wVelocity = NewValue
            ' 100 maps to a factor of 1.0. For example, 150 gives 1.5 and 50 gives 0.5.
            AudioEngineChannel.VelocityFactor = NewValue / 100
        End Set
    End Property


    Public ReadOnly Property BankText() As String Implements iMidiChannel.BankText
        Get
            Return CStr(AudioEngineChannel.Bank)
        End Get
    End Property

    Public ReadOnly Property PatchText() As String Implements iMidiChannel.PatchText
        Get
            ' Patch can be Nothing, which means no patch is set. That case is checked before any
            ' name lookup.
            If AudioEngineChannel.Patch Is Nothing Then Return "None"
            If UseGMSet Then Return MidiGMSet.GMPatchName(AudioEngineChannel.Patch)
            Return CStr(CInt(AudioEngineChannel.Patch))
        End Get
    End Property


    Public Function ShowBankMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowBankMenu
        ' InputBox returns an empty string on Cancel, which leaves the bank as it was. Text that
        ' is not a number becomes bank 0.
        Dim InputText As String = InputBox("Please type the bank number (0 - 16384)", "Midi Bank number", BankText)
        If InputText <> "" Then
            Dim Value As Integer
            Try : Value = CInt(InputText)
            Catch ex As Exception : Value = 0 : End Try
            ' The undo state is captured before the bank is written, so it holds the old value.
            ' This one passes ForceUndo False, so ShouldAddUndo may skip it.
            SaveUndoState("Change bank", BriteRel.UndoStateTypeENUM.ChannelInstrumentSettings, UndoClass.InternalType.MidiBank, 0, False)
            ' Clamps the bank to 0..16384. The method returns True even when the bank did not
            ' actually change.
            Value = Util.FixBound(Value, 0, 16384)
            AudioEngineChannel.Bank = Value
            Return True
        End If
        Return False
    End Function

    Public Function ShowPatchMenu(ByVal OwnerCtrl As System.Windows.Forms.Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowPatchMenu
        Dim mnu As System.Windows.Forms.ContextMenu
        If UseGMSet Then
            mnu = MidiGMSet.GMInstrumentsMenu
        Else
            mnu = MidiGMSet.NumberedInstrumentsMenu
        End If
        ' Cleared before showing the menu, so only a pick made during this call is acted on.
        MidiGMSet.mnuSelectedPatch = -1
        mnu.Show(OwnerCtrl, New System.Drawing.Point(X, Y))
        Application.DoEvents()
        If MidiGMSet.mnuSelectedPatch <> -1 Then
            ' Undo is forced here, so every patch change gets its own step.
            SaveUndoState("Change Patch", BriteRel.UndoStateTypeENUM.ChannelInstrumentSettings, UndoClass.InternalType.MidiPatch, 0, True)
            ' 1000 is the menu's marker for no patch. Patch becomes Nothing, and PatchText then
            ' shows "None".
            If MidiGMSet.mnuSelectedPatch = 1000 Then
                AudioEngineChannel.Patch = Nothing
            Else
                AudioEngineChannel.Patch = MidiGMSet.mnuSelectedPatch
            End If
            Return True
        End If
        Return False
    End Function

    Public Property Transpose() As Integer Implements iMidiChannel.Transpose
        Get
            Return wTranspose
        End Get
        Set(ByVal NewValue As Integer)
            wTranspose = NewValue
            AudioEngineChannel.Transpose = NewValue
        End Set
    End Property

#End Region

    Public Sub SetHeight(ByVal NewHeight As Integer) Implements iChannelCommonProperties.SetHeight
        ' Stores the height only. No Resize or update event is raised here.
        wHeightPixels = NewHeight
    End Sub

    Public Overrides ReadOnly Property EventsObj() As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

    Public Property Selected() As Boolean Implements iMidiChannel.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal NewValue As Boolean)
            ' Setting the same value again returns early, with no redraw and no ChannelSelected
            ' event.
            If wSelected = NewValue Then Exit Property
            wSelected = NewValue
            Project.RaiseEvent_RedrawTrackController(Me, ID)
            RaiseEvent ChannelSelected(ID)
        End Set
    End Property

    Public Sub RaiseEvent_UpdateProperties()
        RaiseEvent UpdateProperties(Me)
    End Sub


    Public Sub RaiseEvent_UpdateInstrumentSettings()
        RaiseEvent UpdateInstrumentSettings(Me)
    End Sub

    Public Sub RaiseEvent_StartPlayback() Implements iMidiChannel.RaiseEvent_StartPlayback
        RaiseEvent StartPlayback()
    End Sub
    Public Sub RaiseEvent_StopPlayback() Implements iMidiChannel.RaiseEvent_StopPlayback
        RaiseEvent StopPlayback()
    End Sub

    Public Sub SaveUndoState(ByVal Title As String, ByVal UndoType As BriteRel.UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
        ' Unless ForceUndo is set, the undo manager decides whether this ID, type and sub-type
        ' needs a new step. Callers must call this before applying the change, because the saved
        ' state is read from the project now.
        If Not ForceUndo AndAlso Not Project.Undo.ShouldAddUndo(Me.ID, UndoType, TypeID) Then Exit Sub
        Dim u As New UndoClass(Title, Me.ID, UndoType, CType(TypeID, UndoClass.InternalType))
        Select Case UndoType
            Case BriteRel.UndoStateTypeENUM.ChannelSettings
                Dim s As New UndoState.ChannelSignalSettings
                s.SaveState(Project, ID)
                u.States.Add(s)
            Case BriteRel.UndoStateTypeENUM.ChannelInstrumentSettings
                Dim s As New UndoState.ChannelInstrumentSettings
                s.SaveState(Project, ID) : u.States.Add(s)
            ' Only the two channel setting types are handled. Any other type throws before
            ' anything is added to the undo list.
            Case Else
                Throw New Exception("TODO")
        End Select
        Project.Undo.AddUndo(u)
    End Sub

    Public Property EditMode() As Definitions.EditModeENUM Implements iMidiChannel.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal NewValue As Definitions.EditModeENUM)
            wEditMode = NewValue
        End Set
    End Property


    Public ReadOnly Property AutomationInfo() As BriteRel.iAutomation Implements BriteRel.iMidiChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property


    'Events handler
    Public Sub ClearChannelSelection() Implements iMidiChannel.ClearChannelSelection
        Project.Util.ClearChannelSelection()
    End Sub

    Public Sub TitleBarDoubleClick() Implements iMidiChannel.TitleBarDoubleClick
        Dim NewName As String = InputBox("New Name", "Change track name", ChannelName)
        If NewName <> "" Then
            ' The old properties are saved before ChannelName changes, so undo restores the
            ' previous name. An empty entry or Cancel leaves the name and the undo list unchanged.
            Dim u As New UndoClass("change track name", ID, UndoState.UndoStateTypeENUM.ChannelSettings, UndoClass.InternalType.None)
            Dim ChangeSTate As New UndoState.ChannelPropertiesChange : ChangeSTate.SaveState(Project, ID) : u.States.Add(ChangeSTate)
            Project.Undo.AddUndo(u)
            ChannelName = NewName
            Project.RaiseEvent_RedrawTrackController(Me, ID)
        End If
    End Sub

    Public Sub TitleBarRightClick() Implements iMidiChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)
    End Sub

#Region "iMidiChannel - Others"


    Private Sub MidiChannel_UpdateALL() Handles Me.UpdateALL

    End Sub


#End Region

    Public Property Visible() As Boolean Implements iMidiChannel.Visible
        Get
            Return wVisible
        End Get
        Set(ByVal NewValue As Boolean)
            wVisible = NewValue
        End Set
    End Property

    Public ReadOnly Property iID() As Long Implements iMidiChannel.iID
        Get
            Return ID
        End Get
    End Property

    Public Property Title() As String Implements iMidiChannel.Title
        Get
            Return ChannelName
        End Get
        Set(ByVal NewValue As String)
            ChannelName = NewValue
        End Set
    End Property

    Public Overrides Sub AutomationFistPointChanged(ByVal AutoType As Integer, ByVal ControllerN As Integer, ByVal NewValue As Double)

    End Sub

    Public Function ShowOutputMidiChannelMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowOutputMidiChannelMenu
        MidiOutput_SelectedChannel = -1
        With mnuOutputMidiChannel.MenuItems
            ' Item i shows channel i + 1. The check mark goes on the item that matches the current
            ' 0-based output channel.
            For i As Integer = 0 To 15
                If i = wOutputMidiChannelN Then
                    .Item(i).Checked = True
                Else
                    .Item(i).Checked = False
                End If
            Next
        End With
        mnuOutputMidiChannel.Show(OwnerCtrl, New Point(X, Y))
        Application.DoEvents()
        ' Nothing picked leaves the function with its default return value of False.
        If MidiOutput_SelectedChannel <> -1 Then
            ' Type ID 1 is passed as a plain number and converted to UndoClass.InternalType inside
            ' SaveUndoState.
            SaveUndoState("Change midi output channel", BriteRel.UndoStateTypeENUM.ChannelInstrumentSettings, 1, 0, False)
            OutputMidiChannel = MidiOutput_SelectedChannel
            RaiseEvent UpdateInstrumentSettings(Me)
            Return True
        End If
    End Function

    Private Shared Sub pvCreate_MidiOutputChannelMenu()
        mnuOutputMidiChannel = New ContextMenu
        For i As Integer = 0 To 15
            Dim MnuItem As New MenuItem(CStr(i + 1))
            AddHandler MnuItem.Click, AddressOf MidiOutputChannelMenuCallBack
            mnuOutputMidiChannel.MenuItems.Add(MnuItem)
        Next
    End Sub

    Private Shared Sub MidiOutputChannelMenuCallBack(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Menu text is 1..16, and this turns it back into the 0-based channel 0..15.
        MidiOutput_SelectedChannel = CInt(CType(sender, MenuItem).Text) - 1
    End Sub

    Private ReadOnly Property iMidiChannel_ID() As Long Implements iMidiChannel.ID
        Get
            Return ID
        End Get
    End Property


End Class
