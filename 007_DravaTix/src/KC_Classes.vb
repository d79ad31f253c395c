''' <summary>
''' Holds a text-and-tag pair whose instances sort by Tag alone. Text plays no part in ordering, so
''' two pairs with equal tags compare as equal whatever their text.
''' </summary>
Public Class KC_Classes

    Public Class TextAndTag_Class
        Implements IComparable(Of TextAndTag_Class)

        Public Text As String
        Public Tag As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal Text As String, ByVal Tag As String)

            Me.Text = Text
            Me.Tag = Tag

        End Sub

#Region "IComparable(Of TextAndTag_Class) Implementations"
        Public Function CompareTo(ByVal other As DravaTix.KC_Classes.TextAndTag_Class) As Integer Implements System.IComparable(Of DravaTix.KC_Classes.TextAndTag_Class).CompareTo
            ' With vbTextCompare the comparison ignores case, so tags "abc" and "ABC" give 0.
            Return StrComp(Tag, other.Tag, vbTextCompare)
        End Function
#End Region

    End Class

End Class
