''' <summary>
''' The window of an effect: a tool strip (bypass, save preset, save preset as) over CtrlContainer1,
''' where the effect's own editor lives. The built-in effects' editors derive from it; a plug-in
''' without an editor gets a list of its parameters from CreateGUI.
''' </summary>
Public Class frmVSTHolder
    Public VST As VSTFx
    ''' <summary>
    ''' Empty until a save succeeds; after that, Save writes there without asking.
    ''' </summary>
    Private PresetFile As String = ""
    ''' <summary>
    ''' ParamBars and ParamValues are parallel: index i in each belongs to parameter i.
    ''' </summary>
    Private ParamBars As New List(Of TrackBar)
    Private ParamValues As New List(Of Label)

    ''' <summary>Sizes the client area for CtrlContainer1's 96-DPI size at the screen's DPI.</summary>
    Public Sub ScaleToDPI()
        ' Scales the designer size of the container; the tool strip's height is added on top.
        Dim W As Integer = BriteRel.DPI.ScaleX(CtrlContainer1.Width)
        Dim H As Integer = BriteRel.DPI.ScaleY(CtrlContainer1.Height)
        Me.ClientSize = New Size(W, H + ToolStrip1.Height)
    End Sub

    ''' <summary>One row per parameter: name, a slider over 0..1, and the plug-in's display of the value.</summary>
    Public Sub CreateGUI(ByVal Fx As VSTFx)
        VST = Fx
        Const RowHeight As Integer = 30
        ' Clearing first lets a second call rebuild the rows instead of adding more.
        CtrlContainer1.Controls.Clear()
        ParamBars.Clear()
        ParamValues.Clear()
        ' More than 16 parameters scroll, because the window height stops at 16 rows.
        CtrlContainer1.AutoScroll = Fx.Program_TotalParams > 16
        For i As Integer = 0 To Fx.Program_TotalParams - 1
            Dim Top As Integer = 4 + i * RowHeight
            Dim Name As New Label With {.Text = Fx.Program_GetParamName(i), .Left = 4, .Top = Top + 4, .Width = 110, .AutoEllipsis = True}
            ' A range of 0..1000 maps to parameter values of 0..1 in steps of 0.001. Tag holds the
            ' index for the shared Scroll handler.
            Dim Bar As New TrackBar With {.AutoSize = False, .Minimum = 0, .Maximum = 1000, .TickStyle = TickStyle.None, .Left = 118, .Top = Top, .Width = 170, .Height = RowHeight - 2, .Tag = i}
            ' Clamped first: 0.25 gives 250, and values outside 0..1 give 0 or 1000.
            Bar.Value = CInt(Math.Max(0, Math.Min(1, Fx.Program_GetParamValue(i))) * 1000)
            Dim Value As New Label With {.Left = 292, .Top = Top + 4, .Width = 110, .AutoEllipsis = True}
            AddHandler Bar.Scroll, AddressOf ParamBar_Scroll
            CtrlContainer1.Controls.AddRange({Name, Bar, Value})
            ParamBars.Add(Bar)
            ParamValues.Add(Value)
            ShowParamValue(i)
        Next
        ' At least one row, so a plug-in without parameters still gets a window with a height.
        ' Example: 40 parameters give 16 rows, or 8+16*30 = 488 pixels before scaling.
        Dim Rows As Integer = Math.Max(1, Math.Min(Fx.Program_TotalParams, 16))
        ' A width of 410 covers the last label, which ends at 292+110 = 402. The scroll bar width
        ' is added only when rows scroll.
        Me.ClientSize = New Size(BriteRel.DPI.ScaleX(410) + If(CtrlContainer1.AutoScroll, SystemInformation.VerticalScrollBarWidth, 0), ToolStrip1.Height + BriteRel.DPI.ScaleY(8 + Rows * RowHeight))
    End Sub

    Private Sub ParamBar_Scroll(ByVal sender As Object, ByVal e As EventArgs)
        Dim Bar As TrackBar = DirectCast(sender, TrackBar)
        Dim Index As Integer = CInt(Bar.Tag)
        ' The / operator divides as floating point, so a slider at 375 sends 0.375.
        VST.Program_SetParameter(Index, Bar.Value / 1000)
        ShowParamValue(Index)
    End Sub

    Private Sub ShowParamValue(ByVal Index As Integer)
        ' Trim removes the space left when the label or the display is empty.
        ParamValues(Index).Text = (VST.Program_GetParamDisplay(Index) & " " & VST.Program_GetParamLabel(Index)).Trim
    End Sub

    Private Sub btnBypass_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles btnBypass.CheckedChanged
        ' Bypass is assigned only when it differs, so a Checked change that already matches the
        ' effect writes nothing.
        If VST IsNot Nothing AndAlso VST.Bypass <> btnBypass.Checked Then VST.Bypass = btnBypass.Checked
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        ' The first Save acts as Save As.
        If PresetFile = "" Then
            btnSaveAs_Click(sender, e)
        Else
            SavePreset(PresetFile)
        End If
    End Sub

    Private Sub btnSaveAs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveAs.Click
        Using Dlg As New SaveFileDialog
            Dlg.Title = "Save preset"
            Dlg.Filter = "Preset (*.preset)|*.preset|All files (*.*)|*.*"
            If VST.PresetsPath <> "" Then Dlg.InitialDirectory = VST.PresetsPath
            If Dlg.ShowDialog(Me) = DialogResult.OK Then SavePreset(Dlg.FileName)
        End Using
    End Sub

    Private Sub SavePreset(ByVal FilePath As String)
        ' PresetFile changes only on success, so a failed save keeps the earlier target.
        If VST.Program_SaveToFile(FilePath) Then
            PresetFile = FilePath
        Else
            MsgBox("Error saving preset" & vbCrLf & FilePath, MsgBoxStyle.Critical, Me.Text)
        End If
    End Sub
End Class
