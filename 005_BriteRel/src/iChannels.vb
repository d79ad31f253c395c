''' <summary>
''' Declares the contracts that link the channel strip views to the objects behind audio and MIDI
''' tracks: a controller's bounds, the channel state and commands, and the automation summary. Views
''' read and write mixing and display properties, call the menu, undo and context-menu commands when
''' the user acts, and listen to the events to learn when to redraw. Both channel interfaces share
''' the AutomationMode_Enum type and expose their automation through iAutomation, so one view or
''' piece of code can handle either kind of track. The contracts declare no call order.
''' </summary>
Public Interface iChannelController
    Property ControllerRect() As Rectangle
    ReadOnly Property MinimumHeight() As Integer
End Interface

Namespace iAudioChannelDefinitions
''' <summary>
''' Each member has an explicit value, so its integer stays the same even if the members are
''' reordered. Code that stores or compares the number (Read 0, Write 1, Both 2) keeps seeing the
''' same values.
''' </summary>
Public Enum AutomationMode_Enum
    Read = 0
    Write = 1
    Both = 2
End Enum

End Namespace

Public Interface iAudioChannel

	''' <summary>
	''' The argument is ByRef, so a handler can assign a controller to it. The code that raises the
	''' event then reads that object back from the same variable.
	''' </summary>
	Event GetControllerOBJ(ByRef ctrl As AudioChannelController)
    Property AutomationMode() As iAudioChannelDefinitions.AutomationMode_Enum

	Property Pan() As Double
    Property Trim() As Double
    Property Volume() As Double

    Property PhaseInvert() As Boolean
	ReadOnly Property ID() As Long
    ReadOnly Property InputName() As String
    ReadOnly Property OutputName() As String

    Property MonitorInput() As Boolean
    Property Mute() As Boolean
    Property Solo() As Boolean

    Property Record() As Boolean
    Property Enabled() As Boolean
    Property ShowRecordButton() As Boolean
    Property ShowInput() As Boolean

    ReadOnly Property ShowPhaseButton() As Boolean
	ReadOnly Property ShowAutomationButton() As Boolean
    ReadOnly Property Value_SetDefault() As Double

    Property ChannelNumber() As Integer        'Which track does this represent
    Property ChannelName() As String

    Property VU_Meter_AlwaysOutputMode() As Boolean


    'GUI Display Info
    Property EventsColorRGB() As Integer
    Property TitleColorIndex() As Integer

    Property Selected() As Boolean
    ReadOnly Property HeightPixels() As Integer 'Total pixel height of channel header


    ReadOnly Property AutomationInfo() As iAutomation

    ReadOnly Property TotalAux() As Integer
    ''' <summary>
    ''' The two default overloads differ only in parameter type. An Integer argument binds here, for
    ''' example chan(0). Any other type, such as a String or a Long, widens to Object and binds to
    ''' the ID overload below. TotalAux gives the count for looping by index.
    ''' </summary>
    Default ReadOnly Property AuxData(ByVal Index As Integer) As iAudioChannelDefinitions.AuxDataClass
    Default ReadOnly Property AuxData(ByVal ID As Object) As iAudioChannelDefinitions.AuxDataClass


    ReadOnly Property TotalInserts() As Integer
    ''' <summary>
    ''' Unlike aux data, inserts can only be looked up by index. The commands that act on one insert
    ''' (ShowInsertGUI, ShowInsertContextMenu) still take an Object ID.
    ''' </summary>
    ReadOnly Property InsertData(ByVal Index As Integer) As iAudioChannelDefinitions.InsertDataClass

    Sub ClearChannelSelection()
    Sub TitleBarDoubleClick()
    Sub TitleBarRightClick()

    Function ShowInputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
	Function ShowOutputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Sub ShowInsertGUI(ByVal ID As Object)


    Sub ShowInsertContextMenu(ByVal ID As Object, ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
    Sub ShowInsertWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)
    Sub ShowAuxWorkAreaContextMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer)

    ''' <summary>
    ''' Aux settings change one entry at a time by ID. Insert settings are passed as a whole list of
    ''' InsertDataClass in a single call. Both report the outcome as a Boolean.
    ''' </summary>
    Function ChangeAuxSettings(ByVal AuxID As Object, ByVal NewData As iAudioChannelDefinitions.AuxDataClass) As Boolean
    Function ChangeInsertSettings(ByVal InsertList As List(Of iAudioChannelDefinitions.InsertDataClass)) As Boolean

    Event Update()  'UI has changed/user control - send update
    ''' <summary>
    ''' The single-item events carry the ID of the aux or insert that changed. UpdateAllAux and
    ''' UpdateAllInserts carry only the sender, so a listener must handle both forms to stay in
    ''' step.
    ''' </summary>
    Event UpdateAux(ByVal Sender As Object, ByVal ID As Object)
    Event UpdateInsert(ByVal Sender As Object, ByVal ID As Object)

    Event UpdateAllAux(ByVal Sender As Object)
    Event UpdateAllInserts(ByVal Sender As Object)

    Event UpdateProperties(ByVal Sender As Object)
    Event UpdateAutomatedProperties(ByVal Sender As Object) 'Fires when automation changes parameters
    Event UpdateALL(ByVal Sender As Object)
    Event UpdateVUMeterMode(ByVal Sender As Object)
	Event UpdateTitleBar(ByVal Sender As Object)
    Event StartPlayback()
    Event StopPlayback()
    Event Resize()

End Interface

''' <summary>
''' Mirrors iAudioChannel for MIDI tracks. Volume is an Integer here instead of a Double, and
''' Velocity, Transpose and the patch and bank members replace trim, phase, aux and insert data. It
''' reuses the audio namespace's automation mode enum.
''' </summary>
Public Interface iMidiChannel
    Event UpdateProperties(ByVal Sender As Object)
    Event UpdateAutomatedProperties(ByVal Sender As Object)
    Event UpdateALL(ByVal Sender As Object)

    Event UpdateInstrumentSettings(ByVal Sender As Object)

    Event UpdateTitleBar(ByVal Sender As Object)
    Event Resize()
    Event StartPlayback()
    Event StopPlayback()

    Property AutomationMode() As iAudioChannelDefinitions.AutomationMode_Enum

    Property Pan() As Double
    Property Velocity() As Integer

    Property Volume() As Integer
    Property Transpose() As Integer

    Property OutputMidiChannel() As Integer
    ReadOnly Property ID() As Long
    ReadOnly Property InputName() As String
    ReadOnly Property OutputName() As String

    ReadOnly Property PatchText() As String
    ReadOnly Property BankText() As String
    Property MonitorInput() As Boolean

    Property Selected() As Boolean
    Property Mute() As Boolean
    Property Solo() As Boolean
    Property Record() As Boolean
    Property Enabled() As Boolean
    Property ShowRecordButton() As Boolean
    Property ShowInput() As Boolean
    Property ChannelNumber() As Integer        'Which track does this represent
    Property ChannelName() As String

    'GUI Display Info
    Property EventsColorRGB() As Integer
    Property TitleColorIndex() As Integer
    ReadOnly Property HeightPixels() As Integer 'Total pixel height of channel header


    ReadOnly Property AutomationInfo() As iAutomation

    Sub SaveUndoState(ByVal Title As String, ByVal UndoType As UndoStateTypeENUM, ByVal TypeID As Integer, ByVal DataStoreMode As Integer, ByVal ForceUndo As Boolean)
    Sub ClearChannelSelection()
    Sub TitleBarDoubleClick()
    Sub TitleBarRightClick()

    Function ShowOutputMidiChannelMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowInputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowOutputDeviceMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowPatchMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean
    Function ShowBankMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer) As Boolean

End Interface

''' <summary>
''' Each Has flag pairs with a colour for drawing that parameter's automation. Audio and MIDI
''' channels both return this type, so an audio channel must still answer the velocity members even
''' though iAudioChannel has no Velocity property.
''' </summary>
Public Interface iAutomation

    ReadOnly Property HasVolumeAutomation() As Boolean
    ReadOnly Property HasTrimAutomation() As Boolean
    ReadOnly Property HasPanAutomation() As Boolean
    ReadOnly Property HasVelocityAutomation() As Boolean
    ReadOnly Property VolumeColor() As Color
    ReadOnly Property TrimColor() As Color
    ReadOnly Property PanColor() As Color
    ReadOnly Property VelocityColor() As Color

End Interface
