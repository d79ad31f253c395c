Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions

''' <summary>
''' A channel for the strip tests: keeps every property in a field and records the undo calls.
''' </summary>
Public Class FakeAudioChannel
    Implements iAudioChannel

    ''' <summary>
    ''' Each entry is Title|UndoType|TypeID|DataStoreMode. ForceUndo is not recorded.
    ''' </summary>
    Public UndoCalls As New List(Of String)
    ''' <summary>
    ''' The fake's own storage. Tests fill it before the strip reads it, and read it back to see
    ''' what the strip changed through the interface.
    ''' </summary>
    Public Auxes As New List(Of AuxDataClass)
    Public Inserts As New List(Of InsertDataClass)
    ''' <summary>
    ''' Backing fields are needed because the Volume and Mute setters raise UpdateProperties; the
    ''' other properties are plain auto-properties.
    ''' </summary>
    Private wVolume As Double
    Private wMute As Boolean
    Public Automation As New FakeAutomation

    ''' <summary>
    ''' Declared only to satisfy iAudioChannel. Of these events, the fake raises only
    ''' UpdateProperties, from the Volume and Mute setters.
    ''' </summary>
    Public Event GetControllerOBJ(ByRef ctrl As AudioChannelController) Implements iAudioChannel.GetControllerOBJ
    Public Event Update() Implements iAudioChannel.Update
    Public Event UpdateAux(Sender As Object, ID As Object) Implements iAudioChannel.UpdateAux
    Public Event UpdateInsert(Sender As Object, ID As Object) Implements iAudioChannel.UpdateInsert
    Public Event UpdateAllAux(Sender As Object) Implements iAudioChannel.UpdateAllAux
    Public Event UpdateAllInserts(Sender As Object) Implements iAudioChannel.UpdateAllInserts
    Public Event UpdateProperties(Sender As Object) Implements iAudioChannel.UpdateProperties
    Public Event UpdateAutomatedProperties(Sender As Object) Implements iAudioChannel.UpdateAutomatedProperties
    Public Event UpdateALL(Sender As Object) Implements iAudioChannel.UpdateALL
    Public Event UpdateVUMeterMode(Sender As Object) Implements iAudioChannel.UpdateVUMeterMode
    Public Event UpdateTitleBar(Sender As Object) Implements iAudioChannel.UpdateTitleBar
    Public Event StartPlayback() Implements iAudioChannel.StartPlayback
    Public Event StopPlayback() Implements iAudioChannel.StopPlayback
    Public Event Resize() Implements iAudioChannel.Resize

    Public Property AutomationMode As AutomationMode_Enum Implements iAudioChannel.AutomationMode
    Public Property Pan As Double Implements iAudioChannel.Pan
    Public Property Trim As Double Implements iAudioChannel.Trim
    Public Property Volume As Double Implements iAudioChannel.Volume
        Get
            Return wVolume
        End Get
        Set(value As Double)
            wVolume = value
            ' Raised after the field is stored, so a handler that reads Volume back sees the new
            ' value.
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property
    Public Property PhaseInvert As Boolean Implements iAudioChannel.PhaseInvert
    ''' <summary>
    ''' Fixed values, which the tests do not change.
    ''' </summary>
    Public ReadOnly Property ID As Long = 7 Implements iAudioChannel.ID
    Public ReadOnly Property InputName As String = "Input 1" Implements iAudioChannel.InputName
    Public ReadOnly Property OutputName As String = "Output 1" Implements iAudioChannel.OutputName
    Public Property MonitorInput As Boolean Implements iAudioChannel.MonitorInput
    Public Property Mute As Boolean Implements iAudioChannel.Mute
        Get
            Return wMute
        End Get
        Set(value As Boolean)
            wMute = value
            RaiseEvent UpdateProperties(Me)
        End Set
    End Property
    Public Property Solo As Boolean Implements iAudioChannel.Solo
    Public Property Record As Boolean Implements iAudioChannel.Record
    Public Property Enabled As Boolean = True Implements iAudioChannel.Enabled
    Public Property ShowRecordButton As Boolean = True Implements iAudioChannel.ShowRecordButton
    Public Property ShowInput As Boolean = True Implements iAudioChannel.ShowInput
    Public ReadOnly Property ShowPhaseButton As Boolean = True Implements iAudioChannel.ShowPhaseButton
    Public ReadOnly Property ShowAutomationButton As Boolean = True Implements iAudioChannel.ShowAutomationButton
    Public ReadOnly Property Value_SetDefault As Double = 0 Implements iAudioChannel.Value_SetDefault
    Public Property ChannelNumber As Integer Implements iAudioChannel.ChannelNumber
    ''' <summary>
    ''' The strip tests find the title label by this text.
    ''' </summary>
    Public Property ChannelName As String = "Guitar" Implements iAudioChannel.ChannelName
    Public Property VU_Meter_AlwaysOutputMode As Boolean Implements iAudioChannel.VU_Meter_AlwaysOutputMode
    Public Property EventsColorRGB As Integer Implements iAudioChannel.EventsColorRGB
    Public Property TitleColorIndex As Integer = 1 Implements iAudioChannel.TitleColorIndex
    Public Property Selected As Boolean Implements iAudioChannel.Selected
    ''' <summary>
    ''' 100 is the height the test expects to equal the strip's medium preset.
    ''' </summary>
    Public ReadOnly Property HeightPixels As Integer = 100 Implements iAudioChannel.HeightPixels
    Public ReadOnly Property AutomationInfo As iAutomation Implements iAudioChannel.AutomationInfo
        Get
            Return Automation
        End Get
    End Property
    Public ReadOnly Property TotalAux As Integer Implements iAudioChannel.TotalAux
        Get
            Return Auxes.Count
        End Get
    End Property
    ''' <summary>
    ''' Both default overloads hand out Clone's result rather than the stored object. An Integer
    ''' argument picks this index overload and any other argument the ID one. An ID that matches
    ''' nothing makes Find return Nothing, and Clone then throws.
    ''' </summary>
    Default Public ReadOnly Property AuxData(Index As Integer) As AuxDataClass Implements iAudioChannel.AuxData
        Get
            Return Auxes(Index).Clone
        End Get
    End Property
    Default Public ReadOnly Property AuxData(ID As Object) As AuxDataClass Implements iAudioChannel.AuxData
        Get
            Return Auxes.Find(Function(a) a.ID = ID).Clone
        End Get
    End Property
    Public ReadOnly Property TotalInserts As Integer Implements iAudioChannel.TotalInserts
        Get
            Return Inserts.Count
        End Get
    End Property
    ''' <summary>
    ''' Unlike AuxData, this returns the stored object itself.
    ''' </summary>
    Public ReadOnly Property InsertData(Index As Integer) As InsertDataClass Implements iAudioChannel.InsertData
        Get
            Return Inserts(Index)
        End Get
    End Property

    ''' <summary>
    ''' Counts calls so a test can check that selection was cleared exactly once.
    ''' </summary>
    Public ClearSelectionCalls As Integer
    Public Sub ClearChannelSelection() Implements iAudioChannel.ClearChannelSelection
        ClearSelectionCalls += 1
    End Sub
    Public Sub TitleBarDoubleClick() Implements iAudioChannel.TitleBarDoubleClick
    End Sub
    Public Sub TitleBarRightClick() Implements iAudioChannel.TitleBarRightClick
    End Sub
    Public Function ShowInputDeviceMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iAudioChannel.ShowInputDeviceMenu
        Return False
    End Function
    Public Sub SaveUndoState(Title As String, UndoType As UndoStateTypeENUM, TypeID As Integer, DataStoreMode As Integer, ForceUndo As Boolean) Implements iAudioChannel.SaveUndoState
        UndoCalls.Add(Title & "|" & UndoType.ToString & "|" & TypeID & "|" & DataStoreMode)
    End Sub
    Public Function ShowOutputDeviceMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iAudioChannel.ShowOutputDeviceMenu
        Return False
    End Function
    ''' <summary>
    ''' Holds the ID of the last insert whose GUI was asked for, or Nothing if none was.
    ''' </summary>
    Public ShownInsert As Object
    Public Sub ShowInsertGUI(ID As Object) Implements iAudioChannel.ShowInsertGUI
        ShownInsert = ID
    End Sub
    Public Sub ShowInsertContextMenu(ID As Object, OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowInsertContextMenu
    End Sub
    Public Sub ShowInsertWorkAreaContextMenu(OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowInsertWorkAreaContextMenu
    End Sub
    Public Sub ShowAuxWorkAreaContextMenu(OwnerCtrl As Control, X As Integer, Y As Integer) Implements iAudioChannel.ShowAuxWorkAreaContextMenu
    End Sub
    ''' <summary>
    ''' Replaces the whole entry with a Clone of the new data. An unknown AuxID gives an index of
    ''' -1, which throws on assignment.
    ''' </summary>
    Public Function ChangeAuxSettings(AuxID As Object, NewData As AuxDataClass) As Boolean Implements iAudioChannel.ChangeAuxSettings
        Dim i As Integer = Auxes.FindIndex(Function(a) a.ID = AuxID)
        Auxes(i) = NewData.Clone
        Return True
    End Function
    ''' <summary>
    ''' Copies only InsertNumber and Bypass onto the stored insert with the same ID and leaves the
    ''' list order as it is. An unknown ID leaves Own as Nothing and throws. The result is True
    ''' whenever no exception is thrown.
    ''' </summary>
    Public Function ChangeInsertSettings(InsertList As List(Of InsertDataClass)) As Boolean Implements iAudioChannel.ChangeInsertSettings
        For Each Ins As InsertDataClass In InsertList
            Dim Own As InsertDataClass = Inserts.Find(Function(x) x.ID = Ins.ID)
            Own.InsertNumber = Ins.InsertNumber
            Own.Bypass = Ins.Bypass
        Next
        Return True
    End Function

End Class
