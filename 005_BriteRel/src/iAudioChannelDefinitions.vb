Namespace iAudioChannelDefinitions

    ''' <summary>
    ''' One aux send of a channel. Level is in dB, Pan -1..1. Lists sort by AuxNumber.
    ''' </summary>
    Public Class AuxDataClass
        Implements IComparable(Of AuxDataClass)

        Public AuxNumber As Integer
        Public ID As Object
        Public Name As String = ""
        Public Level As Double
        Public Pan As Double
        Public Muted As Boolean
        Public isPreFader As Boolean

        Public Function Clone() As AuxDataClass
            Return CType(MemberwiseClone(), AuxDataClass)
        End Function

        Public Function CompareTo(ByVal other As AuxDataClass) As Integer Implements System.IComparable(Of AuxDataClass).CompareTo
            Return AuxNumber.CompareTo(other.AuxNumber)
        End Function
    End Class

    ''' <summary>
    ''' One insert (effect) of a channel. Lists sort by InsertNumber, the position in the chain.
    ''' </summary>
    Public Class InsertDataClass
        Implements IComparable(Of InsertDataClass)

        Public ID As Object
        Public Name As String = ""
        Public InsertNumber As Integer
        Public Bypass As Boolean

        Public Function CompareTo(ByVal other As InsertDataClass) As Integer Implements System.IComparable(Of InsertDataClass).CompareTo
            Return InsertNumber.CompareTo(other.InsertNumber)
        End Function
    End Class

End Namespace
