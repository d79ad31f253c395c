Namespace Eam1Import
    ''' <summary>
    ''' A project file of the earlier program. Nothing in this tree describes that file's layout
    ''' (only the channel modes and event type in AudioChannel_Imports.vb), so no file is taken for
    ''' one and every project goes to the EAMFormat1 loader.
    ''' </summary>
    Public Class ProjectFile_Class
        Public Shared Function Check_If_EAM1_Project(ByVal FilePath As String) As Boolean
            Return False
        End Function

        Public Function LoadProject(ByVal FilePath As String) As Boolean
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Moves a loaded earlier-program project into a new project; with no file loaded there is
    ''' nothing to move.
    ''' </summary>
    Public Class ImportProject
        Public Shared Sub LoadProject(ByVal Project As ProjectClass, ByVal ProjectFile As ProjectFile_Class)
        End Sub
    End Class
End Namespace
