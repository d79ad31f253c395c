' Keeps a named list of string-valued settings that can be saved to and reloaded from an indented
' XML file, and generates a test sine tone as float and 16-bit stereo sample buffers.
' PropertyListClass stores each entry as a PropertyClass whose typed accessors convert to and from
' one string value. The XmlIgnore'd list is the working copy, and PropertiesArray is filled only
' while serializing. SinWaveGenerator needs Init before FillBuffer, and FillBuffer before
' GenerateInt16Buffer, because Init sizes both buffers and the conversion reads the float buffer.
' Option Compare Text makes the string comparisons in this file case-insensitive, including
' property-name lookups.
Option Compare Text

Imports System.IO

<Serializable()> _
Public Class PropertyListClass
    ''' <summary>
    ''' Serialized form of Properties; it is filled just before saving and just after loading, then
    ''' set back to Nothing so the list stays the only live copy.
    ''' </summary>
    Public PropertiesArray() As PropertyClass
    <Xml.Serialization.XmlIgnore> _
    Public Properties As New List(Of PropertyClass)

    ''' <summary>
    ''' Each Add overload appends without checking for an existing name, so duplicates are possible
    ''' and the lookups below only ever see the first match.
    ''' </summary>
    Public Sub Add(ByVal PropertyName As String, ByVal Value As String)
        Dim Idx As New PropertyClass
        Idx.PropertyName = PropertyName
        Idx.PropertyValue = Value
        Properties.Add(Idx)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Integer)
        Dim Idx As New PropertyClass
        Idx.PropertyName = PropertyName
        Idx.IntegerValue = Value
        Properties.Add(Idx)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Boolean)
        Dim Idx As New PropertyClass
        Idx.PropertyName = PropertyName
        Idx.BooleanValue = Value
        Properties.Add(Idx)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Double)
        Dim Idx As New PropertyClass
        Idx.PropertyName = PropertyName
        Idx.FloatValue = Value
        Properties.Add(Idx)
    End Sub

    Public Function PropertyExists(ByVal Name As String) As Boolean
        For Each Idx As PropertyClass In Properties
            If Idx.PropertyName = Name Then Return True
        Next
        Return False
    End Function
    Public Function GetPropertyObj(ByVal Name As String) As PropertyClass
        For Each Idx As PropertyClass In Properties
            If Idx.PropertyName = Name Then Return Idx
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' The getter returns an empty string when no entry matches; the setter only updates the first
    ''' existing entry and silently does nothing for an unknown name, so new entries must go through
    ''' Add.
    ''' </summary>
    Default Public Property [Property](ByVal Name As String) As String
        Get
            For Each Idx As PropertyClass In Properties
                If Idx.PropertyName = Name Then Return Idx.PropertyValue
            Next
            Return ""
        End Get
        Set(ByVal value As String)
            For Each Idx As PropertyClass In Properties
                If Idx.PropertyName = Name Then
                    Idx.PropertyValue = value : Exit Property
                End If
            Next
        End Set
    End Property  'Only properties here

    Public Function SaveToFile(ByVal FilePath As String) As Boolean
        PropertiesArray = Properties.ToArray
        ' Serializing through the runtime type lets a derived class write its own fields as well.
        Dim me2 As Object = Me
        Try
            Dim _XmlWriterSettings As New Xml.XmlWriterSettings
            _XmlWriterSettings.Indent = True
            Using _XmlWriter As Xml.XmlWriter = Xml.XmlWriter.Create(FilePath, _XmlWriterSettings)
                Dim serial As New Xml.Serialization.XmlSerializer(me2.GetType)
                serial.Serialize(_XmlWriter, me2)
            End Using
            PropertiesArray = Nothing
            Return True
        Catch ex As Exception
            ' On any I/O or serialization error the array is cleared the same way and False is
            ' returned instead of throwing.
            PropertiesArray = Nothing
            Return False
        End Try
    End Function
    Private Sub Load_ConvertList()
        Properties.Clear()
        ' Moves the deserialized array into the working list, replacing whatever the list held
        ' before.
        Properties.AddRange(PropertiesArray)
        PropertiesArray = Nothing
    End Sub

    ''' <summary>
    ''' Returns Nothing both when the file is missing and when it cannot be read or parsed, so
    ''' callers must check the result.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal FilePath As String) As PropertyListClass
        Dim me2 As New PropertyListClass
        If File.Exists(FilePath) Then
            Try
                Using _XmlReader As Xml.XmlReader = Xml.XmlReader.Create(FilePath)
                    Dim serial As New Xml.Serialization.XmlSerializer(me2.GetType)
                    me2 = serial.Deserialize(_XmlReader)
                End Using
                me2.Load_ConvertList()
                Return me2
            Catch ex As Exception
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    Public Class PropertyClass
        Public PropertyName As String
        Public PropertyValue As String
        <Xml.Serialization.XmlIgnore()> _
        Public Property BooleanValue() As Boolean
            Get
                ' Under Option Compare Text any casing of "true" reads as True; every other value,
                ' including an empty one, reads as False.
                Return If(PropertyValue = "true", True, False)
            End Get
            Set(ByVal value As Boolean)
                If value Then PropertyValue = "true" Else PropertyValue = "false"
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()> _
        Public Property IntegerValue() As Integer
            Get
                ' CInt throws InvalidCastException when the stored text is empty or not numeric.
                Return CInt(PropertyValue)
            End Get
            Set(ByVal value As Integer)
                PropertyValue = CStr(value)
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()> _
        Public Property FloatValue() As Double
            Get
                ' Str writes a leading space for non-negative numbers, e.g. 2.5 becomes " 2.5";
                ' Val skips that space and returns 0 for text that does not start with a number.
                Return Val(PropertyValue)
            End Get
            Set(ByVal value As Double)
                PropertyValue = Str(value)
            End Set
        End Property
    End Class
