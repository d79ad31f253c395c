' Rebuilds the effect chains on the audio clips of one audio channel. ResetAllClipsFX keeps the
' channel's event list locked for the whole pass. For each non-MIDI event that has effects, it
' snapshots the current chain, removes it, and loads new plugin instances from that snapshot in
' order. It adds these back to the chain and then sets ChangeFXPathOrderFLAG.
Imports System.Windows.Forms
Imports RulerControlOBJ = BriteRel.RulerControlClass
Imports GrapicsLayerOBJ = BriteRel.GraphicsLayersManagerClass.GraphicsLayerClass
Imports System.ComponentModel
Imports System.Windows.Forms.Form
Imports System.Drawing.Graphics
Imports BriteRel
Imports AudioEngine

Public Class EditExtraClass
    Inherits EditParentClass

    Public Sub New(ByVal wProject As ProjectClass)
        MyBase.New()
        Project = wProject
    End Sub

    ''' <summary>
    ''' A plugin whose LoadVstEX call returns False is dropped, so the rebuilt chain can be shorter
    ''' than the snapshot. The lock is released in Finally even if a load throws.
    ''' </summary>
    Public Sub ResetAllClipsFX(ByVal AudChn As AudioChannel)
        AudChn.AudioEngineEvents.LockEventList()
        Try
            For Each Ev As WaveEventClass In AudChn.AudioEngineEvents.EventsList
                If Ev.IsMIDI = False Then
                    If Ev.FXSettings.FXCount > 0 Then
                        With Ev.FXSettings
                            .DoFxSnapshot(0, False)  'Do a snapshot of the current FX
                            .RemoveAllFX(False, True)
                            For FxNum As Integer = 0 To .VSTDataSnapshot.Items.Count - 1
                                Dim VstData As AudioEngine.VSTDataSnapshot_Class.VSTData_Item_Class = .VSTDataSnapshot.ItemByIndex(FxNum)
                                Dim VstPath As String = VstData.VSTPath
                                Dim VSTobj As VSTFx = VSTManager.Manager.GetVSTObj(VstPath, AudioEngine.AE.SampleRate, Project.AudioEngineOBJ.MidiClock)
                                If VSTUtil.LoadVstEX(VSTobj, VstPath, Project.GetHashCode) = True Then
                                    VSTobj.workMode = VSTFx.workMode_Enum.WorkDirectlyWithBuffers
                                    VSTobj.Bypass = VstData.Bypass
                                    VSTobj.ObjectID = AE.IDCounter
                                    VSTobj.DisplayName = VstData.DisplayName
                                    ' Each new instance gets a fresh ID from AE.IDCounter and is
                                    ' initialised with the engine's buffer size and sample rate
                                    ' before its saved chunk is loaded into it.
                                    VSTobj.Init(0, AE.ASIO_BufferSize, AE.SampleRate, False)
                                    VSTobj.Program_LoadFromArray(VstData.ChunkData)
                                    .AddVST(VSTobj)
                                End If
                            Next
                            .ChangeFXPathOrderFLAG = True
                        End With
                    End If
                End If
            Next
        Finally
            AudChn.AudioEngineEvents.UnLockEventList()
        End Try
    End Sub

End Class
