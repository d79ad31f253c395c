' Tracks how many users hold an input source, never letting the count drop below zero, and carries
' the Buffer that Init allocates and DeviceInput copies samples from.
Imports System

Public Class ASIOReferenceCounter

    Public MessageToHost As AE.Delegate_MessageToHost
    Public Buffer() As Single
    Private wReferenceCounter As Integer

    Public Sub Init(ByVal BufferSize As Integer)
        ReDim Buffer(BufferSize)
    End Sub

    Public ReadOnly Property ReferenceCounter() As Integer
        Get
            Return wReferenceCounter
        End Get
    End Property

    Public Sub Request()
        wReferenceCounter += 1
    End Sub

    Public Sub Release()
        wReferenceCounter -= 1
        ' Clamps the count so an unmatched Release leaves zero.
        If wReferenceCounter < 0 Then wReferenceCounter = 0
    End Sub

End Class
