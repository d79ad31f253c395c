Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions

''' <summary>
''' A MIDI channel for the strip tests: keeps every property in a field and records the undo calls.
''' </summary>
Public Class FakeMidiChannel
    Implements iMidiChannel

    ''' <summary>
    ''' Each entry is Title|UndoType|TypeID. Unlike the audio fake, it records no DataStoreMode.
    ''' </summary>
    Public UndoCalls As New List(Of String)
    Public Automation As New FakeAutomation

    Public Event UpdateProperties(Sender As Object) Implements iMidiChannel.UpdateProperties
    Public Event UpdateAutomatedProperties(Sender As Object) Implements iMidiChannel.UpdateAutomatedProperties
    Public Event UpdateALL(Sender As Object) Implements iMidiChannel.UpdateALL
    Public Event UpdateInstrumentSettings(Sender As Object) Implements iMidiChannel.UpdateInstrumentSettings
    Public Event UpdateTitleBar(Sender As Object) Implements iMidiChannel.UpdateTitleBar
    Public Event Resize() Implements iMidiChannel.Resize
    Public Event StartPlayback() Implements iMidiChannel.StartPlayback
    Public Event StopPlayback() Implements iMidiChannel.StopPlayback

    ''' <summary>
    ''' Lets a test push a full refresh to a listening strip. UpdateALL is the only event this fake
    ''' ever raises, and only through this method.
    ''' </summary>
    Public Sub RaiseUpdateALL()
        RaiseEvent UpdateALL(Me)
    End Sub

    Public Property AutomationMode As AutomationMode_Enum Implements iMidiChannel.AutomationMode
    Public Property Pan As Double Implements iMidiChannel.Pan
    ''' <summary>
    ''' MIDI Velocity and Volume are Integers here and start at 100.
    ''' </summary>
    Public Property Velocity As Integer = 100 Implements iMidiChannel.Velocity
    Public Property Volume As Integer = 100 Implements iMidiChannel.Volume
    Public Property Transpose As Integer Implements iMidiChannel.Transpose
    Public Property OutputMidiChannel As Integer Implements iMidiChannel.OutputMidiChannel
    ''' <summary>
    ''' ID 3, different from the audio fake's 7. The setters below raise nothing, unlike the audio
    ''' fake's Volume and Mute.
    ''' </summary>
    Public ReadOnly Property ID As Long = 3 Implements iMidiChannel.ID
    Public ReadOnly Property InputName As String = "MIDI in" Implements iMidiChannel.InputName
    Public ReadOnly Property OutputName As String = "MIDI out" Implements iMidiChannel.OutputName
    Public Property PatchText As String = "Piano" Implements iMidiChannel.PatchText
    Public Property BankText As String = "Bank 0" Implements iMidiChannel.BankText
    Public Property MonitorInput As Boolean Implements iMidiChannel.MonitorInput
    Public Property Selected As Boolean Implements iMidiChannel.Selected
    Public Property Mute As Boolean Implements iMidiChannel.Mute
    Public Property Solo As Boolean Implements iMidiChannel.Solo
    Public Property Record As Boolean Implements iMidiChannel.Record
    Public Property Enabled As Boolean = True Implements iMidiChannel.Enabled
    Public Property ShowRecordButton As Boolean = True Implements iMidiChannel.ShowRecordButton
    Public Property ShowInput As Boolean = True Implements iMidiChannel.ShowInput
    Public Property ChannelNumber As Integer Implements iMidiChannel.ChannelNumber
    ''' <summary>
    ''' The title text a MIDI strip test would look for, with title colour index 2.
    ''' </summary>
    Public Property ChannelName As String = "Keys" Implements iMidiChannel.ChannelName
    Public Property EventsColorRGB As Integer Implements iMidiChannel.EventsColorRGB
    Public Property TitleColorIndex As Integer = 2 Implements iMidiChannel.TitleColorIndex
    ''' <summary>
    ''' Same 100-pixel height as the audio fake.
    ''' </summary>
    Public ReadOnly Property HeightPixels As Integer = 100 Implements iMidiChannel.HeightPixels
    Public ReadOnly Property AutomationInfo As iAutomation Implements iMidiChannel.AutomationInfo
        Get
            Return Automation
        End Get
    End Property

    Public Sub SaveUndoState(Title As String, UndoType As UndoStateTypeENUM, TypeID As Integer, DataStoreMode As Integer, ForceUndo As Boolean) Implements iMidiChannel.SaveUndoState
        UndoCalls.Add(Title & "|" & UndoType.ToString & "|" & TypeID)
    End Sub
    ''' <summary>
    ''' Does nothing and counts nothing, unlike the audio fake, so selection clearing cannot be
    ''' checked on a MIDI strip.
    ''' </summary>
    Public Sub ClearChannelSelection() Implements iMidiChannel.ClearChannelSelection
    End Sub
    Public Sub TitleBarDoubleClick() Implements iMidiChannel.TitleBarDoubleClick
    End Sub
    Public Sub TitleBarRightClick() Implements iMidiChannel.TitleBarRightClick
    End Sub
    ''' <summary>
    ''' Each menu request returns False and opens nothing.
    ''' </summary>
    Public Function ShowOutputMidiChannelMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iMidiChannel.ShowOutputMidiChannelMenu
        Return False
    End Function
    Public Function ShowInputDeviceMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iMidiChannel.ShowInputDeviceMenu
        Return False
    End Function
    Public Function ShowOutputDeviceMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iMidiChannel.ShowOutputDeviceMenu
        Return False
    End Function
    Public Function ShowPatchMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iMidiChannel.ShowPatchMenu
        Return False
    End Function
    Public Function ShowBankMenu(OwnerCtrl As Control, X As Integer, Y As Integer) As Boolean Implements iMidiChannel.ShowBankMenu
        Return False
    End Function

End Class
