''' <summary>
''' Keeps VSTFx effects keyed by their ObjectID in a SortedList, so lookups by ID and iteration
''' order come from that list.
''' </summary>
Public Class ClipFXPool_Class
    Protected VstList As SortedList(Of Long, VSTFx)

    Public Sub New()
        VstList = New SortedList(Of Long, VSTFx)
    End Sub
    Public Sub AddVST(ByVal Vst As VSTFx)
        VstList.Add(Vst.ObjectID, Vst)
    End Sub
    Public Sub RemoveVST(ByVal ID As Long)
        Try
            VstList.Remove(ID)
        Catch ex As Exception

        End Try
    End Sub
    Public Sub Clear()
        VstList.Clear()
    End Sub
    Public Sub AppendPool(ByVal ClipFXPool As ClipFXPool_Class)
        For Each i In ClipFXPool.VstList.Keys
            ' SortedList.Add throws on a key already present, so merging pools that share an
            ' effect stops partway.
            VstList.Add(i, ClipFXPool.VstList(i))
        Next
    End Sub
    Default Public ReadOnly Property VST(ByVal ID As Long) As VSTFx
        Get
            Try
                ' A missing ID raises KeyNotFoundException, which becomes Nothing.
                Return VstList(ID)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
End Class
