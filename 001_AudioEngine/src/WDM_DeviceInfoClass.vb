' Wraps one BASS device info record and decodes its flags field. DeviceType reads the top byte of
' flags. Enabled, IsDefaultDevice and IsLoopBack each test one low bit: 1, 2 and 8. Each property
' reads the public Info field on every call, so assigning a new Info changes all results at once.
Imports AudioEngine.Bass

Public Class WDM_DeviceInfoClass
    Public Info As BassModule.BASS_DEVICEINFO

    Public Enum DeviceTypeEnum As Integer
        Unknown = 0
        Network = 16777216
        Speakers = 33554432
        Line = 50331648
        Headphones = 67108864
        Microphone = 83886080
        Headset = 100663296
        Handset = 117440512
        Digital = 134217728
        SPDIF = 150994944
        HDMI = 167772160
        DisplayPort = 1073741824
    End Enum

    Public ReadOnly Property DeviceType As DeviceTypeEnum
        Get
            Try
                ' Only the top byte of flags is kept. For example, flags &H02000003 gives
                ' &H02000000 = 33554432, which is Speakers. A top byte with no matching member
                ' comes back as an unnamed enum value, and a conversion that throws yields
                ' Unknown.
                Return CType(&HFF000000 And Info.flags, DeviceTypeEnum)
            Catch ex As Exception
                Return DeviceTypeEnum.Unknown
            End Try
        End Get
    End Property

    Public ReadOnly Property IsDefaultDevice As Boolean
        Get
            Return 0 <> (&H2 And Info.flags)
        End Get
    End Property

    Public ReadOnly Property Enabled As Boolean
        Get
            Return 0 <> (&H1 And Info.flags)
        End Get
    End Property

    Public ReadOnly Property IsLoopBack As Boolean
        Get
            Return 0 <> (8 And Info.flags)
        End Get
    End Property
End Class
