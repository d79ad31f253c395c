' Collects the selected audio, MIDI and visible automation events from every channel into a list
' of storage objects, then maps them onto destination channels and writes them back at a chosen
' beat. Copy fills the list. In cut mode it also collects each storage's undo state into one
' multi-channel undo step. PrepareToPaste must run before PasteAt: it groups storages by source
' channel, shifts group orders so the lowest is zero, picks a destination for each group and
' records the earliest copied beat. PasteAt then pastes each group that has a destination and
' whose Paste flag holds, saving undo states first.
Imports Project.ProjectClass
Imports AudioEngine
Imports System.Windows.Forms
Imports Project.AudioEventClass


Public Class ClipboardManager
    Public Project As ProjectClass

    Private ChannelOrder As New List(Of Long)
    ''' <summary>
    ''' Storage objects filled by Copy. PrepareToPaste groups them into ClipGroups, and HasData only
    ''' checks that this list is non-empty.
    ''' </summary>
    Private Clipboard As New List(Of ClipboardStorage_ParentClass)
    ''' <summary>
    ''' Earliest beat across all storages, set by PrepareToPaste. PasteAt subtracts it so the
    ''' earliest copied event lands at the paste position.
    ''' </summary>
    Private FirstEventBeatN As Double


    ''' <summary>
    ''' Raised with the IDs of the channels changed by a cut or a paste. Array slots past the filled
    ''' count stay zero.
    ''' </summary>
    Event UpdateChannels(ChannelsList() As Long)
    Event ClearSelection()

    Public ProjectID As Integer


    ''' <summary>
    ''' One group per source channel, holding all storages from that channel and the destination
    ''' chosen by PrepareToPaste. DestChannelID -1 means the group has no destination.
    ''' </summary>
    Class ClipGroup
        Implements IComparable(Of ClipGroup)

        Public Data As New List(Of ClipboardStorage_ParentClass)
        Public ChannelOrder As Integer
        Public SourceChannelID As Long
        Public SourceChannelName As String
        Public SourceChanneType As ClipboardStorage_ParentClass.ChannelType_Enum
        Public DestChannelID As Long
        Public Paste As Boolean

        Public Function CompareTo(ByVal other As ClipGroup) As Integer Implements IComparable(Of ClipGroup).CompareTo
            ' Orders ascending by channel order, so Sort puts groups in channel layout order.
            Return Me.ChannelOrder - other.ChannelOrder
        End Function
    End Class

    Public ClipFXCopy As AudioClipFX_Settings

    Public ClipGroups As New List(Of ClipGroup)

    ''' <summary>
    ''' Replaces the clipboard with the current selection. CutMode and BrushMode are handed to each
    ''' storage, and in cut mode the storages' undo states are gathered into one undo step.
    ''' </summary>
    Sub Copy(CutMode As Boolean, BrushMode As Boolean)
        Dim i As Integer
        Dim UndoItem As UndoClass = Nothing
        Dim FXChanIDs() As Long

        REM clear existing data
        Clipboard.Clear()

        REM set project ID
        '--------------------
        ProjectID = Project.ProjectID

        REM prepare undo object
        '--------------------------------
        If CutMode Then
            UndoItem = New UndoClass
            UndoItem.ChannelID = 0
            UndoItem.UndoType = BriteRel.UndoStateTypeENUM.MultipleChannels
            UndoItem.Title = "cut"

            ' The upper bound equals the channel count, giving one slot per audio or MIDI channel
            ' plus one; i counts the filled slots. For example, two audio channels and one MIDI
            ' channel give slots 0 to 3.
            ReDim FXChanIDs(Project.AudioChannels.Count + Project.MidiChannels.Count)
        End If

        REM copy audio events
        '----------------------------
        For Each ch In Project.AudioChannels
            Dim NewClipData As New Clipboard_AudioEvents(ch.ID)
            NewClipData.BrushCopyMode = BrushMode

            ' Only channels whose CopySelectedEvents returns True get a storage in the clipboard.
            If NewClipData.CopySelectedEvents(Project, CutMode) Then
                REM set channel order
                NewClipData.ChannelOrder = Project.ChannelOrder(ch.ID)

                REM add to clipboard
                Clipboard.Add(NewClipData)

                If CutMode Then
                    UndoItem.States.Add(NewClipData.UndoState)
                    FXChanIDs(i) = ch.ID
                    i += 1
                End If
            End If
        Next

        REM copy midi events
        '------------------------------
        For Each ch In Project.MidiChannels
            Dim NewClipData As New Clipboard_MidiEvents(ch.ID)
            NewClipData.BrushCopyMode = BrushMode

            If NewClipData.CopySelectedEvents(Project, CutMode) Then
                REM set channel order
                NewClipData.ChannelOrder = Project.ChannelOrder(ch.ID)

                REM add to clipboard
                Clipboard.Add(NewClipData)

                If CutMode Then
                    UndoItem.States.Add(NewClipData.UndoState)
                    FXChanIDs(i) = ch.ID
                    i += 1
                End If
            End If
        Next

        REM copy automation events
        Dim AutoList As List(Of AudioEngine.AutomationClass)
        ' Automation is taken per visible lane of each channel, with one storage per lane.
        For Each obj As Object In Project.Channels
            If TypeOf obj Is AudioChannel Then
                AutoList = DirectCast(obj, AudioChannel).Automation
            ElseIf TypeOf obj Is MidiChannel Then
                AutoList = DirectCast(obj, MidiChannel).Automation
            End If

            For Each Auto In AutoList
                If Auto.Visible Then
                    Dim clips As New Clipboard_AutomationEvents(CLng(obj.ID))
                    clips.Automation_ID = Auto.ID
                    clips.BrushCopyMode = BrushMode

                    REM copy selected events
                    REM and set channel order
                    If clips.CopySelectedEvents(Project, CutMode) Then
                        clips.ChannelOrder = Project.ChannelOrder(CLng(obj.ID))
                        Clipboard.Add(clips)

                        If CutMode Then
                            UndoItem.States.Add(clips.UndoState)
                            ' A channel already listed through its audio or MIDI storage is not
                            ' added twice.
                            If Not FXChanIDs.Contains(obj.id) Then
                                FXChanIDs(i) = CLng(obj.ID)
                                i += 1
                            End If
                        End If
                    End If
                End If
            Next
        Next

        REM add to undo list if in cut mode
        If CutMode And i > 0 Then
            ' The undo step and the refresh event happen only if at least one channel was cut;
            ' otherwise UndoItem is dropped.
            Project.Undo.AddUndo(UndoItem)
            RaiseEvent UpdateChannels(FXChanIDs)
        End If

    End Sub

    Sub Cut()
        ' Always throws; cutting is done by calling Copy with CutMode True.
        Throw New Exception("ClipboardManager::Cut - Use Copy instead")
    End Sub

    ReadOnly Property HasData As Boolean
        Get
            Return Clipboard.Count > 0
        End Get
    End Property

    ' return true if all data is pasteable
    Function PrepareToPaste(FirstChannelID As Long) As Boolean
        ClipGroups.Clear()

        REM init ClipGroups CheckBoxes
        For Each c In Clipboard
            ' Every storage starts out pastable; the automation checks below may turn this off.
            c.Paste = True
        Next

        Dim UnpastableData As Boolean

        ' Starts from a large value so that the first storage lowers both minimums.
        Dim GroupChanOrderFirst As Integer = 1073741824

        REM calculate FirstEventBeatN
        '----------------------------------
        FirstEventBeatN = 1073741824

        For Each c In Clipboard
            REM GroupChanOrderFirst
            If c.ChannelOrder < GroupChanOrderFirst Then GroupChanOrderFirst = c.ChannelOrder

            REM FirstEventBeatN
            If c.GetFirstEventBeatN < FirstEventBeatN Then FirstEventBeatN = c.GetFirstEventBeatN

            REM ClipGroups
            Dim SourceCG = pvGetClipGroup(c.ChannelID)
            ' Storages from the same source channel share one group, found by channel ID. The
            ' first storage seen supplies the group's name, order and type.
            If SourceCG Is Nothing Then
                SourceCG = New ClipGroup
                SourceCG.SourceChannelID = c.ChannelID
                SourceCG.SourceChannelName = c.ChannelName
                SourceCG.ChannelOrder = c.ChannelOrder
                SourceCG.SourceChanneType = c.ChannelType
                SourceCG.Paste = True

                If TypeOf c Is Clipboard_AutomationEvents Then
                    DirectCast(c, Clipboard_AutomationEvents).PrepareToPaste()
                End If
                ClipGroups.Add(SourceCG)
            End If
            SourceCG.Data.Add(c)
        Next

        REM convert CGOrder array
        ' (because channels order and project order are not synched)
        For Each CG In ClipGroups
            ' Makes group orders relative to the lowest one, keeping their spacing. For example,
            ' source orders 3 and 5 become 0 and 2.
            CG.ChannelOrder -= GroupChanOrderFirst
        Next

        REM --------------------------------------------------------
        REM get FirstChanOrder based on the FirstChannelID parameter
        REM --------------------------------------------------------
        If FirstChannelID = -1 Then
            REM special case
            REM if no ID is provided, use the same order as the clipboard groups
            If GroupChanOrderFirst < Project.ChannelsOrder.Count Then
                ' With no target given, the first group goes to the channel now at the lowest
                ' source order, so the groups land on their original positions.
                FirstChannelID = Project.ChannelsOrder(GroupChanOrderFirst)
            Else
                ' Any failure of this lookup is treated as no channels. The function then returns
                ' False with no destination mapped.
                Try
                    ' When the lowest source order lies past the current channel count, pasting
                    ' starts from the first channel instead.
                    FirstChannelID = Project.ChannelsOrder(0)
                Catch ex As Exception
                    MsgBox("No channels available", , "Paste")
                    For Each CG In ClipGroups
                        CG.DestChannelID = -1
                    Next
                    Return False
                End Try
            End If
        End If

        REM sort ClipGroups by order
        '--------------------------------
        ClipGroups.Sort()

        REM set ClipGroups AFTER destination channel
        '----------------------------------------------------
        Dim FirstOrder As Integer = -1

        If FirstChannelID <> -1 Then
            FirstOrder = Project.ChannelOrder(FirstChannelID)
        End If

        UnpastableData = False
        For g = 0 To ClipGroups.Count - 1
            ' The destination position is the group's relative order added to the target's order.
            ' For example, a target at order 4 with relative orders 0 and 2 gives positions 4 and
            ' 6. With six channels, position 6 exceeds the last index 5, so that group gets no
            ' destination.
            Dim ChanOrder As Integer = ClipGroups(g).ChannelOrder + FirstOrder
            If ChanOrder > Project.ChannelsOrder.Count - 1 Then
                ' Paste stays True here; PasteAt skips this group because DestChannelID is -1.
                ClipGroups(g).DestChannelID = -1
                UnpastableData = True
                Continue For
            End If
            REM determine destination channel
            REM ------------------------------------

            Select Case ClipGroups(g).SourceChanneType
                Case ClipboardStorage_ParentClass.ChannelType_Enum.Audio
                    ' An audio group goes to an audio channel. If the group holds audio events,
                    ' that channel must also be of Input type, while a group with only automation
                    ' accepts any audio channel.
                    If TypeOf Project.Channel(Project.ChannelsOrder(ChanOrder)) Is AudioChannel Then
                        REM default channel destination
                        REM default case, AudioChannel can receive only audio or automation data
                        REM--------------------------------------------------------------------------------

                        REM is also AudioEventsClipboard present?
                        Dim IsAudioEvents As Boolean = False
                        For Each c In ClipGroups(g).Data
                            If c.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.AudioEvents Then
                                IsAudioEvents = True
                                Exit For
                            End If
                        Next

                        If Not IsAudioEvents OrElse Project.AudioChannel(Project.ChannelsOrder(ChanOrder)).Type = AudioChannel.AudioChannelType.Input Then
                            ClipGroups(g).DestChannelID = Project.ChannelsOrder(ChanOrder)
                            Continue For
                        End If
                    End If

                    ' Reached when the target is not an audio channel or cannot take the group's
                    ' audio events.
                    ClipGroups(g).DestChannelID = -1
                    ClipGroups(g).Paste = False
                    UnpastableData = True
                Case ClipboardStorage_ParentClass.ChannelType_Enum.Midi
                    REM midi data is pastable only in midi channels
                    If TypeOf Project.Channel(Project.ChannelsOrder(ChanOrder)) Is MidiChannel Then
                        ClipGroups(g).DestChannelID = Project.ChannelsOrder(ChanOrder)
                    Else
                        ClipGroups(g).DestChannelID = -1
                        ClipGroups(g).Paste = False
                        UnpastableData = True
                    End If
            End Select
        Next

        REM Check if automation events are pastable
        REM -----------------------------------------------------------------------
        Dim Done As New List(Of Long)
        For g = 0 To ClipGroups.Count - 1
            Done.Clear()
            For Each c In ClipGroups(g).Data
                If c.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then
                    Dim AutoClips = DirectCast(c, Clipboard_AutomationEvents)
                    REM set automation properties (used only for this control)
                    If ClipGroups(g).Paste Then
                        ' Only groups still marked for pasting look for a matching lane in their
                        ' destination.
                        AutoClips.PrepareToPaste()
                        REM is that automation present in this destination channel?
                        Dim DestAutoList = Project.Util.GetChannelAutomationList(ClipGroups(g).DestChannelID)
                        ' Each automation storage stays unpastable until a lane in the destination
                        ' matches it, either by identity or by title.
                        c.Paste = False
                        AutoClips.Paste_Automation_ID = -1
                        If DestAutoList IsNot Nothing Then
                            For Each DestAuto In DestAutoList
                                If Me.util_MatchesAutomation(DirectCast(c, Clipboard_AutomationEvents), DestAuto, True) Then
                                    ' Copying the matched lane's type, destination and controller
                                    ' into the Paste fields lets PasteAt find the same lane again
                                    ' with title comparison turned off.
                                    AutoClips.Paste_Automation_ID = DestAuto.ID
                                    AutoClips.Paste_Automation_DestinationID = DestAuto.DestinationID
                                    AutoClips.Paste_Automation_MidiControllerNumber = DestAuto.MidiControllerNumber
                                    AutoClips.Paste_Automation_Title = Project.Util.GetAutomationTitle(DestAuto)
                                    AutoClips.Paste_Automation_Type = DestAuto.AutomationType
                                    c.Paste = True
                                    Done.Add(DestAuto.ID)
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        ' Automation in a rejected group loses its paste data, so PasteAt skips
                        ' it.
                        c.Paste = False
                        AutoClips.ClearPasteData()
                        DirectCast(c, Clipboard_AutomationEvents).ClearPasteData()
                    End If
                End If
            Next
        Next

        ' Returns False when any group lacks a valid destination. Automation storages without a
        ' matching lane do not change the result.
        Return Not UnpastableData
    End Function

    ''' <summary>
    ''' Pastes the groups prepared by PrepareToPaste at BeatPos. Returns False if some automation
    ''' storage found no matching lane.
    ''' </summary>
    Function PasteAt(BeatPos As Double, OwnerWindow As Form, AllowDialogs As Boolean) As Boolean
        Dim PasteCount As Integer
        Dim Complete As Boolean
        Dim DoClearSelection As Boolean
        Dim AFX_List() As Long
        Dim UndoItem As UndoClass

        ' With no groups, for instance when PrepareToPaste has not run, it shows a message and
        ' reports success.
        If ClipGroups.Count = 0 Then
            MsgBox("Clipboard is Empty", , "Easy audio mixer")
            Return True
        End If

        Complete = True
        DoClearSelection = True

        REM puts copied data in the project at the specified BeatN
        '-----------------------------------------------------------------

        ReDim AFX_List(ClipGroups.Count)
        ' All pasted channels share one multi-channel undo step.
        UndoItem = New UndoClass
        UndoItem.ChannelID = 0
        UndoItem.UndoType = BriteRel.UndoStateTypeENUM.MultipleChannels
        UndoItem.Title = "paste"

        REM paste data
        '---------------------
        For Each CG In ClipGroups
            If CG.DestChannelID <> -1 And CG.Paste Then
                REM if data is present
                REM -----------------------------
                If DoClearSelection Then
                    ' The selection is cleared once, just before the first group is pasted.
                    RaiseEvent ClearSelection()
                    DoClearSelection = False
                End If

                ' AFX_List has ClipGroups.Count + 1 slots, so every group fits; unused slots stay
                ' zero.
                AFX_List(PasteCount) = CG.DestChannelID
                PasteCount += 1

                REM get all data in this group
                For Each data As ClipboardStorage_ParentClass In CG.Data
                    ' Keeps each storage's offset from the earliest copied event. For example,
                    ' storages starting at beats 8 and 12 with FirstEventBeatN 8, pasted at
                    ' BeatPos 32, land at beats 32 and 36.
                    Dim EventBeatN As Double = data.GetFirstEventBeatN - FirstEventBeatN + BeatPos
                    If data.Paste Then
                        If data.Type = ClipboardStorage_ParentClass.ClipboardType_Enum.Automation Then
                            Dim destAutoList = Project.Util.GetChannelAutomationList(CG.DestChannelID)
                            Dim src As Clipboard_AutomationEvents = DirectCast(data, Clipboard_AutomationEvents)
                            Dim added As Boolean = False
                            Dim destAuto As AutomationClass = Nothing
                            REM look for automation
                            For Each dst As AutomationClass In destAutoList
                                REM does dstAuto match with AutoClips?
                                If util_MatchesAutomation(src, dst, False) Then
                                    destAuto = dst
                                    Exit For
                                End If
                            Next

                            If Not destAuto Is Nothing Then
                                ' The lane's state is saved before pasting so that undo can
                                ' restore it.
                                Dim AS_data As New UndoState.AutomationEvents
                                AS_data.AutomationID = destAuto.ID

                                AS_data.SaveState(Project, CG.DestChannelID)
                                UndoItem.States.Add(AS_data)
                                src.PasteAt(Project, CG.DestChannelID, EventBeatN, destAuto.ID)
                                added = True
                            End If

                            ' A skipped automation storage marks the whole paste as incomplete but
                            ' does not stop the other groups.
                            If Not added Then Complete = False
                        Else
                            ' Event storages save the destination channel's events before pasting
                            ' into it.
                            Dim EC_data As New UndoState.EventsCopy
                            EC_data.SaveState(Project, CG.DestChannelID)
                            UndoItem.States.Add(EC_data)
                            data.PasteAt(Project, CG.DestChannelID, EventBeatN)
                        End If
                    End If
                Next
            End If
        Next

        ' Undo and refresh happen only if some group had a destination. The undo step is added
        ' only if it holds states.
        If PasteCount > 0 Then
            REM update changed effects
            '-------------------------------------
            If UndoItem.States.Count > 0 Then
                Project.Undo.AddUndo(UndoItem)
            End If
            RaiseEvent UpdateChannels(AFX_List)
        End If

        Return Complete
    End Function

    ''' <summary>
    ''' Searches ClipGroups in order by source channel ID and returns Nothing if none matches.
    ''' </summary>
    Private Function pvGetClipGroup(ChannelID As Long) As ClipGroup
        For Each CG In ClipGroups
            If CG.SourceChannelID = ChannelID Then Return CG
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A lane matches when its type, destination ID and MIDI controller number all equal the
    ''' storage's Paste fields. With UseNameComparison, a matching title also counts.
    ''' </summary>
    Function util_MatchesAutomation(src As Clipboard_AutomationEvents, dest As AutomationClass, UseNameComparison As Boolean) As Boolean
        If dest.AutomationType = src.Paste_Automation_Type And
                dest.DestinationID = src.Paste_Automation_DestinationID And
                dest.MidiControllerNumber = src.Paste_Automation_MidiControllerNumber Then
            Return True
        End If

        ' PrepareToPaste allows title matches, while PasteAt does not and relies on the fields
        ' copied from the lane found earlier.
        If Project.Util.GetAutomationTitle(dest) = src.Paste_Automation_Title And UseNameComparison Then
            Return True
        End If

        Return False
    End Function


End Class
