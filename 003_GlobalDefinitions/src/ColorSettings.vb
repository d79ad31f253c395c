' Supplies shared drawing colours for the track view: alternating fills for MIDI events, the
' background brush, a list of channel colours, pen colours for waveform controls, and a colour for
' each kind of automation line. Every member is Shared, so callers read the values directly
' without creating an instance. Automation types and MIDI controllers that have no case of their
' own fall back to a single default colour.
Imports System.Drawing

Public Class ColorSettings
    Public Shared ReadOnly Property MidiEventColor(ByVal ColorIndex As Integer) As Color
        Get
            ' Only whether ColorIndex is even or odd matters, so neighbouring events alternate
            ' between the two translucent blues; for example, index 5 gives 1 and picks
            ' LightSteelBlue. Under VB Mod a negative odd index gives -1, which matches neither
            ' case, so the property returns the default Color value.
            Select Case ColorIndex Mod 2
                Case 0
                    Return Color.FromArgb(200, Color.LightSkyBlue)
                Case 1
                    Return Color.FromArgb(200, Color.LightSteelBlue)
            End Select
        End Get
    End Property

    Public Shared TrackViewBrushBackground As New SolidBrush(Color.FromArgb(255, 180, 185, 195))

    Public Shared AudioChn_ColorList As Integer() = New Integer() {-14776607, _
                -12475022, _
                -15234422}

    ''' <summary>
    ''' wCtrl is typed Object, so the pen members are looked up at run time. Only colour code 100 is
    ''' handled, and any other code leaves the pens unchanged.
    ''' </summary>
    Public Shared Sub SetWaveformCtrl_Color(ByVal wCtrl As Object, ByVal ColorIndex As Integer)
        Select Case ColorIndex
            Case 100
                wCtrl.WaveFormPenLEFT.Color = Color.Salmon
                wCtrl.WaveFormPenRIGHT.Color = Color.Salmon
                ' The soft pens get Salmon passed through Util.ColorBrightness with 10, so they
                ' differ from the main pens only by that adjustment.
                wCtrl.WaveFormPenLEFTsoft.color = Util.ColorBrightness(Color.Salmon, 10)
                wCtrl.WaveFormPenRIGHTsoft.color = Util.ColorBrightness(Color.Salmon, 10)
        End Select
    End Sub

    Public Shared Function Get_Automation_Color(ByVal AutomationType As AudioEngine.AutomationClass.AutomationType_ENUM, _
                                    ByVal ControllerN As Integer) As Color
        Select Case (AutomationType)
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Volume
                Return Color.OrangeRed
            Case AudioEngine.AutomationClass.AutomationType_ENUM.VU_dB
                Return Color.Green
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Pan
                Return Color.Crimson
            Case AudioEngine.AutomationClass.AutomationType_ENUM.DelayFeedbackImport
                Return Color.MediumAquamarine
            Case AudioEngine.AutomationClass.AutomationType_ENUM.DelayTimeImport
                Return Color.SlateBlue
            Case AudioEngine.AutomationClass.AutomationType_ENUM.DelayWetDryImport
                Return Color.Teal
            ' For MIDI controllers, the controller number picks the colour. The volume and pan
            ' controllers reuse the Volume and Pan colours.
            Case AudioEngine.AutomationClass.AutomationType_ENUM.Midi_Controller
                Select Case (ControllerN)
                    Case AudioEngine.MidiEvent.Controllers.Volume_COARSE
                        Return Get_Automation_Color(AudioEngine.AutomationClass.AutomationType_ENUM.Volume, 0)
                    Case AudioEngine.MidiEvent.Controllers.Pan_position_COARSE
                        Return Get_Automation_Color(AudioEngine.AutomationClass.AutomationType_ENUM.Pan, 0)
                    Case AudioEngine.MidiEvent.Controllers.Expression_COARSE
                        Return Color.Violet
                End Select
        End Select
        ' Reached for any automation type without its own case, and for any MIDI controller other
        ' than volume, pan and expression.
        Return Color.DodgerBlue
    End Function
End Class
