Imports System.Reflection
Imports AudioEngine

''' <summary>The effects' editor windows, opened as the program opens them and used with the mouse.</summary>
<Collection("AudioEngine")>
Public Class EditorTests

    Private Shared Sub Mouse(ByVal Target As Control, ByVal Handler As String, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
        Dim M As MethodInfo = GetType(Control).GetMethod(Handler, BindingFlags.Instance Or BindingFlags.NonPublic)
        M.Invoke(Target, {New MouseEventArgs(Button, If(Button = MouseButtons.None, 0, 1), X, Y, 0)})
        Application.DoEvents()
    End Sub

    ''' <summary>Drags each knob or fader of the editor upwards until one moves one of the effect's parameters.</summary>
    Private Shared Function DragAControl(ByVal Editor As frmVSTHolder, ByVal Fx As VSTFx) As Boolean
        Dim Container As BriteRel.GFControlContainer = Editor.Controls.Find("CtrlContainer1", False)(0).Controls.OfType(Of BriteRel.GFControlContainer).First
        For Each Ctrl In Container.ChildControls.ToList
            If Not (TypeOf Ctrl Is BriteRel.GFPotParameter OrElse TypeOf Ctrl Is BriteRel.GFCommonFader) Then Continue For
            Dim Before As Single() = Enumerable.Range(0, Fx.Program_TotalParams).Select(Function(i) Fx.Program_GetParamValue(i)).ToArray
            Dim X As Integer = Ctrl.Rect.Left + Ctrl.Rect.Width \ 2, Y As Integer = Ctrl.Rect.Top + Ctrl.Rect.Height \ 2
            Mouse(Container, "OnMouseMove", MouseButtons.None, X, Y)
            Mouse(Container, "OnMouseDown", MouseButtons.Left, X, Y)
            For d As Integer = 5 To 40 Step 5
                Mouse(Container, "OnMouseMove", MouseButtons.Left, X, Y - d)
            Next
            Mouse(Container, "OnMouseUp", MouseButtons.Left, X, Y - 40)
            For i As Integer = 0 To Before.Length - 1
                If Fx.Program_GetParamValue(i) <> Before(i) Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub EveryEffectEditorOpensAndMovesAParameter()
        ' AutoDuck Input's editor sets its one parameter through an input box instead.
        For Each Name In {"Compressor", "Reverb", "Parametric EQ", "Graphic EQ", "Delay", "Saturation FX", "Chorus", "Noise Gate", "Flanger", "AmpSim FX", "Stereo Imager", "AutoDuck", "Voice Removal", "BandTest"}
            Dim Fx As VSTFx = EffectTests.MakeFx(Name)
            Fx.ShowEditor(Nothing, Nothing)
            Dim Editor As frmVSTHolder = DirectCast(Fx.EditorForm, frmVSTHolder)
            Application.DoEvents()
            Assert.True(Editor.Visible, Name)
            Assert.Same(Fx, Editor.VST)
            Assert.True(DragAControl(Editor, Fx), Name & ": no parameter moved")
            ' The bypass button switches the effect.
            DirectCast(Editor.Controls.Find("ToolStrip1", False)(0), ToolStrip).Items("btnBypass").PerformClick()
            Assert.True(Fx.Bypass, Name)
            Editor.Close()
            Fx.Free(False)
        Next
    End Sub
End Class

''' <summary>An external plug-in (the stand-in gain under VSTPlugins), hosted as the program hosts one from its file.</summary>
<Collection("AudioEngine")>
Public Class PlugInTests
    <Fact>
    Public Sub PlugInLoadsProcessesAndKeepsItsPreset()
        Dim DllPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(VSTFx).Assembly.Location), "VSTPlugins", "StandInGain.dll")
        Dim Fx As New VSTFx(44100, New MidiClock(New Object))
        Assert.True(Fx.LoadVST(DllPath, 1))
        Assert.Equal("Stand-in Gain", Fx.Info.effectName)
        Fx.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
        Fx.InputObj = New EffectTests.BlockSource
        ' The gain is 2 x the parameter: 0.25 halves the signal.
        Fx.Program_SetParameter(0, 0.25)
        Assert.Equal(0.4, EffectTests.Run(Fx, 512, Function(c, i) 0.8F)(1)(100), 5)

        Dim Preset As String = EngineTests.TempPath(".preset")
        Assert.True(Fx.Program_SaveToFile(Preset))
        Fx.Program_SetParameter(0, 1)
        Assert.True(Fx.Program_LoadFromFile(Preset))
        Assert.Equal(0.25F, Fx.Program_GetParamValue(0))
        IO.File.Delete(Preset)

        ' Bypassed, the signal passes as it is.
        Fx.Bypass = True
        Assert.Equal(0.8, EffectTests.Run(Fx, 512, Function(c, i) 0.8F)(0)(7), 5)
        Fx.Bypass = False

        ' Without an editor of its own, the window lists the parameter with a slider.
        Fx.ShowEditor(Nothing, Nothing)
        Dim Bar As TrackBar = Fx.EditorForm.Controls.Find("CtrlContainer1", False)(0).Controls.OfType(Of TrackBar).Single
        Bar.Value = 1000
        GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Bar, {EventArgs.Empty})
        Assert.Equal(1.0F, Fx.Program_GetParamValue(0))
        Assert.Contains("6.0 dB", Fx.EditorForm.Controls.Find("CtrlContainer1", False)(0).Controls.OfType(Of Label).Select(Function(L) L.Text))
        Fx.Free(False)
    End Sub
End Class
