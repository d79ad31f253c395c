''' <summary>
''' Shared gain conversions plus a device descriptor. The Factor functions use 2^(dB/6), doubling
''' every 6 dB, while the Value functions use 10^(dB/20). Each function is the inverse only of its
''' own partner. DeviceID numbers every instance and every clone from one shared counter.
''' </summary>
Public Class dB_Functions
    Public Const MaxAttenuation_dB As Double = 200
    Public Const NoAttenuationFactor As Double = 1.4158973333275733

    ''' <summary>
    ''' For example, -12 dB gives 0.25 and +6 dB gives 2.0.
    ''' </summary>
    Public Shared Function Get_Factor_from_dB(ByVal dB As Double) As Double
        Return 2.0# ^ (dB / 6)
    End Function

    Public Shared Function Get_Value_from_dB(ByVal dB As Double) As Double
        Return 10.0# ^ (dB / 20.0#)
    End Function
    ''' <summary>
    ''' Returns attenuation, where positive means quieter. Hard pan gives -3 dB on the kept side and
    ''' MaxAttenuation_dB on the other; centre gives 0 on both. In between, an equal-power law is
    ''' shifted by 3 dB and rounded: pan 0.5 gives left 3.021 and right -1.751.
    ''' </summary>
    Public Shared Sub Get_dBAttenuation_From_Pan(ByVal Pan As Double, ByRef LeftAttenuation_dB As Double, ByRef RightAttenuation_dB As Double)
        If Pan <= -1.0# Then
            LeftAttenuation_dB = -3.0#
            RightAttenuation_dB = MaxAttenuation_dB
        ElseIf Pan >= 1.0# Then
            LeftAttenuation_dB = MaxAttenuation_dB
            RightAttenuation_dB = -3.0#
        ElseIf Pan = 0 Then
            LeftAttenuation_dB = 0
            RightAttenuation_dB = 0
        Else
            ' Shifts the range -1..1 to 0..2.
            Pan += 1.0
            LeftAttenuation_dB = -20.0# * Math.Log10(Math.Sqrt((2 - Pan) / 2))
            RightAttenuation_dB = -20.0# * Math.Log10(Math.Sqrt(Pan / 2))

            LeftAttenuation_dB -= 3.0#
            RightAttenuation_dB -= 3.0#
            LeftAttenuation_dB = Math.Round(LeftAttenuation_dB, 3)
            RightAttenuation_dB = Math.Round(RightAttenuation_dB, 3)
        End If
    End Sub
    Public Shared Function Get_dB_from_Factor(ByVal Factor As Double) As Double
        ' Zero returns -MaxAttenuation_dB instead of the logarithm of zero, which is minus
        ' infinity.
        If Factor = 0 Then Return -MaxAttenuation_dB
        Return Math.Log(Factor, 2.0#) * 6
    End Function
    Public Shared Function Get_dB_from_Value(ByVal Value As Double) As Double
        ' Zero is floored at -120 dB instead of minus infinity, and the sign of Value is ignored.
        If Value = 0 Then
            Return -120.0#
        Else
            Return 20.0# * Math.Log10(Math.Abs(Value))
        End If
    End Function
End Class

Public Class DeviceID
    Implements ICloneable
    Public ID As Integer
    Private Shared IDCounter As Integer = 1
    Public DeviceName As String
    Public DisplayName As String
    Public isInput As Boolean
    Public WDM_DeviceIndex As Integer
    Public WDM_LastSampleN As Long
    Public WDM_ChannelNumber As Integer
    Public WDM_BufferArrayINT16() As Int16
    Public WDM_BufferArrayFLOAT() As Single
    Public WDM_GCHandle As System.Runtime.InteropServices.GCHandle
    Public WDM_RecordHandle As Integer
    Public WDM_RecordLatencyMS As Integer
    Public WDM_DeviceInfo As New WDM_DeviceInfoClass

    Public ASIO_ChannelNumber As Integer
    Public ASIO_Group As Integer
    Public ASIO_SampleType As ASIO.ASIOSampleType
    Public ASIO_Buffer() As IntPtr = New IntPtr(0 To 1) {}
    Public AsioInputOBJ As ASIOReferenceCounter
    Public AsioOutputOBJ As ASIOReferenceCounter
    Public Initialized As Boolean

    ''' <summary>
    ''' MemberwiseClone shares reference fields with the original, so ASIO_Buffer gets its own
    ''' two-pointer array. The clone also takes a fresh ID from the shared counter.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim NewID As DeviceID = DirectCast(MemberwiseClone(), DeviceID)
        NewID.ASIO_Buffer = New IntPtr(0 To 1) {}
        NewID.ASIO_Buffer(0) = Me.ASIO_Buffer(0)
        NewID.ASIO_Buffer(1) = Me.ASIO_Buffer(1)
        NewID.ID = DeviceID.IDCounter
        DeviceID.IDCounter += 1
        Return NewID
    End Function

    Public Sub New()
        ID = DeviceID.IDCounter
        DeviceID.IDCounter += 1
    End Sub
End Class
