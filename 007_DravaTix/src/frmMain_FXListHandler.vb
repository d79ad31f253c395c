' Forwards bypass changes from each effect in a wave event's FX list through one VstBypassChanged
' event, so a listener subscribes once. Both constructors hook the effects right away. A null
' event, or a clip ID that finds no event, leaves nothing hooked.
Partial Public Class frmMain
    Private Class FXList_HandlerClass

        Public Event VstBypassChanged(ByVal Sender As AudioEngine.VSTFx)

        Public Sub New(ByVal Project As Project.ProjectClass, ByVal ClipID As Long)

            Dim wEvent As AudioEngine.WaveEventClass = Project.Util.FindEvent(ClipID, 0L, True)

            If wEvent IsNot Nothing Then
                AddHandlers(wEvent)
            End If

        End Sub

        Public Sub New(ByVal wEvent As AudioEngine.WaveEventClass)

            If wEvent IsNot Nothing Then
                AddHandlers(wEvent)
            End If

        End Sub

        Public Sub AddHandlers(wEvent As AudioEngine.WaveEventClass)
            If wEvent IsNot Nothing Then
                ' Only effects in the list at call time are hooked. Calling this again for the
                ' same event hooks them twice, so each change is then raised twice.
                For i = 0 To wEvent.FXSettings.FXCount - 1
                    AddHandler wEvent.FXSettings.FXList(i).BypassChanged, AddressOf BypassChanged
                Next
            End If
        End Sub

        Private Sub BypassChanged(ByVal Sender As AudioEngine.VSTFx)
            RaiseEvent VstBypassChanged(Sender)
        End Sub


    End Class
End Class
