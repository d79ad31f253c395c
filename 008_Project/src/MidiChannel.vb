' Wraps one MIDI track in the project. Its own fields hold settings for the UI, and it forwards
' pan, volume, velocity, transpose, output channel, bank and patch to the AudioEngine.MidiChannel
' it is given. AudioEngineChannel must be assigned before those setters or OutputInstrumentID run,
' because they dereference it, and assigning it also swaps Automation to the engine channel's
' list. The Show...Menu functions pop up a context menu or input box, read the choice after the
' menu returns and DoEvents runs, record undo state through SaveUndoState, apply the change and
' return True when something was applied. Setters raise UpdateProperties, UpdateTitleBar or
' MsgToProject so listeners can redraw or react.
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing
Imports BriteRel
Imports AudioEngine
Imports GlobalDefinitions
Imports Project.VstInstruments
Public Class MidiChannel
    Inherits ChannelParentClass
    Implements iMidiChannel
    Implements iChannelCommonProperties
    Public Shadows Event MsgToProject(Sender As Object, Message As MsgToProjectENUM, xData As Object, yData As Object)
    Public Shadows Event TitleBar_RightClick(ChannelID As Long)
    Public Event ChannelSelected(ID As Long)
    Public Event UpdateALL As iMidiChannel.UpdateALLEventHandler Implements iMidiChannel.UpdateALL
    Public Event UpdateAutomatedProperties As iMidiChannel.UpdateAutomatedPropertiesEventHandler Implements iMidiChannel.UpdateAutomatedProperties
    Public Event UpdateTitleBar As iMidiChannel.UpdateTitleBarEventHandler Implements iMidiChannel.UpdateTitleBar
    Public Event UpdateProperties As iMidiChannel.UpdatePropertiesEventHandler Implements iMidiChannel.UpdateProperties
    Public Event UpdateInstrumentSettings As iMidiChannel.UpdateInstrumentSettingsEventHandler Implements iMidiChannel.UpdateInstrumentSettings
    Public Event StartPlayback As iMidiChannel.StartPlaybackEventHandler Implements iMidiChannel.StartPlayback
    Public Event StopPlayback As iMidiChannel.StopPlaybackEventHandler Implements iMidiChannel.StopPlayback

    ''' <summary>
    ''' Hand-off between the shared click callback and ShowOutputMidiChannelMenu: -1 means no item
    ''' was picked, otherwise it holds the 0-based channel. It is shared by all instances, so it is
    ''' reset to -1 before every show.
    ''' </summary>
    Private Shared MidiOutput_SelectedChannel As Integer = -1
    ''' <summary>
    ''' One menu is shared by every MidiChannel; the constructor builds it the first time it finds
    ''' the field empty.
    ''' </summary>
    Private Shared mnuOutputMidiChannel As ContextMenu

    Private iAutomationOBJ As iAutomation = New MidiChannel_iAutomation(Me)
    ''' <summary>
    ''' Searched by util_ChangeAutoValue for controller lanes; the AudioEngineChannel setter
    ''' replaces this list, so entries added before that assignment are not kept.
    ''' </summary>
    Public Automation As New List(Of AutomationClass)
    ''' <summary>
    ''' Pan and volume use the 0..127 MIDI range; 64 maps to about 0.008 through iMidiChannel_Pan,
    ''' near centre.
    ''' </summary>
    Private wPan As Integer = 64
    ''' <summary>
    ''' Percentage: the Velocity setter divides by 100, so 100 gives the engine a factor of 1.0.
    ''' </summary>
    Private wVelocity As Integer = 100
    Private wVolume As Integer = 64
    Private wEnabled As Boolean = True
    Private wChannelName As String = "Midi channel"
    Private wInput As String = "FT 1 in"
    Private wEventsColorRGB As Integer = 2
    Private wTitleColorIndex As Integer = 2
    Private wVisible As Boolean = True
    Private wHeightPixels As Integer = DPI.ScaleY(100)

    Private wAutomationMode As iAudioChannelDefinitions.AutomationMode_Enum
    Private wOutputInstID As Long
    Private wChannelNumber As Integer
    Private wMonitorInput As Boolean
    Private wMute As Boolean
    ''' <summary>
    ''' Copy of the masked engine output channel, read to place the check mark in the shared
    ''' output-channel menu.
    ''' </summary>
    Private wOutputMidiChannelN As Integer
    Private wRecord As Boolean
    Private wSolo As Boolean
    Private wTranspose As Integer
    Private wSelected As Boolean
    Private wEditMode As Definitions.EditModeENUM
    Public AudioEngineEvents As MidiEventsData
    Public Project As ProjectClass
    ''' <summary>
    ''' Taken from Project.IDCounter in New.
    ''' </summary>
    Public ID As Long
    Private wAudioEngineChannel As AudioEngine.MidiChannel
    ''' <summary>
    ''' Setting it makes Automation the engine channel's own list, as for audio channels.
    ''' </summary>
    Public Property AudioEngineChannel As AudioEngine.MidiChannel
        Get
            Return wAudioEngineChannel
        End Get
        Set(value As AudioEngine.MidiChannel)
            wAudioEngineChannel = value
            ' The channel and the engine now share one automation list, so changes made through
            ' util_ChangeAutoValue reach the engine.
            Automation = value.AutomationObjs
        End Set
    End Property

    Public Sub New(Project As ProjectClass)
        Me.Project = Project
        ID = Project.IDCounter
        AudioEngineEvents = New MidiEventsData
        ' The event data uses the engine's own MidiClock, so event timing follows the engine.
        AudioEngineEvents.MidiClock = Project.AudioEngineOBJ.MidiClock
        If mnuOutputMidiChannel Is Nothing Then
            pvCreate_MidiOutputChannelMenu()
        End If
    End Sub

    Public Property UseGMSet() As Boolean
        Get
            ' Always True, and the setter discards its value, so PatchText and ShowPatchMenu
            ' always take the GM branch.
            Return True
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    Public Property AutomationMode As iAudioChannelDefinitions.AutomationMode_Enum Implements iMidiChannel.AutomationMode
        Get
            Return wAutomationMode
        End Get
        Set(value As iAudioChannelDefinitions.AutomationMode_Enum)
            wAutomationMode = value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property


    Public Property ChannelName As String Implements iMidiChannel.ChannelName
        Get
            Return wChannelName
        End Get
        Set(ByVal value As String)
            wChannelName = value
            RaiseEvent UpdateTitleBar(Me)
        End Set
    End Property

    Public Property OutputInstrumentID As Long
        Get
            Return wOutputInstID
        End Get
        Set(value As Long)

            ' Detaches this engine channel from the previously assigned instrument before storing
            ' the new ID, even when the old ID is 0. Setting 0 leaves the channel with no
            ' instrument input.
            Project.VSTi.Util_RemoveMidiChannelFromVSTi(wOutputInstID, Me.AudioEngineChannel.ObjectID)
            wOutputInstID = value
            If value <> 0 Then
                Dim VSTi = Project.VSTi.GetVSTInstrument(value)
                ' The engine channel becomes a MIDI input of the chosen instrument's effect
                ' object, which routes its events to that instrument.
                VSTi.VSTFx.MidiInputs.Add(Me.AudioEngineChannel)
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


    Public Property Enabled As Boolean Implements iMidiChannel.Enabled
        Get
            Return wEnabled
        End Get
        Set(value As Boolean)
            wEnabled = value
        End Set
    End Property
    Public Property EventsColorRGB As Integer Implements iMidiChannel.EventsColorRGB, iChannelCommonProperties.EventsColorRGB
        Get
            Return wEventsColorRGB
        End Get
        Set(ByVal value As Integer)
            wEventsColorRGB = value
        End Set
    End Property

    Public ReadOnly Property HeightPixels As Integer Implements iMidiChannel.HeightPixels
        Get
            Return wHeightPixels
        End Get
    End Property

    Public ReadOnly Property InputName As String Implements iMidiChannel.InputName
        Get
            Return wInput
        End Get
    End Property

    Public Property MonitorInput As Boolean Implements iMidiChannel.MonitorInput
        Get
            Return wMonitorInput
        End Get
        Set(value As Boolean)
            wMonitorInput = value

            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Property Mute As Boolean Implements iMidiChannel.Mute
        Get
            Return wMute
        End Get
        Set(ByVal value As Boolean)
            wMute = value

            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelMuteChanged, Nothing, Nothing)
        End Set
    End Property


    Public ReadOnly Property OutputName As String Implements iMidiChannel.OutputName
        Get
            ' An ID of 0 means no instrument is assigned and shows as "-".
            If wOutputInstID = 0 Then
                Return "-"
            Else
                Dim VSTi = Project.VSTi.GetVSTInstrument(wOutputInstID)
                Return VSTi.DisplayName
            End If
        End Get
    End Property

    Public Property OutputMidiChannel As Integer Implements iMidiChannel.OutputMidiChannel
        Get
            Return AudioEngineChannel.OutputChannel
        End Get
        Set(value As Integer)
            ' Masking with 15 keeps the low four bits, so 16 becomes 0 and 17 becomes 1; the
            ' getter returns the engine's stored value.
            AudioEngineChannel.OutputChannel = value And 15 '0-> 15
            wOutputMidiChannelN = AudioEngineChannel.OutputChannel
        End Set
    End Property


    Public Overloads Property Pan As Integer
        Get
            Return wPan
        End Get
        Set(ByVal value As Integer)
            wPan = value
            AudioEngineChannel.Pan = value
            ' MIDI controller 10 is pan in the MIDI standard, so a pan automation lane follows the
            ' knob.
            util_ChangeAutoValue(10, value)
        End Set
    End Property
    Private Property iMidiChannel_Pan As Double Implements iMidiChannel.Pan
        Get
            ' Maps 0..127 to -1..1: 0 gives -1, 127 gives 1, 64 gives about 0.008.
            Return wPan / 127 * 2 - 1
        End Get
        Set(ByVal value As Double)
            ' Inverse mapping truncated by Int: -1 gives 0, 0 gives Int(63.5) = 63, 1 gives 127.
            value = Int((value + 1) * 63.5)
            Me.Pan = CInt(value)
        End Set
    End Property

    ''' <summary>
    ''' Finds the first Midi_Controller automation lane for ControllerN and stores NewValue scaled
    ''' to 0..1 (NewValue / 127) in point 1. Point 0 also gets the new value when the lane has at
    ''' most two points and point 0 held the same value as point 1. Example: points 0.5 and 0.5 with
    ''' NewValue 127 become 1.0 and 1.0. The lane must hold at least two points, because index 1 is
    ''' read unconditionally.
    ''' </summary>
    Private Sub util_ChangeAutoValue(ControllerN As Integer, NewValue As Integer)
        'Change automation value ONLY IF THERE ARE two points (one point = constant)
        Dim Auto As AutomationClass = Nothing
        For Each aa In Automation
            If aa.AutomationType = AutomationClass.AutomationType_ENUM.Midi_Controller AndAlso aa.MidiControllerNumber = ControllerN Then
                Auto = aa
                Exit For
            End If
        Next
        If Auto IsNot Nothing Then

            Dim oldvalue = Auto.Points(1).Value
            Dim pIndex As Integer = 0
            ' With more than two points pIndex becomes 2, and the pIndex = 0 test below then
            ' fails, so only point 1 changes.
            If Auto.Points.Count > 2 Then pIndex = 2
            Auto.Points(1).Value = NewValue / 127
            ' Point 0 is updated only when it matched the old point-1 value, so a two-point lane
            ' that already had distinct values keeps its first point.
            If Auto.Points(pIndex).Value = oldvalue AndAlso pIndex = 0 Then
                Auto.Points(pIndex).Value = NewValue / 127
            End If
        End If
    End Sub


    Public Property Record As Boolean Implements iMidiChannel.Record
        Get
            Return wRecord
        End Get
        Set(ByVal value As Boolean)
            wRecord = value


            RaiseEvent UpdateProperties(Me)
        End Set
    End Property

    Public Event Resize As iMidiChannel.ResizeEventHandler Implements iMidiChannel.Resize

    Public Function ShowInputDeviceMenu(ByVal Owner As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowInputDeviceMenu
        Dim mnu As New ContextMenu
        mnu.MenuItems.Add("Input 1", AddressOf InputMenu_Click)
        mnu.MenuItems.Add("Input 2", AddressOf InputMenu_Click)
        Dim OldName As String = wInput
        ' The choice is read right after Show and DoEvents, which relies on InputMenu_Click having
        ' already updated wInput by then.
        mnu.Show(Owner, New Point(X, Y))
        Application.DoEvents()
        ' Reports a change only when the selected text differs, so choosing the current input
        ' returns False.
        If OldName <> wInput Then Return True
        Return False
    End Function

    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        wInput = CType(sender, MenuItem).Text
    End Sub


    Public Function ShowOutputDeviceMenu(ByVal Owner As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean Implements iMidiChannel.ShowOutputDeviceMenu
        Dim mnu As New ContextMenu
        For Each VSTInstr As VstInstrument In Project.VSTi.VSTInstrumentList
            ' Each item's Tag carries the instrument ID, which OutputMenu_Click reads back.
            Dim MnuItem As MenuItem = mnu.MenuItems.Add(VSTInstr.DisplayName, AddressOf OutputMenu_Click)
            MnuItem.Tag = VSTInstr.ID
        Next
        Dim OldVal As String = CStr(wOutputInstID)
        mnu.Show(Owner, New Point(X, Y))
        Application.DoEvents()
        ' The old ID was kept as a string and is converted back to a number to compare with the
        ' value OutputMenu_Click may have set through OutputInstrumentID.
        If CDbl(OldVal) <> wOutputInstID Then Return True
        Return False
    End Function

    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ID As Long = CLng(CType(sender, MenuItem).Tag)
        ' Goes through the property setter so the channel is detached from the old instrument and
        ' attached to the new one.
        OutputInstrumentID = ID
    End Sub

    Public Property Solo As Boolean Implements iMidiChannel.Solo
        Get
            Return wSolo
        End Get
        Set(ByVal value As Boolean)
            wSolo = value


            RaiseEvent UpdateProperties(Me)
            RaiseEvent MsgToProject(Me, MsgToProjectENUM.ChannelSoloChanged, Nothing, Nothing)
        End Set
    End Property

    Public Property TitleColorIndex As Integer Implements iMidiChannel.TitleColorIndex
        Get
            Return wTitleColorIndex
        End Get
        Set(ByVal value As Integer)
            wTitleColorIndex = value
        End Set
    End Property


    Public Property Volume() As Integer Implements iMidiChannel.Volume
        Get
            Return wVolume
        End Get
        Set(ByVal NewValue As Integer)
            wVolume = NewValue
            AudioEngineChannel.Volume = NewValue
            ' MIDI controller 7 is channel volume in the MIDI standard; its automation lane is
            ' kept in step.
            util_ChangeAutoValue(7, NewValue)
        End Set
    End Property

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


    Public Property Velocity As Integer Implements iMidiChannel.Velocity
        Get
            Return wVelocity
        End Get
        Set(ByVal value As Integer)
            wVelocity = value
            ' Example: Velocity 50 sets VelocityFactor 0.5, and 150 sets 1.5.
            AudioEngineChannel.VelocityFactor = value / 100
        End Set
    End Property

    Public ReadOnly Property BankText As String Implements iMidiChannel.BankText
        Get
            Return CStr(AudioEngineChannel.Bank)
        End Get
    End Property

    Public ReadOnly Property PatchText As String Implements iMidiChannel.PatchText
        Get
            If Not AudioEngineChannel.Patch.HasValue Then
                Return "None"
            Else
                ' Patch is nullable; the HasValue test above ensures GMPatchName and .Value get a
                ' number.
                If UseGMSet Then Return MidiGMSet.GMPatchName(AudioEngineChannel.Patch)
                Return CStr(AudioEngineChannel.Patch.Value)
            End If
        End Get
    End Property
    Public Function ShowBankMenu(OwnerCtrl As Control, x As Integer, y As Integer) As Boolean Implements iMidiChannel.ShowBankMenu
        'Select Bank

        Dim BankString = InputBox("Please type the bank number (0 - 16384)", "Midi Bank number", BankText)
        ' InputBox returns an empty string on cancel or empty input, and then nothing changes and
        ' False is returned.
        If BankString <> "" Then
            Dim bankN As Integer
            Try
                ' Text that is not a number falls into the Catch and selects bank 0.
                bankN = CInt(BankString)
            Catch ex As Exception
                bankN = 0
            End Try
            ' The undo state is saved before Bank is written so it captures the previous bank;
            ' ForceUndo False lets Project.Undo.ShouldAddUndo decide whether a new entry is added.
            SaveUndoState("Change bank", UndoStateTypeENUM.MidiInstrumentSettings, 3, 0, False)
            ' Out-of-range input is passed to Util.FixBound with 0 and 16384 as the bounds before
            ' it reaches the engine.
            bankN = Util.FixBound(bankN, 0, 16384)
            AudioEngineChannel.Bank = bankN
            Return True

        End If
        Return False
    End Function
    Public Function ShowPatchMenu(OwnerCtrl As Control, x As Integer, y As Integer) As Boolean Implements iMidiChannel.ShowPatchMenu

        'Select patch
        Dim MenuToshow As ContextMenu
        If UseGMSet Then
            MenuToshow = MidiGMSet.GMInstrumentsMenu
        Else
            MenuToshow = MidiGMSet.NumberedInstrumentsMenu
        End If
        'Select Instrument (program change)
        MidiGMSet.mnuSelectedPatch = -1
        MenuToshow.Show(OwnerCtrl, New Point(x, y))
        Application.DoEvents()
        ' mnuSelectedPatch was set to -1 just before Show, so -1 here means the menu closed with
        ' no pick.
        If MidiGMSet.mnuSelectedPatch <> -1 Then
            ' ForceUndo True adds an undo entry on every patch change, unlike the bank and
            ' output-channel changes.
            SaveUndoState("Change Patch", UndoStateTypeENUM.MidiInstrumentSettings, 2, 0, True)
            ' 1000 is the menu's value for the "None" item; it clears Patch to Nothing, which
            ' PatchText shows as "None".
            If MidiGMSet.mnuSelectedPatch = 1000 Then 'None
                AudioEngineChannel.Patch = Nothing
            Else
                AudioEngineChannel.Patch = MidiGMSet.mnuSelectedPatch
            End If
            Return True

        End If
        Return False
    End Function
    Public Property Transpose As Integer Implements iMidiChannel.Transpose
        Get
            Return wTranspose
        End Get
        Set(ByVal value As Integer)
            wTranspose = value
            AudioEngineChannel.Transpose = value
        End Set
    End Property

    Public Sub SetHeight(ByVal NewHeight As Integer) Implements iChannelCommonProperties.SetHeight
        wHeightPixels = NewHeight
    End Sub


    Public Overrides ReadOnly Property EventsObj As Object
        Get
            Return AudioEngineEvents
        End Get
    End Property

    Public Property Selected As Boolean Implements iMidiChannel.Selected, iChannelCommonProperties.Selected
        Get
            Return wSelected
        End Get
        Set(ByVal value As Boolean)
            ' Leaving early when the value is unchanged avoids a needless redraw and a duplicate
            ' ChannelSelected event.
            If wSelected = value Then Exit Property
            wSelected = value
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


    Public Sub RaiseEvent_StartPlayback()
        RaiseEvent StartPlayback()
    End Sub

    Public Sub RaiseEvent_StopPlayback()
        RaiseEvent StopPlayback()
    End Sub

    Public Sub SaveUndoState(Title As String, UndoType As UndoStateTypeENUM, TypeID As Integer, DataStoreMode As Integer, ForceUndo As Boolean) Implements iMidiChannel.SaveUndoState

        'NOte: DataStoreMode not used in Midi

        Dim SaveOK As Boolean
        ' Without ForceUndo, Project.Undo.ShouldAddUndo is asked whether an entry for this
        ' channel, type and TypeID should be added.
        If ForceUndo = False Then
            SaveOK = Project.Undo.ShouldAddUndo(ID, UndoType, TypeID)
        Else
            SaveOK = True
        End If
        If SaveOK Then
            ' TypeID is cast to UndoClass.InternalType, so callers pass values of that enum: 1 for
            ' output channel, 2 for patch, 3 for bank.
            Dim Undo As New UndoClass(Title, ID, UndoType, CType(TypeID, UndoClass.InternalType))
            Select Case UndoType
                Case UndoStateTypeENUM.SignalSettings
                    Dim USs As New UndoState.ChannelSignalSettings
                    ' The state is captured from the project by channel ID before the caller
                    ' applies its change, so restoring it brings back the old settings.
                    USs.SaveState(Project, ID)
                    Undo.States.Add(USs)
                Case UndoStateTypeENUM.MidiInstrumentSettings
                    Dim US As New UndoState.ChannelInstrumentSettings
                    US.SaveState(Project, ID)
                    Undo.States.Add(US)
                ' Only SignalSettings and MidiInstrumentSettings undo types are handled; any other type
                ' throws.
                Case Else
                    Throw New Exception("TODO")
            End Select

            Project.Undo.AddUndo(Undo)

        End If
    End Sub

    Public Property EditMode As Definitions.EditModeENUM Implements iChannelCommonProperties.EditMode
        Get
            Return wEditMode
        End Get
        Set(ByVal value As Definitions.EditModeENUM)
            wEditMode = value
        End Set
    End Property

    Public ReadOnly Property AutomationInfo As iAutomation Implements iMidiChannel.AutomationInfo
        Get
            Return iAutomationOBJ
        End Get
    End Property

    Public Overloads Sub ClearChannelSelection() Implements iMidiChannel.ClearChannelSelection
        Project.Util.ClearChannelSelection()
    End Sub

    Public Overloads Sub TitleBarDoubleClick() Implements iMidiChannel.TitleBarDoubleClick
        Dim chName = InputBox("New Name", "Change track name", ChannelName)
        If chName <> "" Then
            ' The undo entry is built before ChannelName changes so its saved state holds the old
            ' name; cancelling the box, which yields an empty string, records nothing.
            Dim undo = New UndoClass("change track name", ID, BriteRel.UndoStateTypeENUM.ChannelSettings, UndoClass.InternalType.None)
            Dim s1 = New UndoState.ChannelPropertiesChange
            s1.SaveState(Project, ID)
            undo.States.Add(s1)
            Project.Undo.AddUndo(undo)
            ' Setting ChannelName raises UpdateTitleBar, and the redraw call below refreshes the
            ' track controller as well.
            ChannelName = chName
            Project.RaiseEvent_RedrawTrackController(Me, ID)
        End If

    End Sub

    Public Overloads Sub TitleBarRightClick() Implements iMidiChannel.TitleBarRightClick
        RaiseEvent TitleBar_RightClick(ID)
    End Sub

    Private Sub MidiChannel_UpdateALL() Handles Me.UpdateALL
    End Sub

    Public Property Visible As Boolean Implements iChannelCommonProperties.Visible
        Get
            Return wVisible
        End Get
        Set(value As Boolean)
            wVisible = value
        End Set
    End Property

    ' -------------------------------------------------------------------------------------------------------------------------------------------------
    '            iMidiChannel
    ' -------------------------------------------------------------------------------------------------------------------------------------------------

    Public ReadOnly Property iID As Long Implements iChannelCommonProperties.iID
        Get
            Return ID
        End Get
    End Property
    Private ReadOnly Property iMidiChannel_ID() As Long Implements iMidiChannel.ID
        Get
            Return ID
        End Get
    End Property
    Public Property Title As String Implements iChannelCommonProperties.Title
        Get
            Return ChannelName
        End Get
        Set(value As String)

            ' Title is an alias for ChannelName, so setting it also raises UpdateTitleBar.
            ChannelName = value
        End Set
    End Property

    Public Overrides Sub AutomationFistPointChanged(AutoType As Integer, ControllerN As Integer, NewValue As Double)

    End Sub

    Public Function ShowOutputMidiChannelMenu(OwnerCtrl As Control, x As Integer, y As Integer) As Boolean Implements iMidiChannel.ShowOutputMidiChannelMenu

        ' Cleared before showing so a selection left over from an earlier call, by any instance,
        ' is not taken as a new pick.
        MidiOutput_SelectedChannel = -1
        With mnuOutputMidiChannel.MenuItems
            For cnt = 0 To 15
                ' wOutputMidiChannelN is 0-based like the item index, so item cnt shows the number
                ' cnt + 1.
                If cnt = wOutputMidiChannelN Then
                    .Item(cnt).Checked = True
                Else
                    .Item(cnt).Checked = False
                End If
            Next
        End With
        mnuOutputMidiChannel.Show(OwnerCtrl, New Point(x, y))
        Application.DoEvents()

        ' When nothing was picked the function ends without a Return and yields the Boolean
        ' default, False.
        If MidiOutput_SelectedChannel <> -1 Then
            ' The undo state is saved before OutputMidiChannel is written so it holds the old
            ' channel.
            SaveUndoState("Change midi output channel", UndoStateTypeENUM.MidiInstrumentSettings, 1, 0, False)
            ' The setter masks the value to 0..15 and refreshes wOutputMidiChannelN for the next
            ' check mark.
            OutputMidiChannel = MidiOutput_SelectedChannel
            RaiseEvent UpdateInstrumentSettings(Me)
            Return True
        Else

        End If

    End Function

    ''' <summary>
    ''' Builds sixteen items labelled "1" to "16", all wired to the same shared callback.
    ''' </summary>
    Private Shared Sub pvCreate_MidiOutputChannelMenu()
        'static to create the menu only once
        mnuOutputMidiChannel = New ContextMenu
        For cnt = 0 To 15
            Dim mi As MenuItem
            mi = New MenuItem(CStr(cnt + 1))
            AddHandler mi.Click, AddressOf MidiOutputChannelMenuCallBack

            mnuOutputMidiChannel.MenuItems.Add(mi)
        Next
    End Sub
    Private Shared Sub MidiOutputChannelMenuCallBack(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Turns the 1-based label back into the 0-based channel number: item "1" gives 0 and "16"
        ' gives 15.
        MidiOutput_SelectedChannel = CInt(CType(sender, MenuItem).Text) - 1
    End Sub

End Class
