' Exposes a MIDI channel's automation lanes through iAutomation by scanning the owning channel's
' Automation list on each read. The Has properties report whether a lane of a type exists, and the
' Color properties return the first matching lane's color, or the default Color when none matches.
' Trim automation is always reported absent, yet TrimColor still looks up a trim lane. Velocity
' uses the Midi_VelocityFactor lane type, and nothing is cached, so later changes to the channel's
' list show on the next read.
Imports BriteRel
Imports AudioEngine.AutomationClass

Partial Public Class MidiChannel_iAutomation
    Implements BriteRel.iAutomation
    Private Owner As MidiChannel

    ''' <summary>
    ''' Stops at the first lane of the requested type; an empty Automation list gives False.
    ''' </summary>
    Private Function pvHasAutomation(ByVal AutomationType As AutomationType_ENUM) As Boolean
        For Each Automation As AudioEngine.AutomationClass In Owner.Automation
            If Automation.AutomationType = AutomationType Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Returns the first matching lane's color; with no match, Nothing gives the default Color
    ''' value.
    ''' </summary>
    Private Function pvAutomationColor(ByVal AutomationType As AutomationType_ENUM) As Color
        For Each Automation As AudioEngine.AutomationClass In Owner.Automation
            If Automation.AutomationType = AutomationType Then Return Automation.Color
        Next
        Return Nothing
    End Function

    Public ReadOnly Property HasVolumeAutomation() As Boolean Implements BriteRel.iAutomation.HasVolumeAutomation
        Get
            Return pvHasAutomation(AutomationType_ENUM.Volume)
        End Get
    End Property
    ''' <summary>
    ''' Always False for MIDI channels, whatever lanes the owner holds.
    ''' </summary>
    Public ReadOnly Property HasTrimAutomation() As Boolean Implements BriteRel.iAutomation.HasTrimAutomation
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property HasPanAutomation() As Boolean Implements BriteRel.iAutomation.HasPanAutomation
        Get
            Return pvHasAutomation(AutomationType_ENUM.Pan)
        End Get
    End Property
    Public ReadOnly Property TrimColor() As System.Drawing.Color Implements BriteRel.iAutomation.TrimColor
        Get
            Return pvAutomationColor(AutomationType_ENUM.Trim)
        End Get
    End Property
    Public ReadOnly Property VelocityColor() As System.Drawing.Color Implements BriteRel.iAutomation.VelocityColor
        Get
            Return pvAutomationColor(AutomationType_ENUM.Midi_VelocityFactor)
        End Get
    End Property
    Public ReadOnly Property VolumeColor() As System.Drawing.Color Implements BriteRel.iAutomation.VolumeColor
        Get
            Return pvAutomationColor(AutomationType_ENUM.Volume)
        End Get
    End Property
    Public ReadOnly Property HasVelocityAutomation() As Boolean Implements BriteRel.iAutomation.HasVelocityAutomation
        Get
            Return pvHasAutomation(AutomationType_ENUM.Midi_VelocityFactor)
        End Get
    End Property
    Public ReadOnly Property PanColor() As System.Drawing.Color Implements BriteRel.iAutomation.PanColor
        Get
            Return pvAutomationColor(AutomationType_ENUM.Pan)
        End Get
    End Property

    ''' <summary>
    ''' Owner must be non-null, since every property reads its Automation list.
    ''' </summary>
    Sub New(ByVal Owner As MidiChannel)
        Me.Owner = Owner
    End Sub
End Class
