' Lookup helpers over the shared ASIOInputs and ASIOOutputs lists, plus a holder for a channel's
' enabled flag and ID.
Imports AudioEngine.AE

Public Class AE_Util
    ''' <summary>
    ''' An empty list yields 0.
    ''' </summary>
    Public Shared Function GetFirstOutputDevice_ID() As Long
        If ASIOOutputs.Count > 0 Then
            Return ASIOOutputs(0).ID
        End If
        Return 0
    End Function
    Public Shared Function GetFirstInputDevice_ID() As Long
        If ASIOInputs.Count > 0 Then
            Return ASIOInputs(0).ID
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Inputs are searched before outputs, so an ID present in both returns the input; no match
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function GetDeviceFromID(ByVal ID As Long) As DeviceID
        For Each dev In ASIOInputs
            If dev.ID = ID Then
                Return dev
            End If
        Next
        For Each dev In ASIOOutputs
            If dev.ID = ID Then
                Return dev
            End If
        Next
        Return Nothing
    End Function

    Public Class ChannelStatusSnapshot
        Public Enabled As Boolean
        Public ChannelID As Long

        ''' <summary>
        ''' Leaves Enabled False and ChannelID 0.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(ByVal Enabled As Boolean, ByVal ChannelID As Long)
            Me.Enabled = Enabled
            Me.ChannelID = ChannelID
        End Sub
    End Class
End Class
