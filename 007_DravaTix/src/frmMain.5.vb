Imports BriteRel
Imports AudioEngine
Imports TrackEditor
Imports Project
Imports VSTManager
Imports CommonForms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
    Implements iMainForm
    Implements iMainFormKC

    '----------------------------------PROPERTIES IFORMKC
    Public Event BottomPanel_ValuesChanged As iMainFormKC.BottomPanel_ValuesChangedEventHandler Implements iMainFormKC.BottomPanel_ValuesChanged
    ''' <summary>
    ''' Voice removal applies only to music channels. The undo state is saved before the value
    ''' changes.
    ''' </summary>
    Private Sub TrkBarVoiceRemoval_Scroll()
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim cAudioChannel As AudioChannel
            cAudioChannel = TryCast(wChn, AudioChannel)
            If cAudioChannel.IsMusicChannel Then
                cAudioChannel.SaveUndoState("change voice removal", BriteRel.UndoStateTypeENUM.ChannelSettings, 4, 0, False)
                ' A trackbar value of 75 becomes 0.75.
                cAudioChannel.VoiceRemoval = TrkBarVoiceRemoval.Value / 100.0
                RaiseEvent BottomPanel_ValuesChanged(cAudioChannel.ID)
            End If
        End If
    End Sub

    Private Sub UpdateBottomPanel_VoiceRemovalTrackBar(ChannelID As Long, NewValue As Integer) Implements iMainFormKC.UpdateBottomPanel_VoiceRemovalTrackBar
        If ChannelID = SelectedChannelID Then
            Try
                ' A value outside the trackbar's range throws and is ignored, which leaves the old
                ' position.
                TrkBarVoiceRemoval.Value = NewValue
            Catch ex As Exception

            End Try
        End If
    End Sub

    'FX
    Public Event FXTemplateListChanged As iMainFormKC.FXTemplateListChangedEventHandler Implements iMainFormKC.FXTemplateListChanged

    Private Sub UpdateBottomPanel_FXTemplateList(ChannelID As Long) Implements iMainFormKC.UpdateBottomPanel_FXTemplateList
        'carica effetti template
        FXTreeviewUtil.UpdateEffectsTreeView(FxTreeView, "")
        'load buttons
        UpdateChannelTab(SelectedChannelID)
    End Sub

    Private Sub FxTreeView_DoubleClick(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        If FxAllowSelect = False Then Exit Sub
        ' Nodes without a Tag are ignored. The Tag is passed as the preset to load.
        If Not FxTreeView.SelectedNode Is Nothing Then
            If Not FxTreeView.SelectedNode.Tag Is Nothing Then
                Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
                If TypeOf wChn Is AudioChannel Then
                    Dim cAudioChannel = TryCast(wChn, AudioChannel)
                    ' The tab is refreshed and listeners told only when loading succeeds.
                    If FXTreeviewUtil.LoadFXPreset(ProjectOBJ, cAudioChannel, CStr(FxTreeView.SelectedNode.Tag)) = True Then
                        UpdateChannelTab(SelectedChannelID)
                        RaiseEvent FXTemplateListChanged(SelectedChannelID)
                    End If
                End If
            End If
        End If
    End Sub


    'quick effects

    Private Sub GfEffectPanel1_ButtonClicked(Sender As GFEffectPanel, Index As Integer)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            'save undo
            Dim U As New UndoClass("Change effect settings", SelectedChannelID, UndoState.UndoStateTypeENUM.FXList, UndoClass.InternalType.Normal)
            Dim S As New UndoState.FxListPlusVSTData
            S.ChannelID = SelectedChannelID
            S.UndoFolder = ProjectOBJ.Paths.UndoPath
            S.UndoType = UndoState.UndoStateTypeENUM.FXList
            S.SaveState(ProjectOBJ, SelectedChannelID)
            U.States.Add(S)
            ProjectOBJ.Undo.AddUndo(U)
            Dim wA = TryCast(wChn, AudioChannel)
            ' Index 4 removes the effect. Index 3 loads with ForceDefault. Indexes 0..2 load
            ' preset file Index + 1.
            If Index = 4 Then
                wA.Util_RemoveVSTofType("gf:" + Sender.Tag)
                ' -1 is also what EAM_UpdateQuickEffects_Panel shows when the effect is absent.
                Sender.SelectedButtonIndex = -1
            Else
                Dim ForceDefault As Boolean = False
                If Index = 3 Then
                    ForceDefault = True
                End If
                'qui devo caricare il preset eam
                Dim aFileName As String = GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH
                aFileName = GlobalDefinitions.Util.GetAbsolutePath(aFileName, False)
                ' With Index 1 and Tag T this gives "<presets>\g.f. T\2.preset".
                aFileName += "\g.f. " + Sender.Tag + "\" + CStr(Index + 1) + ".preset"
                If EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, SelectedChannelID, "gf\" + Sender.Tag, aFileName, ForceDefault, Me, AudioEngine.VSTFx.VST_FX_Type.Unknown) = False Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")
                End If
            End If
        End If
        ' Focus goes back to the effects panel. Any failure doing so is ignored.
        Try
            PanelEamEffects.Focus()
        Catch ex As Exception

        End Try

    End Sub
    Private Sub EAM_EQ_Setting(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim aFileName As String = GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH
        aFileName = GlobalDefinitions.Util.GetAbsolutePath(aFileName, False)
        Dim KeyName As String = "gf:Graphic EQ"
        Dim EQ As AudioEngine.VSTFx = Nothing
        For Each V In wChn.AudioEngineChannel.FXList
            If StrComp(V.Info.dllPath, KeyName, CompareMethod.Text) = 0 Then
                If V.EffectType = VSTFx.VST_FX_Type.GFPlugin Then
                    EQ = V
                    Exit For
                End If
            End If
        Next
        If Not EQ Is Nothing Then
            Dim Fine As Boolean = False
            ' Every child of PanelEQButtons must be a RadioButton, or this cast throws.
            For Each R As RadioButton In PanelEQButtons.Controls
                Dim aFN As String = aFileName + ("\g.f. Graphic EQ\" + R.Tag)
                ' Empty tags and tags with ":" (such as ":custom:") are not preset files, so they
                ' are never compared.
                If R.Tag <> "" AndAlso Not CStr(R.Tag).Contains(":") Then
                    ' Programs within a tolerance of 0.1 count as equal.
                    If EQ.ComparePrograms(aFN, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                        R.Checked = True
                        Fine = True
                        Exit For
                    End If
                End If
            Next
            ' An EQ that matches no preset file shows as EQButton7. A channel with no EQ shows as
            ' EQButton1.
            If Not Fine Then
                EQButton7.Checked = True
            End If
        Else
            EQButton1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' GroupBox1 may hold other controls, because only RadioButtons are checked. An unmatched gate
    ''' shows as NoiseGateButton5, and no gate at all shows as NoiseGateButton1.
    ''' </summary>
    Private Sub EAM_NoiseGate_Setting(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim aFileName As String = GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH
        aFileName = GlobalDefinitions.Util.GetAbsolutePath(aFileName, False)

        Dim KeyName As String = "gf:Noise Gate"
        Dim NG As AudioEngine.VSTFx = wChn.util_GetVSTByName(KeyName)
        If Not NG Is Nothing Then
            Dim Fine As Boolean = False
            For Each Ctrl As Control In GroupBox1.Controls
                If TypeOf Ctrl Is RadioButton Then
                    Dim aFN As String = aFileName
                    aFN = aFN + ("\g.f. Noise Gate\" + Ctrl.Tag)
                    If Ctrl.Tag <> "" AndAlso Not CStr(Ctrl.Tag).Contains(":") Then
                        If NG.ComparePrograms(aFN, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                            CType(Ctrl, RadioButton).Checked = True
                            Fine = True
                            Exit For
                        End If
                    End If
                End If
            Next
            If Not Fine Then NoiseGateButton5.Checked = True
        Else
            NoiseGateButton1.Checked = True
        End If

    End Sub


    ''' <summary>
    ''' Preset files 1..3 map to buttons 0..2, the same mapping GfEffectPanel1_ButtonClicked loads
    ''' from. A present effect matching none of them selects button 3, and a missing effect selects
    ''' -1.
    ''' </summary>
    Private Sub EAM_UpdateQuickEffects_Panel(wChn As AudioChannel)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim aFileName As String = GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH
        aFileName = GlobalDefinitions.Util.GetAbsolutePath(aFileName, False)
        ' Every child of PanelEamEffects must be a GFEffectPanel, or this cast throws. Each
        ' panel's Tag names its plugin as "gf:" + Tag.
        For Each xPanel As GFEffectPanel In PanelEamEffects.Controls
            Dim KeyName As String = "gf:" + xPanel.Tag
            Dim Vext = wChn.util_GetVSTByName(KeyName)
            If Not Vext Is Nothing Then
                Dim Fine As Boolean = False
                For i = 1 To 3
                    Dim aFN As String = aFileName
                    aFN = aFN + ("\g.f. " + xPanel.Tag + "\" + CStr(i) + ".preset")
                    If Vext.ComparePrograms(aFN, 0.1) = VSTFx.ComparePrograms_Result.Equal Then
                        xPanel.SelectedButtonIndex = i - 1
                        Fine = True
                        Exit For
                    End If
                Next
                If Not Fine Then xPanel.SelectedButtonIndex = 3
            Else
                xPanel.SelectedButtonIndex = -1
            End If
        Next

    End Sub
    'fx active
    Private Class FxMenuItemInfo
        ''' <summary>
        ''' This holds per-item state for the active-effects menu. Rect is the hit area of the "X"
        ''' drawn on the item. MouseOver decides whether a click removes the effect or opens its
        ''' GUI.
        ''' </summary>
        Sub New(HC As Integer)
            Me.HashTag = HC
        End Sub
        Public HashTag As Integer
        Public fxID As Long
        Public MouseOver As Boolean
        Public Rect As Rectangle
    End Class

    ''' <summary>
    ''' The menu is rebuilt on each click. A channel with no effects shows no menu.
    ''' </summary>
    Private Sub fxViewActive_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim WC = CType(wChn, AudioChannel)
            If WC.AudioEngineChannel.FXList.Count = 0 Then Exit Sub
            fxContextMenu.Items.Clear()
            For Each fx In WC.AudioEngineChannel.FXList
                Dim M As ToolStripMenuItem = fxContextMenu.Items.Add(fx.DisplayName)
                AddHandler M.MouseMove, AddressOf FxViewMenuToolStripMenuItem_MouseMove
                AddHandler M.Click, AddressOf FxViewMenuToolStripMenuItem_Click
                AddHandler M.Paint, AddressOf FxViewMenuToolStripMenuItem_Paint
                Dim FxInfo As New FxMenuItemInfo(M.GetHashCode)
                FxInfo.fxID = fx.ObjectID
                M.Tag = FxInfo
            Next
            ' The menu opens just below the link.
            fxContextMenu.Show(fxViewActive, New Point(4, fxViewActive.Height + 2))
        End If
    End Sub

    Private Sub FxViewMenuToolStripMenuItem_Click(sender As Object, e As EventArgs)
        Dim MI As ToolStripMenuItem = sender
        Dim Info As FxMenuItemInfo = MI.Tag
        Dim C As AudioChannel = CType(ProjectOBJ.Channel(SelectedChannelID), AudioChannel)
        If C Is Nothing Then Exit Sub
        If Info.MouseOver Then
            'remove
            C.RemoveInsert(Info.fxID)
        Else
            C.ShowInsertGUI(Info.fxID)
            'show GUI
        End If


    End Sub

    Private Sub FxViewMenuToolStripMenuItem_MouseMove(sender As Object, e As MouseEventArgs)
        Dim MI As ToolStripMenuItem = sender
        Dim Info As FxMenuItemInfo = MI.Tag
        ' Rect stays empty until the item's first paint, so no hover is detected before then.
        If Not Info.Rect.IsEmpty Then
            If Info.Rect.Contains(e.X, e.Y) Then
                If Not Info.MouseOver Then
                    ' Only one item may be marked as hovered, so all the others are cleared first.
                    For Each i As ToolStripMenuItem In fxContextMenu.Items
                        CType(i.Tag, FxMenuItemInfo).MouseOver = False
                    Next
                    Info.MouseOver = True
                    ' The menu is repainted only when the hover state changes, not on every mouse
                    ' move.
                    fxContextMenu.Invalidate()
                End If
            Else
                If Info.MouseOver Then
                    Info.MouseOver = False
                    'invalid rect
                    fxContextMenu.Invalidate()
                End If
            End If
        End If
    End Sub

    Private Sub FxViewMenuToolStripMenuItem_Paint(sender As Object, e As PaintEventArgs)
        Dim F = CType(fxContextMenu, ToolStripDropDown).Font
        Dim MI As ToolStripMenuItem = sender
        Dim Info As FxMenuItemInfo = MI.Tag
        Dim G = e.Graphics
        Dim txt As String = "X"
        Dim SF As SizeF = G.MeasureString(txt, F)
        ' The "X" sits 4 px from the right edge and is centred vertically, plus 1. For example,
        ' width 150 and text width 10 give x = 136. Height 22 and text height 14 give y = 5.
        Dim xx As Integer = (MI.ContentRectangle.Width - SF.Width - 4)
        Dim yy As Integer = (MI.ContentRectangle.Height / 2) - (SF.Height / 2) + 1
        If Info.MouseOver Then
            F = New Font(F, FontStyle.Underline)
        End If
        G.DrawString(txt, F, Brushes.Blue, xx, yy)
        ' The hit area is recorded on the first paint only, and later paints keep it.
        If Info.Rect.IsEmpty Then
            With Info.Rect
                .Height = SF.Height
                .Width = SF.Width
                .X = xx
                .Y = yy
            End With
        End If
        G = Nothing
    End Sub

    'buttons
    Private Sub TimerRecReadyActive_Tick(sender As Object, e As EventArgs)
        ' While the button is enabled and has a non-empty Tag, each tick alternates between
        ' Transparent and LightPink. Otherwise the colour is reset.
        If btnRecReady.Enabled = True AndAlso btnRecReady.Tag <> "" Then
            If btnRecReady.Tag <> "" Then
                If Not btnRecReady.BackColor = Color.Transparent Then
                    btnRecReady.BackColor = Color.Transparent
                Else
                    btnRecReady.BackColor = Color.LightPink
                End If
            End If
        Else
            If Not btnRecReady.BackColor = Color.Transparent Then
                btnRecReady.BackColor = Color.Transparent
            End If
        End If
    End Sub

    Private Sub btnRecReady_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        If TypeOf wChn Is AudioChannel Then
            Dim cAudioChannel As AudioChannel
            cAudioChannel = TryCast(wChn, AudioChannel)
            ' Record is toggled only for non-music channels. Music channels ignore the button.
            If Not cAudioChannel.IsMusicChannel Then cAudioChannel.Record = Not cAudioChannel.Record
        End If
    End Sub
    'general
    Private Sub SelectEQSetting(ChannelID As Long, RadioButtonName As String) Implements iMainFormKC.SelectEQSetting
        ' When no name matches, Ctrl ends as Nothing, so RadioButtonName must name an existing
        ' button. The match ignores case.
        Dim Ctrl As RadioButton = Nothing
        For Each O In PanelEQButtons.Controls
            If TypeOf O Is RadioButton Then
                Ctrl = CType(O, RadioButton)
                If StrComp(Ctrl.Name, RadioButtonName, CompareMethod.Text) = 0 Then Exit For
            End If
            Ctrl = Nothing
        Next
        ' For the selected channel only the button is checked. Another channel gets the preset
        ' loaded directly, leaving the panel alone.
        If ChannelID = SelectedChannelID Then
            Ctrl.Checked = True
        Else
            LoadEQSetting(ProjectOBJ.AudioChannel(ChannelID), Ctrl.Tag)
        End If
    End Sub

    ''' <summary>
    ''' An empty Preset removes the EQ. ":custom:" loads with ForceDefault. Any other value is a
    ''' file name under the "g.f. Graphic EQ" folder.
    ''' </summary>
    Private Sub LoadEQSetting(wChn As AudioChannel, Preset As String)
        If TypeOf wChn Is AudioChannel Then
            Dim ChID = wChn.ID
            'save undo
            Dim U As New UndoClass("Change EQ settings", ChID, UndoState.UndoStateTypeENUM.FXList, UndoClass.InternalType.Normal)
            Dim S As New UndoState.FxListPlusVSTData
            S.ChannelID = ChID
            S.UndoFolder = ProjectOBJ.Paths.UndoPath
            S.UndoType = UndoState.UndoStateTypeENUM.FXList
            S.SaveState(ProjectOBJ, ChID)
            U.States.Add(S)
            ProjectOBJ.Undo.AddUndo(U)
            If Preset = "" Then
                'reset EFFECT IF ANY
                wChn.Util_RemoveVSTofType("gf:Graphic EQ")
                'end reset
            Else
                Dim ForceDefault As Boolean = False
                If Preset = ":custom:" Then
                    ForceDefault = True
                End If
                'qui devo caricare il preset eam
                Dim aFileName As String = GlobalDefinitions.GlobalSettings.EAM_QuickEffectPresetsPATH
                aFileName = GlobalDefinitions.Util.GetAbsolutePath(aFileName, False)
                aFileName += "\g.f. Graphic EQ\" & Preset
                If EffectTemplateClass.EAM_LoadSingleEffect(ProjectOBJ, ChID, "gf\Graphic EQ", aFileName, ForceDefault, Me, AudioEngine.VSTFx.VST_FX_Type.GFPlugin) = False Then
                    MsgBox("Error loading effect", MsgBoxStyle.OkOnly, "Easy audio mixer")
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged is raised for the button being cleared as well as for the one being checked.
    ''' Each call saves an undo entry and loads that button's preset.
    ''' </summary>
    Private Sub EQButton_CheckedChanged(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        LoadEQSetting(wChn, CType(sender, RadioButton).Tag)
        RaiseEvent PostEQClicked(SelectedChannelID, CType(sender, RadioButton).Text)
    End Sub
    Public Event PostEQClicked As iMainFormKC.PostEQClickedEventHandler Implements iMainFormKC.PostEQClicked
    '--noise gates
    Private Sub SelectNoiseGateSetting(ChannelID As Long, RadioButtonName As String) Implements iMainFormKC.SelectNoiseGateSetting
        Dim Ctrl As RadioButton = Nothing
        For Each O In GroupBox1.Controls
            If TypeOf O Is RadioButton Then
                Ctrl = CType(O, RadioButton)
                If StrComp(Ctrl.Name, RadioButtonName, CompareMethod.Text) = 0 Then Exit For
            End If
            Ctrl = Nothing
        Next
        If ChannelID = SelectedChannelID Then
            Ctrl.Checked = True
        Else
            LoadNoiseGatePreset(ProjectOBJ.AudioChannel(ChannelID), Ctrl.Tag)
        End If
    End Sub

    ''' <summary>
    ''' This returns the Text of the checked button, not its Tag, or Nothing when none is checked.
    ''' </summary>
    Private Function GetNoiseGateSelectedSetting() As String Implements iMainFormKC.GetNoiseGateSelectedSetting
        Dim Ctrl As RadioButton
        For Each O In GroupBox1.Controls
            If TypeOf O Is RadioButton Then
                Ctrl = CType(O, RadioButton)
                If Ctrl.Checked Then
                    Return Ctrl.Text
                End If
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' This returns the Text of the checked button, not its Tag, or Nothing when none is checked.
    ''' </summary>
    Private Function GetEQSelectedSetting() As String Implements iMainFormKC.GetEQSelectedSetting
        Dim Ctrl As RadioButton
        For Each O In PanelEQButtons.Controls
            If TypeOf O Is RadioButton Then
                Ctrl = CType(O, RadioButton)
                If Ctrl.Checked Then
                    Return Ctrl.Text
                End If
            End If
        Next
        Return Nothing
    End Function

    Public Event NoiseGateClicked As iMainFormKC.NoiseGateClickedEventHandler Implements iMainFormKC.NoiseGateClicked
    ''' <summary>
    ''' This handles Click, not CheckedChanged. Setting Checked in code, as EAM_NoiseGate_Setting
    ''' does, does not raise Click, so showing the current state never reloads a preset.
    ''' </summary>
    Private Sub NoiseGateButton_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        Dim NewPreset As String = CType(sender, RadioButton).Tag
        LoadNoiseGatePreset(wChn, NewPreset)
        RaiseEvent NoiseGateClicked(SelectedChannelID, CType(sender, RadioButton).Text)
    End Sub

End Class
