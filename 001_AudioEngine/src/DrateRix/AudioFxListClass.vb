' Creates internal effect objects from their display names: FxList supplies the names to offer,
' and GetNewFxObj builds the matching effect with the given sample rate and MIDI clock. Option
' Compare Text makes the Select Case matching case-insensitive, so "reverb" also yields an
' FxReverb.
Option Compare Text
Namespace DrateRix
Public Class AudioFxListClass
    ''' <summary>
    ''' Every name here has a Case in GetNewFxObj; "BandTest" and "Voice Removal" can also be built
    ''' by name but are not listed.
    ''' </summary>
    Public Shared FxList() As String = New String() _
    {"Compressor", "Reverb", "Parametric EQ", "Graphic EQ", "Delay", "Saturation FX", "Chorus", "Noise Gate", "Flanger", "AmpSim FX", "Stereo Imager", "AutoDuck Input", "AutoDuck"}
    Public Shared Function GetNewFxObj(ByVal fxName As String, ByVal SampleRate As Integer, ByVal MidiClock As MidiClock) As VSTfx
        Select Case fxName
            Case "AutoDuck Input" : Return New FxAutoDuckInput(SampleRate, MidiClock)
            Case "AutoDuck" : Return New FxAutoDuck(SampleRate, MidiClock)
            Case "BandTest" : Return New FxBandTest(SampleRate, MidiClock)
            Case "Chorus" : Return New FxChorus(SampleRate, MidiClock)
            Case "Flanger" : Return New FxFlanger(SampleRate, MidiClock)
            Case "Compressor" : Return New FxCompressor(SampleRate, MidiClock)
            Case "Reverb" : Return New FxReverb(SampleRate, MidiClock)
            Case "Parametric EQ" : Return New FxParamEq(SampleRate, MidiClock)
            Case "Graphic EQ" : Return New FxGraphicEq(SampleRate, MidiClock)
            Case "Delay" : Return New FxDelay(SampleRate, MidiClock)
            Case "Voice Removal" : Return New FxVoiceRemoval(SampleRate, MidiClock)
            Case "Saturation FX" : Return New FxSaturation(SampleRate, MidiClock)
            Case "Noise Gate" : Return New FxNoiseGate(SampleRate, MidiClock)
            Case "AmpSim FX" : Return New FxAmpSim(SampleRate, MidiClock)
            Case "Stereo Imager" : Return New FxStereoImg(SampleRate, MidiClock)
        End Select
        ' A name without a matching Case yields Nothing, so callers must check the result.
        Return Nothing
    End Function
End Class
End Namespace
