Public Class frmCloneAudioChannel
    ''' <summary>
    ''' Project whose channels are cloned. The caller must set it before the form is shown, because
    ''' every handler dereferences it.
    ''' </summary>
    Public Project As Project.ProjectClass
    ''' <summary>
    ''' ID of the channel to clone. The Shown handler rejects zero.
    ''' </summary>
    Public SrcChannelID As Long

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim DstChannelID As Long
        Dim oldStalled As Project.ProjectClass.StallEngineResult


        ' Scans the form's top-level check boxes. If none is ticked, the click does nothing and
        ' the dialog stays open.
        Dim bChecked As Boolean = False
        For Each oCntrol In Me.Controls
            If TypeOf oCntrol Is CheckBox Then
                If CType(oCntrol, CheckBox).Checked Then
                    bChecked = True
                    Exit For
                End If
            End If
        Next

        If bChecked = False Then

            ' No ResumeEngine is needed here, because the engine has not been stalled yet.
            Exit Sub
        End If

        ' StallEngine fills oldStalled with the prior engine state. Each exit after this point
        ' passes it back to ResumeEngine.
        Project.StallEngine(oldStalled)


        Dim srcCHannel As Project.AudioChannel = Project.AudioChannel(SrcChannelID)
        ' The new channel mirrors the source's kind: aux, subgroup, or an input that becomes a
        ' music or audio track. Any other type leaves DstChannelID at zero.
        Select Case srcCHannel.Type
            Case Global.Project.AudioChannel.AudioChannelType.Aux
                DstChannelID = Project.Edit.Track.AddNewAuxiliar()
            Case Global.Project.AudioChannel.AudioChannelType.Input
                If srcCHannel.IsMusicChannel Then
                    DstChannelID = Project.Edit.Track.AddNewMusicTrack()
                Else
                    DstChannelID = Project.Edit.Track.AddNewAudioTrack()
                End If
            Case Global.Project.AudioChannel.AudioChannelType.SubGroup
                DstChannelID = Project.Edit.Track.AddNewSubGroup()
        End Select

        Dim dstChannel As Project.AudioChannel = Project.AudioChannel(DstChannelID)

        'Añadimos undo
        Dim Undo As New Project.UndoClass("clone channel", DstChannelID, BriteRel.UndoStateTypeENUM.Track, Global.Project.UndoClass.InternalType.None)
        ' the action 
        Dim TrackStateAdd = New Project.UndoState.ChannelAdded
        ' The undo entry records only the channel addition. It is stored before any properties,
        ' inserts or events are copied.
        TrackStateAdd.ChannelID = DstChannelID
        TrackStateAdd.UndoType = BriteRel.UndoStateTypeENUM.Track
        TrackStateAdd.SaveState(Project, DstChannelID)
        Undo.States.Add(TrackStateAdd)
        Project.Undo.AddUndo(Undo)


        'Copiamos propiedades básicas 
        If chkProperties.Checked Then

            Project.Util.CopyChannelProperties(srcCHannel, dstChannel)

        End If

        'Copiamos Inserts/FX
        If chkInserts.Checked Then
            Dim tempPath As String = Project.Paths.GetTempPath()
            ' An empty temp path stops before the inserts are copied. The new channel, its undo
            ' entry and any copied properties remain.
            If tempPath = "" Then
                MsgBox("Error copying inserts. Can't create temp folder", MsgBoxStyle.Exclamation)
                Project.ResumeEngine(oldStalled)
                Exit Sub
            End If
            tempPath += "\cloneChannel"

            ' Inserts are passed through a file: they are saved from the source, then loaded into
            ' the clone. OrElse skips the load if the save fails, and any failure only warns and
            ' continues.
            If Not Project.Util.SaveChannelFX(SrcChannelID, tempPath) OrElse _
                    Not Project.Util.LoadChannelFX(DstChannelID, tempPath) Then
                MsgBox("Error copying inserts")
            End If
        End If
        If chkEvents.Checked Then
            'Copiamos los eventos 
            Project.Util.CopyChannelEvents(SrcChannelID, DstChannelID)
            ' Clip effects on the clone are reset after its events are copied.
            Project.Edit.Extra.ResetAllClipsFX(Project.AudioChannel(DstChannelID))
        End If

        If chkAutomation.Checked Then
            'Copiamos la automatización
            Project.Util.CopyChannelAutomation(SrcChannelID, DstChannelID)
        End If

        If chkSends.Checked Then
            'copiamos los envios 
            Project.Util.CopyChannelSends(SrcChannelID, DstChannelID)
        End If

        'movemos la pista a debajo de la original
        Dim newOrder As New List(Of Long)
        Dim bSrc As Boolean = False
        ' Rebuilds the order from every entry except the last, inserting DstChannelID just after
        ' SrcChannelID. For example, the order 4,7,5,8 with source 7 gives 4,7,Dst,5.
        For loopc As Integer = 0 To Project.ChannelsOrder.Count - 2
            If bSrc Then
                newOrder.Add(DstChannelID)
                bSrc = False
            End If
            If Project.ChannelsOrder(loopc) = SrcChannelID Then
                bSrc = True
            End If
            newOrder.Add(Project.ChannelsOrder(loopc))
        Next
        'Updateamos los inserts para que se reflejen en los meters
        dstChannel.RaiseEvent_UpdateAllInserts()

        ' If the source sits second from last, the flag is set only on the final pass, so Dst is
        ' never inserted. In that case the current order is kept.
        If Project.ChannelsOrder(Project.ChannelsOrder.Count - 2) <> SrcChannelID Then
            Project.ChannelsOrder = newOrder
        End If

        'Updateamos visualmente
        Project.RaiseEvent_UpdateTracksView(Me)
        Project.RaiseEvent_UpdateEventsView(Me, DstChannelID)
        ' The views are refreshed while the engine is still stalled, then it resumes with the
        ' saved state.
        Project.ResumeEngine(oldStalled)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmCloneAudioChannel_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' A zero ID closes the dialog at once. Otherwise the title shows the source channel's
        ' name.
        If SrcChannelID = 0 Then
            MsgBox("Invalid Channel ID")
            Me.Close()
        Else
            Dim Channel As Project.AudioChannel
            Channel = Project.AudioChannel(SrcChannelID)
            Me.Text = "Clone [" + Channel.ChannelName + "]"
        End If
    End Sub
End Class
