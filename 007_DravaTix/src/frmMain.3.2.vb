Imports BriteRel

Partial Public Class frmMain

    ''' <summary>
    ''' Opens the clip gain window for selected clips in Selector mode or for clips inside the brush
    ''' in Envelope mode; otherwise does nothing.
    ''' </summary>
    Private Sub btnClipGain_Click(sender As Object, e As System.EventArgs)
        If TrackEditor IsNot Nothing AndAlso ProjectOBJ IsNot Nothing Then
            Dim ClipIDs As List(Of Long) = Nothing
            Dim IsClips_Selected As Boolean = TrackEditor.Mode = Global.TrackEditor.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Selector AndAlso ProjectOBJ.Util.ProjectHasSelectedAudioEvents()
            Dim IsClips_In_EnvelopeMode As Boolean = TrackEditor.Mode = Global.TrackEditor.GFTrackEventsCtrlParentClass.TrackEditorModeENUM.Envelope AndAlso TrackEditor.ProjectHasAudioClipsInsideBrush(True, ClipIDs)
            If IsClips_Selected Or IsClips_In_EnvelopeMode Then
                ' Only one gain window is kept open, because every window shares StartGainList.
                If Application.OpenForms.OfType(Of CommonForms.frmClipGainV2)().Any() Then Application.OpenForms.OfType(Of CommonForms.frmClipGainV2)().First().Close()

                'CLIP GAIN
                Dim PositionAtCursor As Boolean
                ' From the toolbar button the form opens at the cursor and the cursor jumps onto
                ' the slider thumb; from any other sender the form is placed so the thumb lands
                ' under the cursor.
                If sender Is btnClipGain Then PositionAtCursor = False Else PositionAtCursor = True
                Dim frm As New CommonForms.frmClipGainV2()
                AddHandler frm.GainChanged, AddressOf frmGainChangeValue_HandlerV2
                If IsClips_Selected Then
                    TrackEditor.ProjectHasSelectedAudioClips(ClipIDs)
                End If
                Dim wEvent As AudioEngine.WaveEventClass = Nothing
                ' A single clip presets the slider to its gain; several clips show the
                ' multiple-clips label and leave the slider at its default.
                If ClipIDs.Count = 1 Then
                    wEvent = ProjectOBJ.Util.FindEvent(ClipIDs.Item(0), 0L, True)
                End If
                ' Refilled with the starting gains of the clips being edited and passed to every
                ' ChangeEventsGain call while the form is open.
                StartGainList.Clear()

                If wEvent IsNot Nothing Then
                    Try
                        ' The slider works in tenths, so a gain of -3.5 gives -35; a value outside
                        ' the slider range is dropped by the empty Catch.
                        frm.TrackBar1.Value = wEvent.Gain * 10.0
                        frm.TrackBar1.Tag = CInt(wEvent.Gain * 10.0)
                    Catch ex As Exception

                    End Try

                    Dim SelectedAudioClipIDs As New List(Of Long)
                    SelectedAudioClipIDs.Add(wEvent.ID)
                    pvFill_StartGainList_UsingIDs(SelectedAudioClipIDs, StartGainList)
                Else
                    frm.lblMultipleClips.Visible = True
                    pvFill_StartGainList_UsingIDs(ClipIDs, StartGainList)
                End If

                'Frame To Edge Values
                Dim FrameToEdge_V As Integer
                With frm.TrackBar1
                    ' Pixel y of the thumb, counted up from the slider bottom. Example: height
                    ' 200, range -100..100, value 0 gives ratio 1.0 and Bottom - 100.
                    Dim Ratio As Double = .ClientRectangle.Height / (.Maximum - .Minimum)
                    FrameToEdge_V = .Bottom - (.Value - .Minimum) * Ratio
                End With
                ' Size is set to MaximumSize on Load, so the size always comes from MaximumSize.
                AddHandler frm.Load, AddressOf frmGainShownHandler

                If PositionAtCursor = False Then
                    ' MaximumSize is put back after the move so the Load handler still sees the
                    ' saved value.
                    Dim OldMaxSize As Size = frm.MaximumSize
                    frm.Left = Cursor.Position.X
                    frm.Top = Cursor.Position.Y
                    frm.MaximumSize = OldMaxSize

                    'Force cursor to position at Track 0 of gain form
                    Dim pt As Point = Cursor.Position
                    ' Half the client width minus 8 scaled pixels puts the cursor over the thumb
                    ' column.
                    pt.Offset(frm.ClientRectangle.Width \ 2 - DPI.ScaleX(8), FrameToEdge_V)
                    Cursor.Position = pt
                Else
                    Dim OldMaxSize As Size = frm.MaximumSize
                    frm.Left = Cursor.Position.X - frm.ClientRectangle.Width \ 2 + DPI.ScaleX(8)
                    frm.Top = Cursor.Position.Y - FrameToEdge_V
                    frm.MaximumSize = OldMaxSize
                End If
                frm.Show(Me)
            End If
        End If
    End Sub
    Private Sub frmGainShownHandler(Sender As Form, tmp As Object)
        Sender.Size = Sender.MaximumSize
    End Sub

    ''' <summary>
    ''' Called on each slider change; the form decides through SaveUndo whether this step is added
    ''' to undo.
    ''' </summary>
    Private Sub frmGainChangeValue_HandlerV2(ByVal newGain_dB As Double, SaveUndo As Boolean)
        If TrackEditor IsNot Nothing Then
            TrackEditor.ChangeEventsGain(newGain_dB, SaveUndo, StartGainList)
        End If
    End Sub

    ''' <summary>
    ''' Always records undo, unlike the slider-change handler.
    ''' </summary>
    Private Sub frmGainSelectClose_Handler(ByVal newGain As Double)
        If TrackEditor IsNot Nothing Then
            TrackEditor.ChangeEventsGain(newGain, True, StartGainList)
        End If
    End Sub
    Private Sub imnuSelectNone_Click(sender As Object, e As EventArgs)
        mnuSelectNone_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Clears the brush and the selection of events and automation in every audio and MIDI channel,
    ''' then fires the selection-changed handler once for all of them.
    ''' </summary>
    Public Sub mnuSelectNone_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        TrackEditor.ClearBrushSelection()

        'DESELECT EVERYTHING
        For Each obj As Object In ProjectOBJ.Channels
            Dim AutomationList As List(Of AudioEngine.AutomationClass)
            If TypeOf obj Is Project.AudioChannel Then
                Dim wCha As Project.AudioChannel = obj
                wCha.AudioEngineEvents.ClearSelection()
                AutomationList = wCha.Automation
            ElseIf TypeOf obj Is Project.MidiChannel Then
                Dim wCha As Project.MidiChannel = obj
                wCha.AudioEngineEvents.ClearSelection()
                AutomationList = wCha.Automation
            End If
            For Each wAutomation As AudioEngine.AutomationClass In AutomationList
                wAutomation.ClearSelection()
            Next
        Next

        TrackEditor_Editor_SelectionChanged()

        'Update Events View
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub
    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        Dim AllEnd As Double = ProjectOBJ.Util.GetProjectLength()
        CommonForms.frmSelectFrom.SelectArea(ProjectOBJ, -1, AllEnd + 10.0)

        'Update Events View
        ProjectOBJ.RaiseEvent_UpdateEventsView(Me, -1)
    End Sub

    Private Sub mnuSelectFromTo_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub

        Dim frm As New CommonForms.frmSelectFrom
        frm.Project = ProjectOBJ
        frm.TrackEditor = TrackEditor
        frm.ShowDialog(Me)
    End Sub

    Private Sub btnRecord_DropDownOpening(sender As Object, e As System.EventArgs)
        Try
            ' All three are cleared first so at most one mode shows checked; if ProjectOBJ is
            ' Nothing the Catch leaves all unchecked.
            Me.MnuBlendRecMode.Checked = False
            Me.mnuPunchInToolStrip.Checked = False
            Me.mnuPunchInwithMute.Checked = False
            Select Case ProjectOBJ.Settings.RecordMode
                Case Project.Project_Settings.RecordModeENUM.Blend
                    Me.MnuBlendRecMode.Checked = True
                Case Project.Project_Settings.RecordModeENUM.Punch
                    Me.mnuPunchInToolStrip.Checked = True
                Case Project.Project_Settings.RecordModeENUM.PunchWithMute
                    Me.mnuPunchInwithMute.Checked = True
            End Select
        Catch ex As Exception
        End Try



        Try
            Dim NrOfRows As Integer = 2

            Dim dropDownHeight As Integer = btnRecord.DropDown.Height
            ' AutoSize is turned off so the fixed size below is kept. Example: rows 22 px high
            ' give 44 plus the scaled 8.
            btnRecord.DropDown.AutoSize = False

            btnRecord.DropDown.Width = MnuBlendRecMode.Width + DPI.ScaleX(4)
            btnRecord.DropDown.Height = NrOfRows * MnuBlendRecMode.Height + DPI.ScaleX(8)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' The first click starts a timer at 90% of the system double-click time; a second click before
    ''' it ticks counts as a double click and opens the volume control.
    ''' </summary>
    Private Sub btnVolIcon_Click(sender As Object, e As EventArgs)
        If Me.tmrBtnVolIcon.Enabled = False Then
            Me.tmrBtnVolIcon.Enabled = False
            Me.tmrBtnVolIcon.Interval = System.Windows.Forms.SystemInformation.DoubleClickTime * 0.9
            tmrBtnVolIcon.Enabled = True
        Else
            btnVolume_Click(btnVolIcon, e)
        End If
    End Sub

    ''' <summary>
    ''' A single click mutes and keeps the level in PrevVol; the next one restores PrevVol, or 50%
    ''' if none was kept. The factor is stored 0..1, so 0.8 shows as 80.
    ''' </summary>
    Private Sub tmrBtnVolIcon_Tick(sender As Object, e As EventArgs)
        tmrBtnVolIcon.Enabled = False
        Dim curVol As Integer = AudioEngine.AE_WDM.WDM_VolumeFactor * 100.0
        Dim newVol As Integer
        If curVol = 0 Then
            If PrevVol > 0 Then
                newVol = PrevVol
            Else
                newVol = 50
            End If
        Else
            PrevVol = curVol
            newVol = 0
        End If

        AudioEngine.AE_WDM.WDM_VolumeFactor = newVol / 100.0
        Me.UpdateVolumeButton()
    End Sub


    Private Sub btnExport_Click(sender As Object, e As EventArgs)
        mnuExportTo_Click(Nothing, Nothing)
    End Sub

    Private Sub TrackEditor_StartClipMovement(ByVal AlignX As Double)
        'Show user helping dialog
        Dim x As Integer = GlobalDefinitions.GlobalSettings.MainWindow.AlignTipShownCounter
        ' The tip is shown on at most 16 moves in total, since the counter lives in the global
        ' settings.
        If x > 15 Then Exit Sub
        GlobalDefinitions.GlobalSettings.MainWindow.AlignTipShownCounter += 1


        'DPI fix
        Dim Lpos As Point
        With btnAlign.Bounds
            Lpos = .Location
            ' Bounds are in mainBar client coordinates, so the point 4 scaled pixels below
            ' btnAlign is converted through mainBar.
            Lpos.Y += (.Height + DPI.ScaleY(4))
        End With
        Dim gpos As Point = mainBar.PointToScreen(Lpos)

        Dim frm As New frmMoveAlignInfo
        frm.Location = gpos
        Try
            frm.PictureBox1.Image = btnAlign.Image
        Catch ex As Exception

        End Try
        If AlignX > 0 Then
            frm.Label1.Text = "Movement is aligned to " & CStr(AlignX) & " second(s)"
        Else
            frm.Label1.Text = "Movement is not aligned to grid"
        End If
        frm.Show(Me)
    End Sub

    Private Sub mnuSpaceKey_DropDownOpening(sender As Object, e As EventArgs)
        Dim curValue As Integer = GlobalDefinitions.GlobalSettings.MainWindow.SpaceKeyBehaviour
        For Each obj As Object In mnuSpaceKey.DropDownItems
            If TypeOf obj Is ToolStripMenuItem Then
                Dim obji As ToolStripMenuItem = obj
                ' Items are matched to SpaceKeyBehaviour by the last character of their Name, so
                ' only values 0 to 9 can be shown.
                If Microsoft.VisualBasic.Right(obji.Name, 1) = CStr(curValue) Then
                    obji.Checked = True
                Else
                    obji.Checked = False
                End If
            End If
        Next
    End Sub

    Private Sub mnuSpcOpt_Click(sender As Object, e As EventArgs)
        If TypeOf sender Is ToolStripMenuItem Then
            Dim obji As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
            ' Each item name must end in a digit; any other last character makes the Integer
            ' conversion throw.
            Dim value As Integer = Microsoft.VisualBasic.Right(obji.Name, 1)
            GlobalDefinitions.GlobalSettings.MainWindow.SpaceKeyBehaviour = value
        End If
    End Sub


    Private Sub mnuAlignToClips_Click(sender As Object, e As EventArgs)
        Try
            TrackEditor.AlignToClips = Not TrackEditor.AlignToClips
        Catch ex As Exception

        End Try
    End Sub


    Private Sub btnMoveEvLeft_Click(sender As Object, e As EventArgs)
        If ProjectOBJ IsNot Nothing AndAlso TrackEditor IsNot Nothing Then
            TrackEditor.MoveNexto_Events(True)
        End If
    End Sub

    Private Sub btnMoveEvRight_Click(sender As Object, e As EventArgs)
        If ProjectOBJ IsNot Nothing AndAlso TrackEditor IsNot Nothing Then
            TrackEditor.MoveNexto_Events(False)
        End If
    End Sub

    Private Sub mnuOptions_DropDownOpening(sender As Object, e As EventArgs)
        If ProjectOBJ IsNot Nothing Then
            mnuMultipleInputs.Checked = ProjectOBJ.Settings.MultipleInputs
        End If
    End Sub
    Private Sub mnuMultipleInputs_Click(sender As Object, e As EventArgs)
        If ProjectOBJ IsNot Nothing Then
            ' Checked still holds the state set when the menu opened, so negating it flips the
            ' setting.
            ProjectOBJ.Settings.MultipleInputs = Not mnuMultipleInputs.Checked
            TrackEditor.SetInOutVisible(ProjectOBJ.Settings.MultipleInputs)
        End If
    End Sub

    Private Sub mnuImportData_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If OpenFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim filename As String = OpenFileDialog1.FileName
            Dim wProject As Project.ProjectClass
            Dim saveObj As Project.SaveFiles.EAMFormat1 = Nothing

            ' Nothing means the file could not be loaded; the active project is left unchanged.
            wProject = Project.SaveFileManager.LoadProjectInspect(filename, Me, saveObj)
            If wProject Is Nothing Then
                MsgBox("Error loading project", vbCritical, "Error")
                Exit Sub
            End If

            Dim frm As New frmImportProject
            frm.wProject = wProject
            frm.activeProject = ProjectOBJ
            frm.saveObj = saveObj

            frm.lblProject.Text = IO.Path.GetFileNameWithoutExtension(filename)
            frm.ShowDialog(Me)
            ' The inspected project is deactivated once the dialog closes, whether or not anything
            ' was imported.
            wProject.Deactivate()
        End If
    End Sub

End Class
