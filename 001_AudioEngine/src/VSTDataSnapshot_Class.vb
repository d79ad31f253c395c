''' <summary>
''' The state of a list of effects (path, name, bypass, program data), kept to rebuild them later:
''' for undo, and when clip effects are copied.
''' </summary>
Public Class VSTDataSnapshot_Class
    Public Items As New List(Of VSTData_Item_Class)

    Public Function ItemByIndex(ByVal Index As Integer) As VSTData_Item_Class
        Return Items(Index)
    End Function

    ''' <summary>Nothing when no item came from an effect with this ID.</summary>
    Default Public ReadOnly Property Item(ByVal OriginalID As Long) As VSTData_Item_Class
        Get
            For Each I In Items
                If I.OriginalID = OriginalID Then Return I
            Next
            Return Nothing
        End Get
    End Property

    Public Class VSTData_Item_Class
        Public OriginalID As Long
        Public Bypass As Boolean
        Public DisplayName As String
        Public VSTPath As String
        Public ChunkData() As Byte
    End Class
End Class
