''' <summary>
''' Exposes the position and range properties of a horizontal scroll bar as doubles, each stored in
''' the base integer property multiplied by 100. Setting 1.234 stores CInt(123.4) = 123 and reads
''' back 1.23, so precision stops at two decimals, and CInt rounds halves to even. The properties
''' hide rather than override the base members, so code holding the object as a plain HScrollBar
''' reads the raw integers. The base Scroll and ValueChanged events also report those unscaled
''' values.
''' </summary>
Public Class HScrollBarFloat
    Inherits HScrollBar

    Public Overloads Property Value() As Double
        Get
            Return MyBase.Value / 100
        End Get
        Set(ByVal NewValue As Double)
            MyBase.Value = CInt(NewValue * 100)
        End Set
    End Property

    Public Overloads Property Maximum() As Double
        Get
            Return MyBase.Maximum / 100
        End Get
        Set(ByVal NewValue As Double)
            MyBase.Maximum = CInt(NewValue * 100)
        End Set
    End Property

    Public Overloads Property Minimum() As Double
        Get
            Return MyBase.Minimum / 100
        End Get
        Set(ByVal NewValue As Double)
            MyBase.Minimum = CInt(NewValue * 100)
        End Set
    End Property


    Public Overloads Property SmallChange() As Double
        Get
            Return MyBase.SmallChange / 100
        End Get
        Set(ByVal NewValue As Double)
            MyBase.SmallChange = CInt(NewValue * 100)
        End Set
    End Property

    Public Overloads Property LargeChange() As Double
        Get
            Return MyBase.LargeChange / 100
        End Get
        Set(ByVal NewValue As Double)
            MyBase.LargeChange = CInt(NewValue * 100)
        End Set
    End Property


End Class
