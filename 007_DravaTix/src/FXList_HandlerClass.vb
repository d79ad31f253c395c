Option Explicit Off
Option Strict Off

Imports AudioEngine
Imports GlobalDefinitions
Imports Project

Partial Public Class frmMain
    '-- Keep track of the update handlers for the FxCheckedListBox
    Private Class FXList_HandlerClass

        ''' <summary>
        ''' A clip ID with no matching event leaves nothing hooked.
        ''' </summary>
        Public Sub New(ByVal Project As Project.ProjectClass, ByVal ClipID As Long)
            Dim tempEvent As WaveEventClass = Project.Util.FindEvent(ClipID)
            If tempEvent Is Nothing = False Then AddHandlers(tempEvent)
        End Sub

        Public Sub New(ByVal wEvent As WaveEventClass)
            If wEvent Is Nothing = False Then AddHandlers(wEvent)
        End Sub

        Public Sub AddHandlers(ByVal wEvent As WaveEventClass)
            '-- Add handlers for the fx list
            If wEvent Is Nothing = False Then
                ' Only plug-ins present now are hooked; each repeated call adds another handler
                ' per plug-in.
                For vstIdx As Integer = 0 To wEvent.FXSettings.FXCount - 1
                    AddHandler wEvent.FXSettings.FXList(vstIdx).BypassChanged, _
                               AddressOf BypassChanged
                Next vstIdx
            End If
        End Sub

        ''' <summary>
        ''' Relays any hooked plug-in's bypass change, so listeners subscribe once.
        ''' </summary>
        Private Sub BypassChanged(ByVal Sender As VSTFx)
            RaiseEvent VstBypassChanged(Sender)
        End Sub

        '-- Define a custom VstBypassChanged event
        Public Event VstBypassChanged(ByVal sender As VSTFx)

    End Class


End Class 'frmMain
