' Keeps an undo copy of an audio channel's insert settings together with its plug-in chain.
' pvSaveState records the InsertData entries and, for each plug-in in the engine channel's FXList,
' the object itself plus a program file written to an undo path. pvRestoreState rebuilds the chain
' in saved order: plug-ins still on the channel are reused, missing ones are loaded again with
' their saved ID and program file, and plug-ins not in the snapshot are freed once the new list is
' in place. Insert settings are reapplied last.
Imports BriteRel
Imports BriteRel.iAudioChannelDefinitions
Imports BriteRel.iCustomEventDefinitions

Namespace UndoState
Public Class FxListPlusVSTData
    Inherits UndoState_ParentClass
    Implements ICloneable

    ''' <summary>
    ''' Both lists are replaced on every save, so these initial values matter only for a restore
    ''' with no prior save.
    ''' </summary>
    Private InsertDataList As New List(Of InsertDataClass)
    Private vstList As New List(Of VSTDataClass)

    Sub New()
    End Sub

    Protected Overrides Sub pvSaveState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        UndoType = UndoStateTypeENUM.FxList

        InsertDataList = New List(Of InsertDataClass)
        vstList = New List(Of VSTDataClass)

        Dim ch = Project.Channel(ChannelID)

        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)

            'saves data
            Dim L = achn.TotalInserts - 1
            For i As Integer = 0 To L
                InsertDataList.Add(achn.InsertData(i))
            Next

            'saves vst objects
            For Each vst In achn.AudioEngineChannel.FXList
                Dim vdata As New VSTDataClass
                vdata.Vst = vst
                ' If writing the program fails, the path is cleared, and restore then loads no
                ' program for that plug-in.
                vdata.VstStatusFile = GetUndoFilePath()
                If Not vst.Program_SaveToFile(vdata.VstStatusFile) Then vdata.VstStatusFile = ""
                vstList.Add(vdata)
            Next
        Else
            Throw New Exception("Can't save FX list of non audio channel")
        End If
    End Sub

    Protected Overrides Sub pvRestoreState(ByVal Project As Project.ProjectClass, ByVal ChannelID As Long)
        Dim ch = Project.Channel(ChannelID)


        If TypeOf ch Is AudioChannel Then
            Dim achn = DirectCast(ch, AudioChannel)

            Dim newList As New List(Of AudioEngine.VSTFx)

            'find vst objects on the saved vst list that are not on the channel FXList (they must be created again)
            For Each vdata In vstList
                ' newList gathers saved plug-ins whose ObjectID is no longer on the channel. For
                ' example, saved IDs {3, 7} with channel {3} gives the object for 7.
                If util_FXList_Contains(achn, vdata.Vst.ObjectID) = False Then newList.Add(vdata.Vst)
            Next

            'find all vst objects on the channel vst not found on the snapshot
            Dim RemoveList As New List(Of AudioEngine.VSTFx)
            ' RemoveList is the converse: plug-ins on the channel whose ID is not in the snapshot.
            For Each vst In achn.AudioEngineChannel.FXList
                If util_VSTDataList_Contains(vst.ObjectID) = False Then RemoveList.Add(vst)
            Next

            'create FX list with new vst's and original ones 
            Dim setList As New List(Of AudioEngine.VSTFx)
            For Each vdata In vstList
                Dim vstobj As AudioEngine.VSTFx
                Dim loaded As Boolean = False
                ' Membership is tested by object reference, since newList holds the saved objects
                ' themselves.
                If newList.Contains(vdata.Vst) Then
                    Dim path As String = vdata.Vst.Info.dllPath
                    ' Paths starting with "gf:" have every colon replaced by a backslash and are
                    ' fetched through VSTManager. Any other path gets a new VSTFx at the engine's
                    ' sample rate.
                    If Left(vdata.Vst.Info.dllPath, 3) = "gf:" Then
                        path = Replace(vdata.Vst.Info.dllPath, ":", "\")
                        vstobj = VSTManager.Manager.GetVSTObj(path, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                    Else
                        vstobj = New AudioEngine.VSTFx(AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                    End If


                    'user created a new fx
                    If vstobj.LoadVST(path, Project.GetHashCode) Then
                        ' On success the object joins the channel and takes the saved ObjectID, so
                        ' later undo states match it by ID. On failure the user is told and the
                        ' plug-in is left out of setList.
                        achn.AddVstToChannel(vstobj, path, False)
                        vstobj.ObjectID = vdata.Vst.ObjectID
                        loaded = True
                    Else
                        MsgBox("Error loading VST" + vbNewLine + vdata.Vst.Info.dllPath)
                        vstobj = Nothing
                    End If

                Else
                    'use the original fx
                    vstobj = vdata.Vst
                End If

                If vstobj IsNot Nothing Then
                    vstobj.DisplayName = vdata.Vst.DisplayName
                    ' Only plug-ins loaded again here get their program from file; reused ones
                    ' keep their live state.
                    If loaded AndAlso vdata.VstStatusFile <> "" Then vstobj.Program_LoadFromFile(vdata.VstStatusFile)
                    setList.Add(vstobj)
                End If

            Next

            'change FX list
            achn.AudioEngineChannel.LockChannel()
            ' The new chain is swapped in under the channel lock. Plug-ins in RemoveList are freed
            ' only after the unlock, by which point FXList no longer holds them.
            achn.AudioEngineChannel.FXList = setList
            achn.AudioEngineChannel.UnlockChannel()

            For Each VstObj In RemoveList
                VstObj.Free(False)
            Next

            'restore inserts
            achn.ChangeInsertSettings(InsertDataList)
            achn.RaiseEvent_UpdateAllInserts()

        Else
            Throw New Exception("pvRestoreState: Invalid channel type")
        End If


    End Sub

    ''' <summary>
    ''' Linear search by ObjectID over the channel's current chain.
    ''' </summary>
    Private Function util_FXList_Contains(ByVal chn As AudioChannel, ByVal vstID As Long) As Boolean
        For Each fx In chn.AudioEngineChannel.FXList
            If fx.ObjectID = vstID Then Return True

        Next
        Return False
    End Function

    ''' <summary>
    ''' The same search over the saved plug-in list.
    ''' </summary>
    Private Function util_VSTDataList_Contains(ByVal vstID As Long) As Boolean
        For Each vstdata In vstList
            If vstdata.Vst.ObjectID = vstID Then Return True

        Next
        Return False
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return Me.MemberwiseClone
    End Function

    Private Class VSTDataClass
        Public Vst As AudioEngine.VSTFx
        Public VstStatusFile As String
    End Class

End Class
End Namespace
