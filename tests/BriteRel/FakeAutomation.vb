Imports BriteRel

''' <summary>
''' The automation a fake channel reports: which parameters are automated, and their colours.
''' </summary>
Public Class FakeAutomation
    Implements iAutomation

    ''' <summary>
    ''' Public flags a test sets, each read back by the matching Has property. All start False, so
    ''' no parameter counts as automated.
    ''' </summary>
    Public Volume, Trim, Pan, Velocity As Boolean

    Public ReadOnly Property HasVolumeAutomation As Boolean Implements iAutomation.HasVolumeAutomation
        Get
            Return Volume
        End Get
    End Property
    Public ReadOnly Property HasTrimAutomation As Boolean Implements iAutomation.HasTrimAutomation
        Get
            Return Trim
        End Get
    End Property
    Public ReadOnly Property HasPanAutomation As Boolean Implements iAutomation.HasPanAutomation
        Get
            Return Pan
        End Get
    End Property
    Public ReadOnly Property HasVelocityAutomation As Boolean Implements iAutomation.HasVelocityAutomation
        Get
            Return Velocity
        End Get
    End Property
    ''' <summary>
    ''' Fixed, distinct colours, so a drawing of any automated parameter can be told apart.
    ''' </summary>
    Public ReadOnly Property VolumeColor As Color = Color.Blue Implements iAutomation.VolumeColor
    Public ReadOnly Property TrimColor As Color = Color.Green Implements iAutomation.TrimColor
    Public ReadOnly Property PanColor As Color = Color.Crimson Implements iAutomation.PanColor
    Public ReadOnly Property VelocityColor As Color = Color.Orange Implements iAutomation.VelocityColor
End Class
