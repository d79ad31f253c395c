' Wraps Media Foundation startup and shutdown: Initialize calls MFStartup and records its result,
' and disposal calls MFShutdown only if that startup succeeded.
Option Explicit On

Imports MediaFoundation
Imports DirectShowLib
Imports System.Runtime.InteropServices

Public Class clsWMF
    Implements IDisposable


    Private wInitialized As Boolean = False
    ''' <summary>
    ''' Holds the result of the last MFStartup call for GetLastHR; it stays unchanged if the call
    ''' throws.
    ''' </summary>
    Private hr As Integer

    Public Function GetLastHR() As Integer
        Return hr
    End Function
    ReadOnly Property Initialized() As Boolean
        Get
            Return wInitialized
        End Get
    End Property
    Public Function Initialize() As Boolean
        Try
            hr = CInt(MFExtern.MFStartup(&H20070, MFStartup.Full))
            ' Any nonzero result counts as failure, so Initialized stays False and disposal skips
            ' shutdown.
            If (hr <> 0) Then
                Return False
            End If

            wInitialized = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub Free()
        If (wInitialized) Then
            MFExtern.MFShutdown()
        End If

    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The disposedValue guard means repeated Dispose calls reach Free at most once.
        If Not Me.disposedValue Then
            Me.Free()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
