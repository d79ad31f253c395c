''' <summary>
''' Abstract base that holds the ProjectClass each edit class works on.
''' </summary>
Public MustInherit Class EditParentClass
    Public Project As ProjectClass
End Class
