''' <summary>
''' Adds a rectangle hit test that, unlike Rectangle.Contains, also accepts points on the right and
''' bottom edges and one pixel beyond them.
''' </summary>
Public Module ExtensionsMethods

    <System.Runtime.CompilerServices.Extension()> _
   Public Function Contains2(ByVal rect As Rectangle, ByVal x As Integer, ByVal y As Integer) As Boolean
        If x >= rect.X And x <= (rect.Right + 1) AndAlso y >= rect.Y And y <= (rect.Bottom + 1) Then
            Return True
        End If
        Return False
    End Function

End Module
