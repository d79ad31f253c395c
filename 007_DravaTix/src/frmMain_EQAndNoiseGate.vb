' Ties the EQ and noise gate radio buttons to the selected channel's presets and exposes them
' through iMainFormKC. A button loads the preset held in its Tag, then raises an event with the
' channel ID and the button's Text. Outside callers pick a noise gate button by Name. For the
' selected channel the button itself is clicked; for any other channel the preset is loaded
' directly. The getters report the checked button's Text.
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
    'FX
    Public Event FXTemplateListChanged As iMainFormKC.FXTemplateListChangedEventHandler Implements iMainFormKC.FXTemplateListChanged


    'quick effects


    'fx active
    Private Class FxMenuItemInfo
        ''' <summary>
        ''' Only HashTag is set here; fxID, MouseOver and Rect keep their defaults (0, False, an
        ''' empty Rectangle) until assigned.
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
    ''' Joined to the buttons' Click, as NoiseGateButton_Click: setting Checked in code, as
    ''' EAM_EQ_Setting does, loads no preset. Each click saves an undo entry and loads that button's
    ''' preset.
    ''' </summary>
    Private Sub EQButton_CheckedChanged(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        ' The preset key comes from the button's Tag, while the event carries its Text, so
        ' listeners get the label rather than the key.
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
            ' Reset for every non-matching control, so Ctrl ends up Nothing when no radio button's
            ' Name matches; the comparison ignores case.
            Ctrl = Nothing
        Next
        ' For the selected channel, PerformClick raises the button's Click, so the shown selection
        ' follows. For another channel, the preset goes straight to that channel with no UI change
        ' and no NoiseGateClicked.
        If ChannelID = SelectedChannelID Then
            Ctrl.PerformClick()
        Else
            LoadNoiseGatePreset(ProjectOBJ.AudioChannel(ChannelID), Ctrl.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Returns the checked button's Text, not its Name, or Nothing when no radio button in
    ''' GroupBox1 is checked.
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
    ''' Same scan as the noise gate getter, over PanelEQButtons.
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
    Private Sub NoiseGateButton_Click(sender As Object, e As EventArgs)
        If ProjectOBJ Is Nothing Then Exit Sub
        Dim wChn = ProjectOBJ.Channel(SelectedChannelID)
        ' Tag holds the preset key that is loaded; Text is what NoiseGateClicked reports.
        Dim NewPreset As String = CType(sender, RadioButton).Tag
        LoadNoiseGatePreset(wChn, NewPreset)
        RaiseEvent NoiseGateClicked(SelectedChannelID, CType(sender, RadioButton).Text)
    End Sub

End Class
