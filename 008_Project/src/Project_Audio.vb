' Maps the project's channels onto the audio engine and lets the user choose their inputs and
' outputs. A choice is one Long ID: a device, subgroup or instrument ID in the low bits, with flag
' bits for stereo, subgroup or VST instrument. Menus and lists build these IDs, the name functions
' turn them back into text, and the setup and routing methods plug engine objects together from
' them. RouteChannelToOutput sends a channel to a subgroup, a main fader or the per-output fast
' connectors that the constructor creates. RouteOutputsToDevice then turns main channels and busy
' fast connectors into engine output channels, and both need the engine stopped.
Imports VSTManager
Imports AudioEngine
Imports GlobalDefinitions
Imports GlobalDefinitions.Util

Public Class Project_Audio
    ''' <summary>
    ''' The mask keeps the low 44 bits, and each flag sits above it (bits 44, 48 and 52), so "And
    ''' IDMask" strips every flag. As long as a base ID fits in the mask, "ID + StereoFlag" gives
    ''' the same value as "ID Or StereoFlag". For example, device 4 stereo is 4 +
    ''' &amp;H100000000000, and masking it returns 4.
    ''' </summary>
    Public Const IDMask As Long = &HFFFFFFFFFFFL
    Public Const StereoFlag As Long = &H100000000000L
    Public Const SubgroupFlag As Long = &H1000000000000L
    Public Const VstInstrumentFlag As Long = &H10000000000000L

    Private Project As ProjectClass
    ''' <summary>
    ''' ShowOutputDevicesMenu sets this to -1 just before showing its menu, and OutputMenu_Click
    ''' overwrites it with the clicked item's Tag, so -1 means nothing was picked.
    ''' </summary>
    Private ClickedItem As Long
    ''' <summary>
    ''' The text counterpart for ShowInputDevicesMenu: cleared to "" before the menu is shown and
    ''' filled from the clicked item's Tag, which can carry a ";channel" suffix.
    ''' </summary>
    Private ClickedItemSTR As String

    'This collection contains all fast connectors (external outputs).
    'This collection is stored in the project because the same fast connector is 
    'used in DesignAudio and in LiveAudio
    Public OutputFastConnectors As New List(Of FastConnector)

    Private EngineSuspended As Boolean

    Public Sub New(ByVal wProject As ProjectClass)
        Project = wProject

        'Create a fast connector for each output of the sound card
        For Each ASIODevice As DeviceID In AE.ASIOOutputs
            Dim FC As New FastConnector(AE.SampleRate)


            ' GetFastConnector, RouteChannelToOutput and RouteOutputsToDevice find each connector
            ' by this device ID, so it must match the ASIO output's ID exactly.
            FC.OutputDeviceID = ASIODevice.ID
            OutputFastConnectors.Add(FC)
        Next

        ' The aux menu holds this single item, which ShowAuxWorkAreaContextMenu reaches as
        ' MenuItems(0) and fills with the aux channels.
        AuxWorkAreaContextMenu.MenuItems.Add("Insert send")
    End Sub

    ''' <summary>
    ''' Linear search on the exact device ID, returning Nothing when no output matches. Callers pass
    ''' IDs already stripped of flags with IDMask.
    ''' </summary>
    Public Function GetFastConnector(ByVal OutputID As Long) As FastConnector
        For Each FC In OutputFastConnectors
            If FC.OutputDeviceID = OutputID Then Return FC
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates an engine channel at the engine sample rate and registers it in the engine list for
    ''' the source channel's type. Only input channels are also plugged to the source's event feed.
    ''' An unsupported type throws before the new object is added to any list.
    ''' </summary>
    Public Function Create_AE_AudioChannel(ByVal SrcChannel As AudioChannel) As AudioEngine.AudioChannel
        Dim OBJ As New AudioEngine.AudioChannel(AE.SampleRate)

        Select Case SrcChannel.Type
            Case AudioChannel.AudioChannelType.Input
                'Plug src channel DataOut to AudioChannel object:
                OBJ.PlugChannel(SrcChannel.AudioEngineEvents)
                Project.AudioEngineOBJ.InputChannels.Add(OBJ)
            Case AudioChannel.AudioChannelType.SubGroup
                Project.AudioEngineOBJ.SubGroupsChannels.Add(OBJ)
            Case AudioChannel.AudioChannelType.Aux
                Project.AudioEngineOBJ.AuxiliarChannels.Add(OBJ)
            Case AudioChannel.AudioChannelType.Main
                Project.AudioEngineOBJ.MainChannels.Add(OBJ)
            Case Else
                Throw New Exception("Create_AE_AudioChannel - Channel type not supported")
        End Select

        Return OBJ
    End Function

    Public Sub Create_AE_AudioRoute()
    End Sub

    ''' <summary>
    ''' Takes VST instrument connectors and device inputs off the channel's engine inputs and frees
    ''' each one. Other input types, such as routed channels or connectors, stay plugged.
    ''' </summary>
    Public Sub ClearChannelInput(ByVal ChannelID As Long)
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)

        With Chn.AudioEngineChannel
Retry:
            Dim I As Integer
            Dim Inp As DataFlow_ParentClass
            ' After each RemoveAt the later inputs shift down and Count shrinks, so the scan jumps
            ' back to Retry and restarts from index 0. It ends only when a full pass finds nothing
            ' left to remove.
            For I = 0 To .Inputs.Count - 1
                Inp = .Inputs(I)
                If TypeOf (Inp) Is VSTInstrumentConnector Then
                    .Inputs.RemoveAt(I)
                    Inp.Free(True)
                    GoTo Retry
                ElseIf TypeOf (Inp) Is DeviceInput Then
                    .Inputs.RemoveAt(I)
                    Inp.Free(True)
                    GoTo Retry
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Plugs the input that the channel's InputDeviceID names into its engine channel: a VST
    ''' instrument connector for an instrument ID, else a device input of one device, or of two
    ''' for a stereo ID. An ID that names nothing leaves the channel without an input.
    ''' </summary>
    Public Sub SetupChannelInput(ByVal ChannelID As Long)
        Dim Chn As AudioChannel = Project.AudioChannel(ChannelID)
        Dim InputID As Long = Chn.InputDeviceID
        ' The flag test works on the raw ID. For an instrument, the masked ID is the instrument's
        ' own ID, and the channel's InputDeviceVSTChannel picks which instrument output feeds it.
        If (InputID And VstInstrumentFlag) > 0 Then
            Dim Instrument As VstInstruments.VstInstrument = Project.VSTi.GetVSTInstrument(InputID And IDMask)
            If Instrument Is Nothing Then Exit Sub
            Dim Conn As New VSTInstrumentConnector
            Conn.VSTInputObj = Instrument.VSTFx
            Conn.VSTOutputChannel = Chn.InputDeviceVSTChannel
            Chn.AudioEngineChannel.PlugChannel(Conn)
        Else
            Dim DevIndex As Integer = -1
            For I As Integer = 0 To AE.ASIOInputs.Count - 1
                ' The device is matched on the masked ID, and its position is kept because stereo
                ' uses the next entry in the list as its right side.
                If AE.ASIOInputs(I).ID = (InputID And IDMask) Then DevIndex = I : Exit For
            Next
            If DevIndex = -1 Then Exit Sub
            Dim Inp As New DeviceInput(AE.SampleRate)
            Inp.DeviceIDs(0) = AE.ASIOInputs(DevIndex)
            ' Stereo is only honoured when a following input exists. For the last device the flag
            ' is ignored and the input stays mono with one device.
            If (InputID And StereoFlag) > 0 AndAlso DevIndex < AE.ASIOInputs.Count - 1 Then
                Inp.DeviceIDs(1) = AE.ASIOInputs(DevIndex + 1)
                Inp.TotalDevices = 2
            End If
            Inp.MessageToHost = AddressOf Project.MessageToHost
            Inp.Enabled = True
            Chn.AudioEngineChannel.PlugChannel(Inp)
        End If
    End Sub

    ''' <summary>
    ''' Tries the name against single inputs first, then against the joined names of each
    ''' even-indexed pair. A pair match returns the left device's ID plus StereoFlag. Matching
    ''' ignores case, and -1 means no match or no inputs.
    ''' </summary>
    Public Function GetInputDeviceID_by_Name(ByVal InputName As String) As Long
        If AE.ASIOInputs.Count > 0 Then
            Dim I As Integer, CurName As String
            Dim LCaseInputName As String = LCase(InputName)

            'Look for exact names first:
            For Each Dev As DeviceID In AE.ASIOInputs
                If LCaseInputName = LCase(Dev.DisplayName) Then Return Dev.ID
            Next

            'Look for STEREO INPUTS NOW:
            For I = 0 To AE.ASIOInputs.Count - 2 Step 2
                Dim Dev As DeviceID = AE.ASIOInputs(I)
                CurName = LCase(JoinInputNames(Dev.DisplayName, AE.ASIOInputs(I + 1).DisplayName))
                If CurName = LCaseInputName Then
                    Return Dev.ID + StereoFlag
                End If
            Next

            Return -1
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Shows a context menu with Mono, Stereo and Instruments branches and returns the picked ID,
    ''' or -1 if nothing was chosen. The item whose tag equals CurID is checked. For instruments
    ''' with more than two outputs, CurOutputChannel is both read to check the current output pair
    ''' and written with the chosen pair.
    ''' </summary>
    Public Function ShowInputDevicesMenu(ByVal CurID As Long, ByRef CurOutputChannel As Integer, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Long
        Dim ctxMenu As New ContextMenu

        If AE.ASIOInputs.Count > 0 Then
            Dim mMono As New MenuItem("Mono")

            For Each IN_Dev As DeviceID In AE.ASIOInputs
                Dim wItem As New MenuItem(IN_Dev.DisplayName, AddressOf InputMenu_Click)

                wItem.Tag = IN_Dev.ID
                If (IN_Dev.ID = CurID) Then wItem.Checked = True
                mMono.MenuItems.Add(wItem)
            Next

            Dim mStereo As New MenuItem("Stereo")
            For I = 0 To AE.ASIOInputs.Count - 2 Step 2
                Dim IN_Dev As DeviceID = AE.ASIOInputs(I)
                Dim wItem As New MenuItem(JoinInputNames(IN_Dev.DisplayName, AE.ASIOInputs(I + 1).DisplayName), AddressOf InputMenu_Click)
                ' Stereo tags use the same pairing as GetInputDeviceID_by_Name, so an ID from
                ' either place checks the same menu item.
                wItem.Tag = IN_Dev.ID + StereoFlag
                If (IN_Dev.ID + StereoFlag = CurID) Then wItem.Checked = True
                mStereo.MenuItems.Add(wItem)
            Next

            ctxMenu.MenuItems.Add(mMono)
            ctxMenu.MenuItems.Add(mStereo)

        End If

        If Project.VSTi.VSTInstrumentList.Count > 0 Then
            'VST instruments
            Dim mInstruments As New MenuItem("Instruments")
            For I = 0 To Project.VSTi.VSTInstrumentList.Count - 1
                Dim FoundCurrentItem As Boolean = False
                Dim Instrument As VstInstruments.VstInstrument = Project.VSTi.VSTInstrumentList(I)

                Dim wItem As New MenuItem(Instrument.DisplayName, AddressOf InputMenu_Click)
                wItem.Tag = Instrument.ID + VstInstrumentFlag

                mInstruments.MenuItems.Add(wItem)
                ' Instruments with two or fewer outputs are a single clickable item. With more,
                ' each sub-item names an output pair, and its tag carries the zero-based first
                ' output after a ";". For example, 4 outputs give "Output 1-2 (Default)" tagged
                ' ";0" and "Output 3-4" tagged ";2".
                If Instrument.Outputs > 2 Then
                    'More than 2 outputs:
                    For J = 1 To Instrument.Outputs Step 2
                        Dim suffix As String = ""
                        If J = 1 Then suffix = " (Default)"
                        Dim wItem2 As New MenuItem("Output " & J & "-" & J + 1 & suffix, AddressOf InputMenu_Click)
                        wItem2.Tag = (Instrument.ID + VstInstrumentFlag) & ";" & J - 1      ';<- tells which channel to use

                        If Instrument.ID + VstInstrumentFlag = CurID AndAlso CurOutputChannel = J - 1 Then
                            wItem2.Checked = True
                            FoundCurrentItem = True
                        End If
                        wItem.MenuItems.Add(wItem2)
                    Next
                End If

                ' The instrument's parent item is checked only when it is current and none of its
                ' output sub-items already took the check.
                If FoundCurrentItem = False AndAlso Instrument.ID + VstInstrumentFlag = CurID Then
                    wItem.Checked = True
                End If
            Next

            ctxMenu.MenuItems.Add(mInstruments)
        End If

        If ctxMenu.MenuItems.Count > 0 Then
            ClickedItemSTR = ""
            ctxMenu.Show(OwnerCtrl, New Point(X, Y))
            ' DoEvents lets the pending click handler run, so ClickedItemSTR holds the choice
            ' before it is read. An empty string means the menu closed with no pick.
            System.Windows.Forms.Application.DoEvents()

            If ClickedItemSTR = "" Then Return -1

            ' A ";" marks an instrument output pair, which sets CurOutputChannel. Mono, stereo and
            ' plain instrument tags are Longs stored as text and parsed back whole, and take the
            ' first output pair.
            If ClickedItemSTR.Contains(";") Then
                Dim Ar() As String = Split(ClickedItemSTR, ";")
                CurOutputChannel = CInt(Ar(1))
                Return CLng(Ar(0))
            Else
                CurOutputChannel = 0
                Return CLng(ClickedItemSTR)
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Fills the list with the same mono and stereo entries and IDs as the input menu, each also
    ''' keeping the left DeviceID. The item whose text matches SelectedInputTitle, ignoring case,
    ''' becomes selected, and a later match replaces an earlier one. Returns False without touching
    ''' the list when there are no inputs.
    ''' </summary>
    Public Function LoadInputList(ByRef wList As ListBox, ByVal SelectedInputTitle As String) As Boolean
        If AE.ASIOInputs.Count > 0 Then
            For Each IN_Dev As DeviceID In AE.ASIOInputs
                Dim wItem As New StringWithTag_EX1(Of DeviceID)

                wItem.Tag = IN_Dev.ID
                wItem.Text = IN_Dev.DisplayName
                wItem.Tag2 = IN_Dev
                wList.Items.Add(wItem)

                If StrComp(wItem.Text, SelectedInputTitle, CompareMethod.Text) = 0 Then wList.SelectedItem = wItem
            Next

            For I = 0 To AE.ASIOInputs.Count - 2 Step 2
                Dim IN_Dev As DeviceID = AE.ASIOInputs(I)
                Dim wItem As New StringWithTag_EX1(Of DeviceID)(JoinInputNames(IN_Dev.DisplayName, AE.ASIOInputs(I + 1).DisplayName))

                wItem.Tag = IN_Dev.ID + StereoFlag
                wItem.Tag2 = IN_Dev
                wList.Items.Add(wItem)

                If StrComp(wItem.Text, SelectedInputTitle, CompareMethod.Text) = 0 Then wList.SelectedItem = wItem
            Next

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the output menu and returns the clicked tag through ClickedItem, or -1 when there are
    ''' no outputs or nothing was clicked. In MainFaderMode only stereo pairs are offered. The
    ''' SubGroups branch appears only when subgroups exist and neither HideSubs nor MainFaderMode is
    ''' set.
    ''' </summary>
    Public Function ShowOutputDevicesMenu(ByVal CurID As Long, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer, ByVal MainFaderMode As Boolean, ByVal HideSubs As Boolean) As Long
        Dim I As Integer

        If AE.ASIOOutputs.Count > 0 Then
            Dim ctxMenu As New ContextMenu

            Dim mMono As New MenuItem("Mono")

            For Each Out_Dev As DeviceID In AE.ASIOOutputs
                Dim wItem As New MenuItem(Out_Dev.DisplayName, AddressOf OutputMenu_Click)
                wItem.Tag = Out_Dev.ID
                If (Out_Dev.ID = CurID) Then wItem.Checked = True
                mMono.MenuItems.Add(wItem)
            Next

            Dim mStereo As New MenuItem("Stereo")

            For I = 0 To AE.ASIOOutputs.Count - 2 Step 2
                Dim Out_Dev As DeviceID = AE.ASIOOutputs(I)
                Dim wItem As New MenuItem(pvJoinOutputNames(Out_Dev.DisplayName, AE.ASIOOutputs(I + 1).DisplayName), AddressOf OutputMenu_Click)
                wItem.Tag = Out_Dev.ID + StereoFlag
                If (Out_Dev.ID + StereoFlag = CurID) Then wItem.Checked = True
                mStereo.MenuItems.Add(wItem)
            Next

            Dim mSubGroups As New MenuItem("SubGroups")

            For I = 0 To Project.AudioChannels.Count - 1
                Dim Chn As AudioChannel = Project.AudioChannels(I)
                If Chn.Type = AudioChannel.AudioChannelType.SubGroup Then
                    Dim wItem As New MenuItem(Chn.ChannelName, AddressOf OutputMenu_Click)
                    ' Subgroup choices use the subgroup channel's ID plus SubgroupFlag, so
                    ' RouteChannelToOutput can tell them apart from hardware outputs by that flag.
                    wItem.Tag = Chn.ID + SubgroupFlag
                    If (Chn.ID + SubgroupFlag = CurID) Then wItem.Checked = True
                    mSubGroups.MenuItems.Add(wItem)
                End If
            Next

            If MainFaderMode = False Then ctxMenu.MenuItems.Add(mMono)
            ctxMenu.MenuItems.Add(mStereo)
            If HideSubs = False AndAlso mSubGroups.MenuItems.Count > 0 And MainFaderMode = False Then
                ctxMenu.MenuItems.Add(mSubGroups)
            End If

            ClickedItem = -1
            ctxMenu.Show(OwnerCtrl, New Point(X, Y))
            System.Windows.Forms.Application.DoEvents()

            Return ClickedItem
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Turns an input ID back into display text: the instrument name for a VST ID, otherwise the
    ''' device name, or a joined pair name when the stereo flag is set.
    ''' </summary>
    Public Function GetInputName(ByVal InputID As Long) As String
        If (InputID And VstInstrumentFlag) > 0 Then
            'VST instruments:
            For Each Vst_Instr As VstInstruments.VstInstrument In Project.VSTi.VSTInstrumentList
                If Vst_Instr.ID = (InputID And Project_Audio.IDMask) Then
                    Return Vst_Instr.DisplayName
                End If
            Next
        Else
            Dim I As Integer = 0, BaseID As Long = (InputID And IDMask)

            For Each Dev_ID As DeviceID In AE.ASIOInputs
                If Dev_ID.ID = BaseID Then Exit For
                I += 1
            Next

            ' A stereo ID names the found device and the next one. Without the flag, or when
            ' the device is the last input, the single name is returned. A VST ID with no
            ' matching instrument returns "Error", an input that is not in the list "-".
            If I = AE.ASIOInputs.Count Then Return "-"
            If I < AE.ASIOInputs.Count - 1 And (InputID And StereoFlag) > 0 Then
                Return JoinInputNames(AE.ASIOInputs(I).DisplayName, _
                                      AE.ASIOInputs(I + 1).DisplayName)
            Else
                Return AE.ASIOInputs(I).DisplayName
            End If

        End If
        Return "Error"
    End Function

    ''' <summary>
    ''' Builds a stereo name from two input names. An "Input l"/"Input r" pair becomes "Input L-R".
    ''' "X left"/"X right" becomes "X STEREO" when the rest of both names agrees. Otherwise the
    ''' shared leading characters are kept once, with the second name's differing tail appended
    ''' after a dash.
    ''' </summary>
    Public Shared Function JoinInputNames(ByVal Input1 As String, ByVal Input2 As String) As String
        If StrComp(Input1, "Input l", CompareMethod.Text) = 0 _
            AndAlso StrComp(Input2, "Input r", CompareMethod.Text) = 0 Then Return "Input L-R"

        If InStr(Input1, "left", CompareMethod.Text) > 0 _
            AndAlso InStr(Input2, "right", CompareMethod.Text) > 0 Then
            Dim l_input1 As String = Replace(Input1, "left", "STEREO", 1, , CompareMethod.Text)
            Dim l_input2 As String = Replace(Input2, "right", "STEREO", 1, , CompareMethod.Text)
            If l_input1 = l_input2 Then Return l_input1
        End If

        Dim L1 As Integer = IIf(Len(Input1) < Len(Input2), Len(Input1), Len(Input2))
        Dim I As Integer

        For I = 1 To L1
            If LCase(Mid$(Input1, I, 1)) <> LCase(Mid$(Input2, I, 1)) Then Exit For
        Next

        Dim Part2 As String

        ' If one name is a prefix of the other, the loop runs to L1 + 1. For example, "In" and
        ' "In2" give I = 3 and return "In-2".
        If I > 1 Then
            Part2 = Mid$(Input2, I, Len(Input2) - I + 1)
            Return Input1 & "-" & Part2
        Else
            Return Input1
        End If
    End Function

    ''' <summary>
    ''' Same lookup as GetInputName, but over ASIO outputs. A VST-flagged ID throws instead of
    ''' returning a name, and a device missing from the list returns "-".
    ''' </summary>
    Public Function GetOutputName(ByVal OutputID As Long) As String
        If (OutputID And Project_Audio.VstInstrumentFlag) > 0 Then
            'VST effects:
            Throw New Exception("VST Names not supported")
        End If

        Dim I As Integer = 0, BaseID As Long = (OutputID And IDMask)

        For Each Dev_ID As DeviceID In AE.ASIOOutputs
            If Dev_ID.ID = BaseID Then Exit For
            I += 1
        Next

        If I = AE.ASIOOutputs.Count Then Return "-"
        If I < AE.ASIOOutputs.Count - 1 And (OutputID And StereoFlag) > 0 Then
            Return pvJoinOutputNames(AE.ASIOOutputs(I).DisplayName, _
                                     AE.ASIOOutputs(I + 1).DisplayName)
        Else
            Return AE.ASIOOutputs(I).DisplayName
        End If
    End Function

    ''' <summary>
    ''' Only the exact "output l"/"output r" pair gets a joined name, ignoring case. Any other pair
    ''' is shown by its first output's name.
    ''' </summary>
    Private Function pvJoinOutputNames(ByVal Output1 As String, ByVal Output2 As String) As String
        If StrComp(Output1, "output l", CompareMethod.Text) = 0 _
            AndAlso StrComp(Output2, "output r", CompareMethod.Text) = 0 Then Return "Output L-R"

        Return Output1
    End Function

    Private Sub OutputMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The Tag holds a Long ID set by ShowOutputDevicesMenu, and the assignment converts it to
        ' the Long field.
        Me.ClickedItem = CType(sender, MenuItem).Tag
    End Sub

    Private Sub InputMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.ClickedItemSTR = CType(sender, MenuItem).Tag
    End Sub

    Public Shared Function FormatDeviceName(ByVal Name As String) As String
        Return Name
    End Function

    ''' <summary>
    ''' True when no main channel already uses this exact output ID, flags included. A main fader on
    ''' 4 + StereoFlag therefore does not block a plain 4.
    ''' </summary>
    Public Function ValidMainFaderOutput(ByVal OutputID As Long) As Boolean
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = AudioChannel.AudioChannelType.Main Then
                If Chn.OutputDeviceID = OutputID Then Return False
            End If
        Next
        Return True
    End Function

    Public Shared Function HardwareOutputIsValid(ByVal DeviceID As Long) As Boolean
        For Each Dev As AudioEngine.DeviceID In AE.ASIOOutputs
            If Dev.ID = DeviceID Then Return True
        Next

        Return False
    End Function

    Public Shared Function HardwareInputIsValid(ByVal DeviceID As Long) As Boolean
        For Each Dev As AudioEngine.DeviceID In AE.ASIOInputs
            If Dev.ID = DeviceID Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Finds the main channel whose output ID equals OutputID, after turning a right-hand device of
    ''' a pair into its pair's stereo ID. For example, with outputs at indices 0 and 1 having IDs 4
    ''' and 5, passing 5 + StereoFlag looks for a main fader on 4 + StereoFlag. Passing 4 +
    ''' StereoFlag is left unchanged.
    ''' </summary>
    Public Function GetMainFaderForOutput(ByVal OutputID As Long) As AudioChannel
        Dim DevID As Long = OutputID And Project_Audio.IDMask
        Dim Dev As DeviceID

        For I = 0 To AE.ASIOOutputs.Count - 1
            Dev = AE.ASIOOutputs(I)
            ' Only a device at an odd index changes the lookup: it is the second of a pair, so
            ' the pair's first device is tried with the stereo flag. The match below is exact,
            ' flags included.
            If Dev.ID = DevID And I Mod 2 = 1 Then
                OutputID = AE.ASIOOutputs(I - 1).ID + Project_Audio.StereoFlag
                Exit For
            End If
        Next

        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = AudioChannel.AudioChannelType.Main Then
                If Chn.OutputDeviceID = OutputID Then
                    Return Chn
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Routing precondition: the engine must be stopped, and main channels are rejected. The old
    ''' route is removed first, so a channel is never plugged into two destinations.
    ''' </summary>
    Public Function RouteChannelToOutput(ByVal Chn As AudioChannel) As Boolean
        If Project.AudioEngineOBJ.IsRunning Then
            Throw New Exception("RouteChannelToOutput called with engine running")
        End If
        If Chn.Type = AudioChannel.AudioChannelType.Main Then
            Throw New Exception("RouteChannelToOutput - Main faders not supported")
        End If

        Dim AE As AudioEngine.AE = Project.AudioEngineOBJ
        RemoveChannelFromOutput(Chn)

        If (Chn.OutputDeviceID And Project_Audio.SubgroupFlag) > 0 Then
            'Output goes to a subgroup channel
            Project.AudioChannel(Chn.OutputDeviceID And Project_Audio.IDMask).AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)
        Else
            ' The stereo flag is forced on because main faders are stored with stereo IDs. A
            ' channel on either device of a pair therefore finds the main fader that owns the
            ' pair.
            Dim MChn As AudioChannel = GetMainFaderForOutput(Chn.OutputDeviceID Or Project_Audio.StereoFlag)

            If MChn IsNot Nothing Then
                'Connect channel to main fader:
                MChn.AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)
            Else
                'Output does not go to a main fader, and does not go to a subgroup channel either, so it goes to the hardware
                If (Chn.OutputDeviceID And Project_Audio.StereoFlag) > 0 Then
                    'stereo connector
                    If (AE_Util.GetDeviceFromID(Chn.OutputDeviceID And IDMask).ASIO_ChannelNumber Mod 2) = 1 Then
                        'not the first channel, cant connect stereo
                        Throw New Exception("RouteChannelToOutput" + vbNewLine + _
                                            "Uneven channel number being assigned to stereo connector")
                    Else
                        GetFastConnector(Chn.OutputDeviceID And IDMask).PlugChannel(Chn.AudioEngineChannel, 0)
                        ' The right side goes to the fast connector whose device ID is one greater
                        ' than the left one, and the 0 and 1 arguments select the channel's left
                        ' and right sides.
                        GetFastConnector((Chn.OutputDeviceID And IDMask) + 1).PlugChannel(Chn.AudioEngineChannel, 1)
                    End If
                Else
                    GetFastConnector(Chn.OutputDeviceID And IDMask).PlugChannel(Chn.AudioEngineChannel, 0)
                End If
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Searches subgroup and main channel inputs first and returns True at the first match, without
    ''' checking the fast connectors. Otherwise it asks every fast connector to drop the channel and
    ''' returns True if any did, or False if the channel was connected nowhere.
    ''' </summary>
    Public Function RemoveChannelFromOutput(ByVal srcChn As AudioChannel) As Boolean
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = AudioChannel.AudioChannelType.SubGroup OrElse _
                Chn.Type = AudioChannel.AudioChannelType.Main Then
                With Chn.AudioEngineChannel
                    Dim I As Integer
                    Dim Inp As DataFlow_ParentClass
                    For I = 0 To .Inputs.Count - 1
                        Inp = .Inputs(I)
                        If Inp Is srcChn.AudioEngineChannel Then
                            .Inputs.RemoveAt(I)
                            Return True
                        End If
                    Next
                End With
            End If
        Next

        Dim res As Boolean = False

        For Each FC As FastConnector In OutputFastConnectors
            With FC
                If .RemoveChannel(srcChn.AudioEngineChannel) Then res = True
            End With
        Next

        Return res
    End Function

    ''' <summary>
    ''' Moves every non-main channel whose masked output is the main fader's device, or the next
    ''' device, straight into the main fader. For example, a main fader on 4 + StereoFlag takes
    ''' channels on 4 and on 5.
    ''' </summary>
    Public Function RouteChannelsToMainFader(ByVal mainChn As AudioChannel) As Boolean
        Dim DevID As Long = mainChn.OutputDeviceID And Project_Audio.IDMask
        Dim DevID2 As Long = (mainChn.OutputDeviceID And Project_Audio.IDMask) + 1

        For Each Chn As AudioChannel In Project.AudioChannels
            ' A channel routed to a subgroup stays there, whatever its subgroup's ID.
            If Chn.Type <> AudioChannel.AudioChannelType.Main AndAlso (Chn.OutputDeviceID And Project_Audio.SubgroupFlag) = 0 Then
                If (Chn.OutputDeviceID And Project_Audio.IDMask) = DevID Or _
                    (Chn.OutputDeviceID And Project_Audio.IDMask) = DevID2 Then
                    RemoveChannelFromOutput(Chn)
                    mainChn.AudioEngineChannel.PlugChannel(Chn.AudioEngineChannel)
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Re-runs RouteChannelToOutput for every non-main channel on the given device or the next one,
    ''' so it inherits that method's rule that the engine must be stopped. A False result throws
    ''' with the device ID in the message.
    ''' </summary>
    Public Function ReRouteChannels(ByVal OutputDeviceID As Long) As Boolean
        Dim DevID As Long = OutputDeviceID And Project_Audio.IDMask
        Dim DevID2 As Long = (OutputDeviceID And Project_Audio.IDMask) + 1

        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type <> AudioChannel.AudioChannelType.Main Then
                If (Chn.OutputDeviceID And Project_Audio.IDMask) = DevID Or _
                    (Chn.OutputDeviceID And Project_Audio.IDMask) = DevID2 Then

                    If RouteChannelToOutput(Chn) = False Then
                        Throw New Exception("ReRouteChannels - Could not reroute channel: " & OutputDeviceID)
                    End If
                End If
            End If
        Next

        Return True
    End Function

    Public Function RouteOutputsToDevice() As Boolean
        'this function is called when some input is connected to a fast-connector, or a main fader
        If Project.AudioEngineOBJ.IsRunning Then
            Throw New Exception("RouteOutputsToDevice called with engine running")
        End If
        Dim AE As AudioEngine.AE = Project.AudioEngineOBJ

        ' The engine's output list is rebuilt from scratch. Main channels go first, so their
        ' devices are flagged before the fast connectors are checked.
        AE.OutputChannels.Clear()
        Dim OutputChannels(AudioEngine.AE.ASIOOutputs.Count + AudioEngine.AE.ASIOInputs.Count + 10) As Boolean

        'Route main channels:
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = AudioChannel.AudioChannelType.Main AndAlso Chn.OutputDeviceID <> -1 Then
                ' Device IDs index the flags array directly, and each main fader claims its device
                ' and the following one as a stereo pair.
                Dim OutputID As Integer = CInt(Chn.OutputDeviceID And Project_Audio.IDMask)
                Dim OutputID2 As Integer = OutputID + 1
                OutputChannels(OutputID) = True
                OutputChannels(OutputID2) = True

                Dim OutObj As New OutputChannel(AE.SampleRate)
                OutObj.DeviceIDs(0) = AE_Util.GetDeviceFromID(OutputID)
                OutObj.DeviceIDs(1) = AE_Util.GetDeviceFromID(OutputID2)
                OutObj.TotalChannels = 2
                OutObj.InputObj = Chn.AudioEngineChannel

                AE.Util_AddOutputChannel(OutObj)
            End If
        Next

        'Route external connectors:
        For Each FC As FastConnector In OutputFastConnectors
            If FC.InputChannels.Count > 0 Then
                ' A fast connector gets its own mono output channel only when it has inputs and
                ' its device is not already claimed by a main fader's stereo pair.
                If OutputChannels(CInt(FC.OutputDeviceID)) = False Then
                    Dim OutObj As New OutputChannel(AE.SampleRate)
                    OutObj.DeviceIDs(0) = AE_Util.GetDeviceFromID(FC.OutputDeviceID)
                    OutObj.TotalChannels = 1
                    OutObj.InputObj = FC

                    AE.Util_AddOutputChannel(OutObj)
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Finds the aux channel's connector fed by the source channel, post- or pre-fader, and removes
    ''' it while the aux channel is locked. Returning right after the removal keeps the For Each
    ''' from going on over the changed list.
    ''' </summary>
    Public Sub RemoveAuxiliarConnector(ByVal AuxChannel As AudioChannel, ByVal SrcChannel As AudioChannel)
        Dim Conn As InternalConnector
        For Each wConnDT As DataFlow_ParentClass In AuxChannel.AudioEngineChannel.Inputs
            If TypeOf (wConnDT) Is InternalConnector Then
                Conn = CType(wConnDT, InternalConnector)
                If Conn.InputObj Is SrcChannel.AudioEngineChannel OrElse Conn.InputObj Is SrcChannel.AudioEngineChannel.Out_PreFader Then
                    AuxChannel.AudioEngineChannel.LockChannel()
                    'Remove existing data connector
                    AuxChannel.AudioEngineChannel.Inputs.Remove(wConnDT)
                    AuxChannel.AudioEngineChannel.UnlockChannel()
                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the connector that feeds the source channel into the aux channel, whether it taps
    ''' the post-fader channel or the pre-fader output. If none exists, it throws unless
    ''' CreateConnector is set, in which case it adds a new connector fed by the post-fader channel.
    ''' </summary>
    Public Function GetAuxiliarConnector(ByVal SrcChannel As AudioChannel, ByVal AuxID As Long, ByVal CreateConnector As Boolean) As AudioEngine.InternalConnector
        Dim AuxChannel As AudioChannel = Project.AudioChannel(AuxID)

        'Check if a connector has already been created:
        For Each wConnDT As DataFlow_ParentClass In AuxChannel.AudioEngineChannel.Inputs
            If TypeOf (wConnDT) Is InternalConnector Then
                Dim Conn As InternalConnector = CType(wConnDT, InternalConnector)
                If Conn.InputObj Is SrcChannel.AudioEngineChannel OrElse Conn.InputObj Is SrcChannel.AudioEngineChannel.Out_PreFader Then
                    Return CType(wConnDT, InternalConnector)
                End If
            End If
        Next

        If CreateConnector = False Then Throw New Exception("ProjectAudio::GetAuxiliarConnector - Connector not found")

        Dim NewCon As New AudioEngine.InternalConnector(AE.SampleRate, SrcChannel.AudioEngineChannel)

        ' While the engine runs, the aux channel is locked around the add, and the new connector
        ' is initialised with the current ASIO buffer size. On the stopped path Init is not called
        ' here.
        If Project.AudioEngineOBJ.IsRunning = True Then
            AuxChannel.AudioEngineChannel.LockChannel()

            'Add new data connector
            AuxChannel.AudioEngineChannel.Inputs.Add(NewCon)
            NewCon.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)

            AuxChannel.AudioEngineChannel.UnlockChannel()
        Else
            'Engine is stopped, do not lock channel - faster
            AuxChannel.AudioEngineChannel.Inputs.Add(NewCon)
        End If

        Return NewCon
    End Function

    ''' <summary>
    ''' Walks output pairs by their even-indexed left device and returns True as soon as one pair's
    ''' stereo ID is not yet used by a main channel.
    ''' </summary>
    Public Function CanAddNewMainChannel() As Boolean
        For I = 0 To AE.ASIOOutputs.Count - 1 Step 2
            Dim OutDev As DeviceID = AE.ASIOOutputs(I)
            If Project.Audio.ValidMainFaderOutput(OutDev.ID + Project_Audio.StereoFlag) = True Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every non-music audio channel gets the ID of the configured default input, which is -1 when
    ''' that name matches no input. Music channels get -1, and MIDI channels are deselected. Only
    ''' the IDs change here; SetupChannelInput is what plugs an input into the engine.
    ''' </summary>
    Public Sub SetAllChannelsInputToDefaultDevice()
        Dim DeviceID As Long = Project.Audio.GetInputDeviceID_by_Name(GlobalSettings.Engine.DefaultInput)

        For Each OBJ As Object In Project.Channels
            If TypeOf (OBJ) Is AudioChannel Then
                Dim Chn As AudioChannel = OBJ
                If Chn.IsMusicChannel = False Then
                    Chn.InputDeviceID = DeviceID
                Else
                    Chn.InputDeviceID = -1
                End If
            ElseIf TypeOf (OBJ) Is MidiChannel Then
                Dim Chn As MidiChannel = OBJ
                Chn.Selected = False
            End If
        Next
    End Sub

#Region "Audio work area context menu"
    Private AuxWorkAreaContextMenu As New ContextMenu
    ''' <summary>
    ''' Written only by AuxWorkAreaContextMenu_Click, as the clicked aux channel's ID in text form.
    ''' </summary>
    Public AuxWorkAreaContextMenuAnswer As String

    ''' <summary>
    ''' Pending events are processed and the cursor is reset before the menu appears. The "Insert
    ''' send" submenu is rebuilt on every call, so it always lists the current aux channels.
    ''' </summary>
    Public Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = Cursors.Arrow

        ' One sub-item per aux channel, its Tag the channel ID that the click hands back.
        With AuxWorkAreaContextMenu.MenuItems(0).MenuItems
            .Clear()
            For Each Chn As AudioChannel In Project.AudioChannels
                If Chn.Type = AudioChannel.AudioChannelType.Aux Then
                    .Add(Chn.ChannelName, AddressOf AuxWorkAreaContextMenu_Click).Tag = CStr(Chn.ID)
                End If
            Next
        End With

        AuxWorkAreaContextMenu.Show(OwnerCtrl, New Point(X, Y))
    End Sub

    Private Sub AuxWorkAreaContextMenu_Click(ByVal sender As MenuItem, ByVal e As System.EventArgs)
        AuxWorkAreaContextMenuAnswer = sender.Tag
    End Sub

#End Region

End Class