End Class
Public Class SinWaveGenerator
    Public Buffer() As Single
    Public BufferInt16() As Int16
    Private TotalChannels As Integer = 2
    Private wSampleRate As Integer
    Public WaveFreq As Double = 1000

    Public Sub FillBuffer(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer)
        ' Holds samples per wave period: at 44100 Hz and 1000 Hz that is 44.1, giving an AngleFreq
        ' of about 8.16 degrees per sample.
        Dim SamplesPerSecond As Double = wSampleRate / WaveFreq
        Dim AngleFreq As Double = 360 / SamplesPerSecond

        ' Writes RequestedSamples interleaved frames from the front of Buffer, so RequestedSamples
        ' must not exceed the size given to Init.
        For X = 0 To RequestedSamples - 1
            Dim BufferPos = X * TotalChannels
            ' Phase depends only on the absolute sample index wrapped by the period, so
            ' consecutive buffers join without a jump; e.g. sample 45 maps to 0.9.
            Dim SampleN As Double = (SampleNumber + X) Mod SamplesPerSecond
            Buffer(BufferPos) = Math.Sin(SampleN * AngleFreq * Math.PI / 180)
            ' TotalChannels is fixed at 2, so the right channel always copies the left.
            If TotalChannels = 2 Then Buffer(BufferPos + 1) = Buffer(BufferPos)
        Next

    End Sub
    Public Sub GenerateInt16Buffer()
        For X = 0 To Buffer.Count - 1       'Convert to Int16
            ' Scales the -1..1 sine to the 16-bit range; using 32767 keeps +1.0 within CShort's
            ' range.
            BufferInt16(X) = CShort(Buffer(X) * 32767)
        Next
    End Sub
    ''' <summary>
    ''' Must run before FillBuffer; both buffers hold BufferSize_Samples stereo frames, e.g. 1024
    ''' frames gives 2048 entries each. Always returns True.
    ''' </summary>
    Public Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer) As Boolean
        wSampleRate = EngineSampleRate
        ReDim Buffer(BufferSize_Samples * TotalChannels - 1)
        ReDim BufferInt16(BufferSize_Samples * TotalChannels - 1)
        Return True
    End Function
End Class
