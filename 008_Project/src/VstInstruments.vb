' Keeps the project's list of loaded VST instruments, each one a VstInstrument wrapping an
' AudioEngine VSTFx object. LoadVSTi creates and loads a plugin and stalls the project engine.
' While stalled, it adds the plugin both to VSTInstrumentList and to the audio engine's
' VSTInstruments list, then resumes the engine and raises VSTi_List_Changed. Instruments are
' looked up by the VSTFx object ID, and the MIDI channels routed into them are matched by object
' ID too.
Imports AudioEngine
Imports AudioEngine.VSTFx
Imports VB = Microsoft.VisualBasic
Imports GlobalDefinitions.Vsts
Imports GlobalDefinitions.Vsts.Constants
Imports VSTManager

Public Class VstInstruments
    Public wProject As ProjectClass

    Public Sub New()
    End Sub

    Public Sub New(ByVal wProject As ProjectClass)
        Me.wProject = wProject
    End Sub

    Public Class VstInstrument
        Public OriginalName As String
        Public DisplayName As String
        Public VSTPath As String
        Public VSTFx As VSTFx


        ''' <summary>
        ''' Bypass, ID and Outputs read straight through to VSTFx, so VSTFx must be set first.
        ''' </summary>
        Public Property Bypass() As Boolean
            Get
                Return VSTFx.Bypass
            End Get
            Set(value As Boolean)
                VSTFx.Bypass = value
            End Set
        End Property

        Public ReadOnly Property ID() As Long
            Get
                Return VSTFx.ObjectID
            End Get
        End Property

        Public ReadOnly Property Outputs() As Integer
            Get
                Return VSTFx.Info.numOutputs
            End Get
        End Property

        ''' <summary>
        ''' Maps each engine MIDI input of the plugin to the project MidiChannel whose engine
        ''' channel has the same object ID. Results follow input order, and inputs with no match are
        ''' left out.
        ''' </summary>
        Public Function Get_Midi_Channels(ByVal wProject As ProjectClass) As List(Of MidiChannel)
            Dim tmp As New List(Of MidiChannel)
            For Each wChn As AudioEngine.MidiChannel In VSTFx.MidiInputs
                Dim eID As Long = wChn.ObjectID
                For Each B As MidiChannel In wProject.MidiChannels
                    If B.AudioEngineChannel.ObjectID = eID Then
                        tmp.Add(B)
                        Exit For
                    End If
                Next
            Next
            Return tmp
        End Function

    End Class

    Public VSTInstrumentList As New List(Of VstInstrument)

    Public Event VSTi_List_Changed()

    ''' <summary>
    ''' Linear search that returns the first match, or Nothing if none matches.
    ''' </summary>
    Public Function GetVSTInstrument(ByVal ID As Long) As VstInstrument
        For Each A As VstInstrument In VSTInstrumentList
            If A.ID = ID Then Return A
        Next

        Return Nothing
    End Function


    Public Sub LoadVSTi(ByVal VstPath As String)
        If VstPath = "" Then
            MsgBox("Invalid VST Path", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Exit Sub
        End If

        If StrComp("EasyAudioMixer", "KBPiano", CompareMethod.Text) = 0 Then
            Throw New Exception("GF Synths not activated on KB Piano")
        End If

        With wProject.AudioEngineOBJ
            Dim Vst As VSTFx = Nothing

            ' LCase makes the check case-insensitive. For the gf\gmsynth path no VSTFx is created,
            ' so nothing below runs.
            Select Case LCase(VstPath)
                Case "gf\gmsynth"
                Case Else
                    Vst = New VSTFx(AE.SampleRate, .MidiClock)
            End Select


            ' If the plugin fails to load, the engine is never stalled and nothing is added.
            If Vst IsNot Nothing AndAlso Vst.LoadVST(VstPath, 0) Then
                Dim tmp As Project.ProjectClass.StallEngineResult = Nothing
                ' The same tmp value is passed to ResumeEngine below, so all registration happens
                ' while the engine is stalled.
                wProject.StallEngine(tmp)

                Dim wInfo As VstInfo = Manager.GetVstInfo(VstPath)
                Vst.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                Vst.DisplayName = wInfo.DisplayName

                Manager.SetupVSTPresetsPath(Vst, wInfo)
                Vst.ShowEditor(GlobalDefinitions.RuntimeSettings.frmMainObj, GlobalDefinitions.RuntimeSettings.frmMainObj)

                AddHandler Vst.BypassChanged, AddressOf evVSTInstrument_BypassChanged

                Dim wVSTi As New VstInstrument
                wVSTi.VSTPath = VstPath
                wVSTi.DisplayName = wInfo.DisplayName
                wVSTi.OriginalName = wInfo.DisplayName
                wVSTi.VSTFx = Vst
                VSTInstrumentList.Add(wVSTi)

                .VSTInstruments.Add(Vst)
                wProject.ResumeEngine(tmp)

                RaiseEvent VSTi_List_Changed()
            End If
        End With
    End Sub


    Public Sub Util_RemoveMidiChannelFromVSTi(ByVal InstID As Long, ByVal ChannelID As Long)
        Dim wVSTInstrument As VstInstrument = GetVSTInstrument(InstID)
        If wVSTInstrument Is Nothing Then Exit Sub

        ' Removes only the first input with a matching ID and then exits at once, so removing
        ' inside the index loop never skips an element.
        For i As Integer = 0 To wVSTInstrument.VSTFx.MidiInputs.Count - 1
            Dim C As AudioEngine.MidiChannel = wVSTInstrument.VSTFx.MidiInputs(i)

            If C.ObjectID = ChannelID Then
                wVSTInstrument.VSTFx.MidiInputs.RemoveAt(i)
                Exit Sub
            End If
        Next
    End Sub

    Private Sub evVSTInstrument_BypassChanged(ByVal Sender As VSTFx)

    End Sub
End Class
