' Shared helpers for expanding path placeholders, swapping and clamping values, and round-tripping
' objects through XML files. GetAbsolutePath turns tokens such as {AppEXE} into real folders. The
' serialize and deserialize pair lets a caller save an object to XML and later refill an instance
' of the same type from that file. Both report success as a Boolean instead of throwing.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class Util

    ''' <summary>
    ''' Tokens are matched case-insensitively, so "{AppExe}\Dlls" becomes the executable's folder
    ''' followed by "\Dlls". If nothing was replaced and WarnAbsolutePath is True, the input is
    ''' rejected with an exception.
    ''' </summary>
    Public Shared Function GetAbsolutePath(ByVal RelativePath As String, ByVal WarnAbsolutePath As Boolean) As String
        Dim tmpRes As String = RelativePath
        tmpRes = Replace(tmpRes, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)
        tmpRes = Replace(tmpRes, "{MyDocuments}", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), , , CompareMethod.Text)
        tmpRes = Replace(tmpRes, "{ApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)
        tmpRes = Replace(tmpRes, "{CommonApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
        tmpRes = Replace(tmpRes, "{LocalApplicationData}", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)

        ' The result equals the input only when no token was found.
        If RelativePath = tmpRes And WarnAbsolutePath Then
            Throw New Exception("Absolute path passed: " & RelativePath)
        End If

        Return tmpRes
    End Function

    Public Shared Sub Swap(ByRef int1 As Integer, ByRef int2 As Integer)
        Dim tmp As Integer = int1
        int1 = int2
        int2 = tmp
    End Sub

    Public Shared Sub Swap(ByRef int1 As Double, ByRef int2 As Double)
        Dim tmp As Double = int1
        int1 = int2
        int2 = tmp
    End Sub

    ''' <summary>
    ''' Clamps into [minValue, maxValue], so FixBound(15, 0, 10) gives 10 and FixBound(-3, 0, 10)
    ''' gives 0. The lower bound is checked first, so it wins when minValue exceeds maxValue.
    ''' </summary>
    Public Shared Function FixBound(ByVal value As Double, ByVal minValue As Double, ByVal maxValue As Double) As Double
        If value < minValue Then
            Return minValue
        End If
        If value > maxValue Then
            Return maxValue
        End If

        Return value
    End Function

    Public Shared Function FixBound(ByVal value As Integer, ByVal minValue As Integer, ByVal maxValue As Integer) As Integer
        If value < minValue Then
            Return minValue
        End If
        If value > maxValue Then
            Return maxValue
        End If

        Return value
    End Function

    ''' <summary>
    ''' Writes indented XML and replaces any existing file. The serializer is built from the runtime
    ''' type of Obj, and any failure returns False.
    ''' </summary>
    Public Shared Function SerializeOBJ_ToFile(ByVal FilePath As String, ByVal Obj As Object) As Boolean
        Try
            Dim xmlSettings As New XmlWriterSettings()
            xmlSettings.Indent = True
            Using xmlToSerialize As XmlWriter = XmlWriter.Create(FilePath, xmlSettings)
                Dim serial As XmlSerializer = New XmlSerializer(Obj.GetType)
                serial.Serialize(xmlToSerialize, Obj)
            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function DeSerializeOBJ_FromFile(ByVal FilePath As String, ByRef Obj As Object) As Boolean
        If File.Exists(FilePath) Then
            Try
                Using xmlToDeSerialize As XmlReader = XmlReader.Create(FilePath)
                    ' Obj must already hold an instance, because its type picks the serializer. On
                    ' any failure it is left as passed in.
                    Dim serial As XmlSerializer = New XmlSerializer(Obj.GetType())
                    Obj = serial.Deserialize(xmlToDeSerialize)
                End Using

                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

End Class
