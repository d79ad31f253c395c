' Stand-in for the Media Foundation interop library's helpers (Windows only, not served): error
' codes to exceptions and text, and the variant values that attributes are set and read with.
Namespace Misc

    Public Class MFError
        ''' <summary>Throws for a failing (negative) result; success codes pass.</summary>
        Public Shared Sub ThrowExceptionForHR(ByVal hr As Integer)
            If hr < 0 Then Throw New COMException(GetErrorText(hr), hr)
        End Sub
        Public Shared Function GetErrorText(ByVal hr As Integer) As String
            Dim wName As String = [Enum].GetName(GetType(HResult), hr)
            Return If(wName, "Media Foundation error") & " (0x" & hr.ToString("X8") & ")"
        End Function
    End Class

    ''' <summary>A read-only attribute value: a Guid, an unsigned number or another object.</summary>
    Public Class ConstPropVariant
        Protected Friend Value As Object
        Public Function GetGuid() As Guid
            Return CType(Value, Guid)
        End Function
        Public Function GetULong() As ULong
            Return Convert.ToUInt64(Value)
        End Function
        Public Overrides Function ToString() As String
            Return Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>An attribute value that GetItem fills in place.</summary>
    Public Class PropVariant
        Inherits ConstPropVariant
        Public Sub New()
        End Sub
        Public Sub New(ByVal Value As Guid)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal Value As UInteger)
            Me.Value = Value
        End Sub
        Public Sub New(ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    ''' <summary>An optional integer argument; callers pass Nothing.</summary>
    Public Class MFInt
    End Class

End Namespace
