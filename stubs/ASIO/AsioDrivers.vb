' Stand-in for the ASIO drivers of a Windows machine (COM objects that only exist there). It lists one
' driver, under the name the engine settings use by default, with two silent inputs and two outputs
' whose data goes nowhere. After Start it calls the host's buffer switch from its own thread at the
' pace a sound card would: one half of the double buffer every BufferSize / SampleRate seconds.
Imports System.Runtime.InteropServices
Imports System.Threading

''' <summary>Called for each half of the double buffer that the host must fill (0 or 1).</summary>
Public Delegate Sub BufferSwitchCallback(ByVal DoubleBufferIndex As Integer, ByVal DirectProcess As Integer)

Public Class AsioDriverList
    Public Const StandInDriverName As String = "ASIO4ALL v2"

    Public Shared Function DriverNames() As List(Of String)
        Return New List(Of String) From {StandInDriverName}
    End Function

    ''' <summary>Nothing when no driver of that name is installed.</summary>
    Public Shared Function Open(ByVal DriverName As String) As AsioDriver
        If DriverName <> StandInDriverName Then Return Nothing
        Return New AsioDriver()
    End Function
End Class

Public Class AsioDriver
    Public Const SampleTypeFloat32LSB As Integer = 19
    Private Const Channels As Integer = 2

    Private wBufferSize As Integer
    Private Buffers As New List(Of IntPtr)
    Private Callback As BufferSwitchCallback
    Private Worker As Thread
    Private Running As Boolean

    Friend Sub New()
    End Sub

    Public Sub GetChannels(ByRef NumInputs As Integer, ByRef NumOutputs As Integer)
        NumInputs = Channels
        NumOutputs = Channels
    End Sub

    Public Function GetPreferredBufferSize() As Integer
        Return 512
    End Function

    Public Function GetSampleRate() As Double
        Return 44100
    End Function

    Public Sub GetChannelInfo(ByVal Channel As Integer, ByVal IsInput As Boolean, ByRef ChannelName As String, ByRef SampleType As Integer)
        ChannelName = If(IsInput, "In ", "Out ") & (Channel + 1)
        SampleType = SampleTypeFloat32LSB
    End Sub

    ''' <summary>
    ''' Makes two halves of BufferSize float samples for every channel, zeroed, so inputs stay silent.
    ''' </summary>
    Public Function CreateBuffers(ByVal BufferSize As Integer, ByVal Callback As BufferSwitchCallback) As Boolean
        DisposeBuffers()
        wBufferSize = BufferSize
        Me.Callback = Callback
        For n As Integer = 0 To Channels * 2 * 2 - 1
            Dim p As IntPtr = Marshal.AllocHGlobal(BufferSize * 4)
            Marshal.Copy(New Byte(BufferSize * 4 - 1) {}, 0, p, BufferSize * 4)
            Buffers.Add(p)
        Next
        Return True
    End Function

    ''' <summary>Address of one half (0 or 1) of a channel's buffer.</summary>
    Public Function GetBuffer(ByVal Channel As Integer, ByVal IsInput As Boolean, ByVal Half As Integer) As IntPtr
        Dim i As Integer = (If(IsInput, 0, Channels) + Channel) * 2 + Half
        Return Buffers(i)
    End Function

    Public Function Start() As Boolean
        If Callback Is Nothing OrElse Running Then Return False
        Running = True
        Worker = New Thread(AddressOf Run) With {.IsBackground = True, .Name = "ASIO stand-in"}
        Worker.Start()
        Return True
    End Function

    Public Sub [Stop]()
        Running = False
        If Worker IsNot Nothing AndAlso Worker IsNot Thread.CurrentThread Then Worker.Join()
        Worker = Nothing
    End Sub

    Public Sub DisposeBuffers()
        [Stop]()
        For Each p In Buffers
            Marshal.FreeHGlobal(p)
        Next
        Buffers.Clear()
    End Sub

    Private Sub Run()
        Dim Clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim Period As Double = wBufferSize / GetSampleRate()
        Dim Blocks As Long = 0
        Do While Running
            Dim Due As Double = Blocks * Period
            Dim Wait As Double = Due - Clock.Elapsed.TotalSeconds
            If Wait > 0 Then Thread.Sleep(CInt(Math.Ceiling(Wait * 1000)))
            If Not Running Then Exit Do
            Callback(CInt(Blocks And 1), 1)
            Blocks += 1
        Loop
    End Sub
End Class
