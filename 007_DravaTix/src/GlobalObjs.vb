''' <summary>
''' Holds a single shared MusicLibraryClass instance reachable from anywhere.
''' </summary>
Public Class GlobalObjs
    Public Shared MusicLibrary As New MusicLibraryClass
End Class
