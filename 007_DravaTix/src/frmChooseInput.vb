' Lets the user pick an audio input while hearing a live level meter for it. On load the form
' saves and disables the project's input channels and adds one temporary test channel; on close it
' frees that channel's input, removes the channel and restores the saved status. The hidden
' ListBox1 holds the device list, and ListView1 shows a filtered view whose item tags are ListBox1
' indices. Each selection rebuilds the engine in test mode with the chosen input. Timer1 samples
' the channel's left level and Panel1 paints it as a bar.
Imports GlobalDefinitions
Imports GlobalDefinitions.Util
Imports AudioEngine
Imports AudioEngine.AE

Public Class frmChooseInput
    ''' <summary>
    ''' Must be set before the form loads, because Load and FormClosing use it without a check.
    ''' </summary>
    Public Project As Project.ProjectClass

    ''' <summary>
    ''' Temporary test channel, created in Load and removed again in FormClosing; SetupChannelInput
    ''' keeps at most one input plugged into it.
    ''' </summary>
    Private wChannel As AudioEngine.AudioChannel

    Public SelectedDeviceName As String


    ''' <summary>
    ''' Range of the meter in dB: levels from -40 dB up to 0 dB map onto the bar's width.
    ''' </summary>
    Private Const MeterMaxdB As Double = 40
    ''' <summary>
    ''' These texts are what GetListViewDescriptions assigns and what the channel filter compares
    ''' against, so the two must stay identical.
    ''' </summary>
    Private Const TextChannelMonoLeft As String = "Mono (Left)"
    Private Const TextChannelMonoRight As String = "Mono (Right)"
    Private Const TextChannelStereo As String = "Stereo"


    ''' <summary>
    ''' Undoes Load in reverse: the engine is stopped before the test input is freed, and the
    ''' channel list is restored last from the status saved in Load.
    ''' </summary>
    Private Sub frmChooseInput_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Project.StopEngine()

        If wChannel.Inputs.Count > 0 Then
            wChannel.Inputs(0).Free(True)
            wChannel.Inputs.Clear()
        End If
        Project.AudioEngineOBJ.InputChannels.Remove(wChannel)
        Project.AudioEngineOBJ.Util_RestoreChannelsStatus()
    End Sub

    Private Sub frmChooseInput_Load(sender As Object, e As EventArgs) Handles Me.Load
        With Project
            'Loading inputs
            .Audio.LoadInputList(ListBox1, GlobalSettings.Engine.DefaultInput)

            'Stop engine
            .StopEngine()
            'Clean Channels
            .AudioEngineOBJ.Util_SaveChannelsStatus()
            ' Disables every existing input channel so that only the test channel added next is
            ' active during the test.
            For Each CH As AudioChannel In .AudioEngineOBJ.InputChannels
                CH.Enabled = False
            Next

            'Creating CHANNEL context
            wChannel = New AudioEngine.AudioChannel(AE.SampleRate)
            .AudioEngineOBJ.InputChannels.Add(wChannel)
        End With

        LoadListViewFromListBox(ListBox1)

        UtilControls.UpdateListViewByDPI(ListView1)

        ' Starts monitoring whatever ListBox1 has selected after loading; with no selection it
        ' only clears SelectedDeviceName.
        ListBox1_Click(Me, Nothing)

    End Sub

    ''' <summary>
    ''' Rebuilds ListView1 from the ListBox entries, hiding channel variants that don't fit the
    ''' device kind unless "show all" is checked.
    ''' </summary>
    Private Sub LoadListViewFromListBox(src As ListBox)

        ListView1.Items.Clear()

        ' With nothing selected in the ListBox, entries of the default device are preselected;
        ' otherwise the entry whose text matches the current selection is.
        Dim SelectDefaultInput As Boolean, SelectedItemText As String = Nothing
        SelectDefaultInput = True
        If src.SelectedIndex >= 0 Then
            SelectDefaultInput = False
            SelectedItemText = src.SelectedItem.ToString
        End If

        For i As Integer = 0 To ListBox1.Items.Count - 1

            Dim srcItemAsStringWithTag As StringWithTag_EX1(Of DeviceID)
            srcItemAsStringWithTag = src.Items(i)

            Dim Text_Input As String, Text_Device As String = "", Text_Channel As String = ""
            GetListViewDescriptions(srcItemAsStringWithTag.Text, Text_Input, Text_Device, Text_Channel)
            '======================================================================================
            Dim ValidEntry As Boolean
            ValidEntry = False

            'Checking CHANNEL
            With srcItemAsStringWithTag.Tag2.WDM_DeviceInfo
                ' Loopback devices show only the stereo entry, microphones only the left mono
                ' entry, and any other device only the stereo entry.
                If .IsLoopBack Then
                    If Text_Channel = TextChannelStereo Then ValidEntry = True
                Else
                    Select Case .DeviceType
                        Case AudioEngine.WDM_DeviceInfoClass.DeviceTypeEnum.Microphone
                            If Text_Channel = TextChannelMonoLeft Then ValidEntry = True
                        Case Else
                            If Text_Channel = TextChannelStereo Then ValidEntry = True
                    End Select
                End If
            End With

            If chkShowAllChannels.Checked Then ValidEntry = True

            'If everything is ok then we create entry in ListView
            If ValidEntry Then
                With ListView1.Items.Add(Text_Input)
                    .SubItems.Add(Text_Channel)
                    .SubItems.Add(Text_Device)
                    .ImageKey = util_GetDevice_ImageIndex(srcItemAsStringWithTag.Tag2.WDM_DeviceInfo.DeviceType) & ".png"
                    ' Index back into ListBox1, read by ListView1_SelectedIndexChanged.
                    .Tag = i

                    Dim SelectMe As Boolean = False
                    If SelectDefaultInput = True AndAlso srcItemAsStringWithTag.Tag2.WDM_DeviceInfo.IsDefaultDevice Then
                        'By using DEFAULT settings
                        SelectMe = True
                    ElseIf srcItemAsStringWithTag.Text = SelectedItemText Then
                        'By checking TEXT
                        SelectMe = True
                    End If

                    If SelectMe Then ListView1.SelectedIndices.Add(.Index)
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' The returned number becomes the image key plus ".png", so an unlisted device type gives the
    ''' key "-1.png".
    ''' </summary>
    Private Function util_GetDevice_ImageIndex(DevType As WDM_DeviceInfoClass.DeviceTypeEnum)
        Select Case DevType
            Case WDM_DeviceInfoClass.DeviceTypeEnum.Line
                Return 3013
            Case WDM_DeviceInfoClass.DeviceTypeEnum.Digital,
            WDM_DeviceInfoClass.DeviceTypeEnum.SPDIF
                Return 3017
            Case WDM_DeviceInfoClass.DeviceTypeEnum.Speakers
                Return 3015
            Case WDM_DeviceInfoClass.DeviceTypeEnum.Headphones
                Return 3011
            Case WDM_DeviceInfoClass.DeviceTypeEnum.Microphone
                Return 3014
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Splits a device text into input name, device name and channel. For "Mic 1 (USB Audio) LEFT":
    ''' " LEFT" is removed and the channel becomes Mono (Left); "(" is at 7 and ")" at 17, so the
    ''' device is "USB Audio" and the input is "Mic 1 " with its trailing space.
    ''' </summary>
    Private Sub GetListViewDescriptions(srcText As String, ByRef TextInput As String, ByRef TextDevice As String, ByRef TextChannel As String)
        TextInput = srcText

        'CHANNEL
        If InStr(TextInput, " LEFT") > 0 Then
            TextInput = Replace(TextInput, " LEFT", "")
            TextChannel = TextChannelMonoLeft
        ElseIf InStr(TextInput, " RIGHT") > 0 Then
            TextInput = Replace(TextInput, " RIGHT", "")
            TextChannel = TextChannelMonoRight
        ElseIf InStr(TextInput, " STEREO") > 0 Then
            TextInput = Replace(TextInput, " STEREO", "")
            TextChannel = TextChannelStereo
        End If

        'DEVICE
        Dim Pos As Integer
        Pos = InStr(TextInput, "(")
        If Pos > 0 Then
            Dim Pos2 As Integer
            Pos2 = InStr(Pos, TextInput, ")")
            ' Text in brackets of four characters or fewer is not taken as a device, so TextDevice
            ' keeps the caller's value and only a literal "()" would be removed.
            If Pos2 > Pos And Pos2 - Pos > 4 Then
                TextDevice = Mid(TextInput, Pos + 1, Pos2 - Pos - 1)
            End If
            TextInput = Replace(TextInput, "(" & TextDevice & ")", "")
        End If
    End Sub

    Private Sub SetupChannelInput(InputID As Long)
        'Creating INPUT for CHANNEL
        Dim wInput As AudioEngine.DeviceInput
        wInput = New AudioEngine.DeviceInput(AE.SampleRate)

        'Search device name index
        Dim DevIndex As Integer
        DevIndex = -1
        Dim InputIDNoStereoBit As Long, Device1ID As Long
        ' Clears the stereo flag tested below so the ID can be compared with the plain IDs in
        ' AE.ASIOInputs.
        InputIDNoStereoBit = InputID And &HFFFFFFFFFFFL
        For dev As Integer = 0 To AE.ASIOInputs.Count - 1
            Device1ID = AE.ASIOInputs(dev).ID
            If Device1ID = InputIDNoStereoBit Then
                DevIndex = dev
                Exit For
            End If
        Next

        If (InputID And &H100000000000L) > 0 Then
            'Stereo
            wInput.DeviceIDs(0) = AE.ASIOInputs(DevIndex)
            wInput.DeviceIDs(1) = AE.ASIOInputs(DevIndex + 1)
            wInput.TotalDevices = 2
        Else
            'Mono
            wInput.DeviceIDs(0) = AE.ASIOInputs(DevIndex)
            wInput.TotalDevices = 1
        End If

        'Plug INPUT into context INPUT
        wInput.MessageToHost = AddressOf MessageToHost
        wInput.Enabled = True
        ' Frees any input plugged earlier so the channel holds only the new one.
        If wChannel.Inputs.Count > 0 Then
            wChannel.Inputs(0).Free(True)
            wChannel.Inputs.Clear()
        End If
        wChannel.PlugChannel(wInput)
    End Sub

    Private Function MessageToHost(Message As AudioEngine.AE.MessageToHostENUM) As Integer
        Select Case Message
            Case AudioEngine.AE.MessageToHostENUM.ASIODriverRequestReset
                Return -1   'if return value different from zero then host will reload driver
            Case AudioEngine.AE.MessageToHostENUM.CanEnableInput
                Return -1   'the test channel's input may be enabled
            Case Else
                ' Any other message is answered with zero.
                Return 0
        End Select
    End Function


    Private Sub ListBox1_Click(sender As Object, e As EventArgs) Handles ListBox1.Click
        ' Cleared first, so it stays empty when nothing is selected.
        SelectedDeviceName = ""
        If ListBox1.SelectedItem Is Nothing Then
            Exit Sub
        End If

        'Stop audio engine
        Project.AudioEngineOBJ.Stop()

        'Changing listbox selection
        SelectedDeviceName = ListBox1.SelectedItem.ToString

        ' The engine is freed, the input rebuilt, then the engine is initialized in test mode, the
        ' channel started and the engine started; a failure at any of these steps shows the error
        ' box.
        With Project

            'Stop audio engine
            If .AudioEngineOBJ.Initialized Then .AudioEngineOBJ.Free(True, True)

            'Set INPUTMASTER input
            SetupChannelInput(CType(ListBox1.SelectedItem, StringWithTag_EX1(Of DeviceID)).Tag)

            If .AudioEngineOBJ.Init(EngineRunMode_ENUM.Test, 0) Then
                wChannel.Start()

                If .AudioEngineOBJ.Start() Then
                    Exit Sub
                End If
            End If

            MsgBox("Error initializing " & Me.SelectedDeviceName, MsgBoxStyle.Critical, "Set input")

        End With

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        'Updating signal meter
        If wChannel IsNot Nothing Then
            Dim dB As Double
            dB = dB_Functions.Get_dB_from_Value(wChannel.REC_AverageLevel_Left)
            ' Shifts the level into the range 0 to 40. For example, -12 dB becomes 28, which
            ' paints 70 percent of the bar; anything below -40 dB gives 0.
            Panel1.Tag = GlobalDefinitions.Util.FixBound(dB + MeterMaxdB, 0, MeterMaxdB)
            Panel1.Invalidate()
        End If
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint
        'Getting value to show in gui
        Dim value As Double
        ' Before the first tick the Tag is Nothing, which CType turns into 0, so an empty bar is
        ' drawn.
        value = CType(Panel1.Tag, Double) / MeterMaxdB

        'Drawing rectangles
        e.Graphics.FillRectangle(Brushes.Green, 0, 0, CInt(Panel1.ClientRectangle.Width * value), Panel1.ClientRectangle.Height)
        e.Graphics.DrawRectangle(Pens.DarkGray, 0, 0, Panel1.ClientRectangle.Width - 1, Panel1.ClientRectangle.Height - 1)
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Closes without setting OK; FormClosing still does the cleanup.
        Me.Close()
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.SelectedIndex >= 0 Then
            ' OK is returned only when an entry is selected; the chosen entry's text is in
            ' SelectedDeviceName.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub BtnSet_Click(sender As Object, e As EventArgs) Handles BtnSet.Click
        If ListBox1.SelectedIndex >= 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged
        ' Acts only when exactly one item is selected, so a multiple selection changes nothing.
        If ListView1.SelectedItems.Count = 1 Then
            Dim SelectedIndex As Integer
            SelectedIndex = CInt(ListView1.SelectedItems(0).Tag)
            ListBox1.SelectedIndex = SelectedIndex
            ListBox1_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub chkShowAllChannels_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowAllChannels.CheckedChanged
        ' The ListBox selection survives the rebuild, so the matching entry is selected again when
        ' it is still shown.
        LoadListViewFromListBox(ListBox1)
    End Sub
End Class
