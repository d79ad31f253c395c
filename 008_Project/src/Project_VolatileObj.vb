' Holds project helpers that are not stored with the channels. Project_ChannelsLink spreads a
' mute, solo, volume or pan change on one channel to every other selected channel. It captures
' each channel's start value once per change. For volume and pan it also appends the linked
' channels' signal states to the current undo entry. PropertyListClass is a name/value store; it
' is written to and read from XML by copying its list into a serializable array around each save
' or load. Option Compare Text makes every string comparison here case-insensitive, including the
' property name lookups and the "true" test.
Option Compare Text

Imports System.Xml.Serialization
Imports Project.Automation
Imports System.Windows.Forms
Imports AudioEngine
Imports BriteRel

''' <summary>
''' Members shared by the project's channel types, so callers can set height, selection, title,
''' visibility, color and edit mode without knowing the concrete channel.
''' </summary>
Public Interface iChannelCommonProperties
    Sub SetHeight(ByVal NewHeight As Integer)
    Property Selected() As Boolean
    ReadOnly Property iID() As Long
    Property Title() As String
    Property Visible() As Boolean
    Property EventsColorRGB() As Integer
    Property EditMode() As GlobalDefinitions.Definitions.EditModeENUM
End Interface

Public Class Project_ChannelsLink
    Private wProject As Project.ProjectClass
    ''' <summary>
    ''' Change ID of the last controller change whose start values were captured; -1 makes sure the
    ''' first change of any ID triggers the capture.
    ''' </summary>
    Private prevAudChangeID As Integer = -1
    ''' <summary>
    ''' Both propagation methods share this flag: while it is True, a nested call to either one
    ''' returns at once, so the assignments to other channels do not fan out again.
    ''' </summary>
    Private InsideSub As Boolean 'Questo flag evita un loop dell'evento in PropertyChanged

    Enum PropertyID
        None
        Volume
        Pan
        Trim
        Mute
        Solo
    End Enum

    ''' <summary>
    ''' Hash of the undo object that already received the linked channels' states, so they are
    ''' appended only once per undo entry.
    ''' </summary>
    Private LastUndoHash As Integer

    ''' <summary>
    ''' Questa sub va utilizzata nelle situazioni in cui non verrà creato un undostate per la modifica del canale
    ''' ad esempio il semplice trascinamento della traccia in "Non impostabile, solo Tiratore" .
    ''' </summary>
    Public Sub PropertyChanged_NoUndo(ByVal Sender As AudioChannel, ByVal PropertyID As PropertyID, ByVal DefaultValue As Boolean, ByVal CopySourceValue As Boolean)
        ' Works like PropertyChanged for mute and solo but never touches the undo list; for volume
        ' and pan IDs both Select blocks match nothing, so nothing changes.
        If InsideSub Then Return 'Questo flag evita il loop dell'evento in PropertyChanged
        Dim ctl As AudioChannelController
        ctl = Sender.Controller
        If ctl Is Nothing Then Return

        If ctl.ChangeProperty_ValidChange = False Then Return

        'Set previous value if it changed
        Dim StartVal As Double

        If prevAudChangeID <> ctl.ChangeProperty_ChangeID Then 'Change event belongs to a new object's change
            'Update the start value of all channels, so if we need to copy the source value that is the start value of this channel
            'we are perfectly aligned
            For Each Chn As AudioChannel In wProject.AudioChannels
                If Chn.Selected Then
                    If Chn Is Sender Then Continue For
                    Select Case PropertyID
                        Case Project.Project_ChannelsLink.PropertyID.Mute
                            ' VB converts True to -1, so negating it gives a start value of 1 for
                            ' a muted channel and 0 for an unmuted one.
                            Chn.Controller.ChangeProperty_StartValue = (-Chn.Mute)
                        Case Project.Project_ChannelsLink.PropertyID.Solo
                            Chn.Controller.ChangeProperty_StartValue = (-Chn.Solo)
                    End Select
                End If
            Next
            ' Recording the ID makes later calls within the same change reuse these start values
            ' instead of capturing them again.
            prevAudChangeID = ctl.ChangeProperty_ChangeID
        End If

        StartVal = ctl.ChangeProperty_StartValue

        InsideSub = True
        ' Each selected channel other than the sender takes the sender's new state, or False when
        ' DefaultValue asks for a reset.
        For Each Chn As AudioChannel In wProject.AudioChannels
            If Chn.Selected Then
                If Chn Is Sender Then Continue For
                Select Case PropertyID
                    Case Project.Project_ChannelsLink.PropertyID.Mute
                        If DefaultValue Then
                            Chn.Mute = False
                        Else
                            Chn.Mute = Sender.Mute
                        End If
                    Case Project.Project_ChannelsLink.PropertyID.Solo
                        If DefaultValue Then
                            Chn.Solo = False
                        Else
                            Chn.Solo = Sender.Solo
                        End If
                End Select
            End If
        Next
        InsideSub = False
    End Sub

    ''' <summary>
    ''' Spreads a volume or pan change from Sender to the other selected channels in one of three
    ''' ways: the same offset from each channel's own start value, the sender's absolute value, or a
    ''' reset to 0. Mute and solo IDs change nothing here.
    ''' </summary>
    Public Sub PropertyChanged(ByVal Sender As AudioChannel, ByVal PropertyID As PropertyID, ByVal DefaultValue As Boolean, ByVal CopySourceValue As Boolean)
        If InsideSub Then Return 'This flag prevents back and forth distorsions

        Dim ctl As AudioChannelController
        ctl = Sender.Controller
        If ctl Is Nothing Then Return

        If ctl.ChangeProperty_ValidChange = False Then Return

        'Set previous value if it changed
        Dim StartVal As Double

        If prevAudChangeID <> ctl.ChangeProperty_ChangeID Then 'Change event belongs to a new object's change
            'Update the start value of all channels, so if we need to copy the source value that is the start value of this channel
            'we are perfectly aligned
            For Each Chn As AudioChannel In wProject.AudioChannels
                If Chn.Selected Then
                    If Chn Is Sender Then Continue For
                    Select Case PropertyID
                        Case Project.Project_ChannelsLink.PropertyID.Volume
                            Chn.Controller.ChangeProperty_StartValue = Chn.Volume
                        Case Project.Project_ChannelsLink.PropertyID.Pan
                            Chn.Controller.ChangeProperty_StartValue = Chn.Pan
                    End Select

                    ' When the newest undo entry is a SignalSettings entry not seen before, a
                    ' ChannelSignalSettings state for this channel is appended to it, so undoing
                    ' also restores the linked channels. An entry with the last recorded hash, or
                    ' of another type, is left alone.
                    Dim UndoObj As UndoClass = wProject.Undo.LastUndoObj
                    If UndoObj.GetHashCode <> LastUndoHash Then
                        If UndoObj.UndoType <> BriteRel.UndoStateTypeENUM.SignalSettings Then Continue For
                    Else
                        Continue For
                    End If
                    Dim UndoState = New Project.UndoState.ChannelSignalSettings
                    UndoState.SaveState(wProject, Chn.ID)
                    UndoObj.States.Add(UndoState)
                End If
            Next
            ' Stored after the loop, so every selected channel is appended in one pass, and a
            ' later change ID that still finds the same undo entry does not append the states
            ' twice.
            LastUndoHash = wProject.Undo.LastUndoObj.GetHashCode
            prevAudChangeID = ctl.ChangeProperty_ChangeID
        End If

        StartVal = ctl.ChangeProperty_StartValue
        ' StartVal becomes the sender's offset from its own start. A sender that started at 0 and
        ' now reads 3 gives 3, so a linked channel that started at -6 is set to -3.
        Select Case PropertyID
            Case Project.Project_ChannelsLink.PropertyID.Volume
                StartVal = Sender.Volume - ctl.ChangeProperty_StartValue
            Case Project.Project_ChannelsLink.PropertyID.Pan
                StartVal = Sender.Pan - ctl.ChangeProperty_StartValue
        End Select

        InsideSub = True
        For Each Chn As AudioChannel In wProject.AudioChannels
            If Chn.Selected Then
                If Chn Is Sender Then Continue For
                Select Case PropertyID
                    Case Project.Project_ChannelsLink.PropertyID.Volume
                        ' DefaultValue takes precedence over CopySourceValue and resets the
                        ' channel to 0.
                        If DefaultValue Then
                            Chn.Volume = 0
                        Else
                            If CopySourceValue = False Then
                                Chn.Volume = Chn.Controller.ChangeProperty_StartValue + StartVal
                            Else
                                Chn.Volume = Sender.Volume
                            End If
                        End If
                    Case Project.Project_ChannelsLink.PropertyID.Pan
                        If DefaultValue Then
                            Chn.Pan = 0
                        Else
                            If CopySourceValue = False Then
                                Chn.Pan = Chn.Controller.ChangeProperty_StartValue + StartVal
                            Else
                                Chn.Pan = Sender.Pan
                            End If
                        End If

                End Select
            End If
        Next
        InsideSub = False
    End Sub

    ''' <summary>
    ''' The project supplies the channel list and undo list that both methods walk. The
    ''' parameterless constructor leaves it unset, so a project must be given before the methods are
    ''' used.
    ''' </summary>
    Public Sub New(ByVal wProject As Project.ProjectClass)
        Me.wProject = wProject
    End Sub
    Public Sub New()

    End Sub

End Class

''' <summary>Used to save project properties in a file</summary>
<Serializable()> _
Public Class PropertyListClass
    ''' <summary>Singles property</summary>
    Public Class PropertyClass
        Public PropertyName As String
        ''' <summary>
        ''' Every typed property below reads and writes this one string, and it is the only value
        ''' kept in the XML.
        ''' </summary>
        Public PropertyValue As String

        <XmlIgnore()> Public Property BooleanValue() As Boolean
            Get
                ' Only the text "true", in any letter case, reads as True; any other text,
                ' including an empty value, reads as False.
                If PropertyValue = "true" Then Return True
                Return False
            End Get
            Set(ByVal value As Boolean)
                If value = True Then PropertyValue = "true" Else PropertyValue = "false"
            End Set
        End Property
        <XmlIgnore()> Public Property IntegerValue() As Integer
            Get
                ' CInt throws InvalidCastException when the text is not a number.
                Return CInt(PropertyValue)
            End Get
            Set(ByVal value As Integer)
                PropertyValue = CStr(value)
            End Set
        End Property
        <XmlIgnore()> Public Property FloatValue() As Double
            Get
                ' Val reads the leading numeric part, with '.' as the decimal separator, and
                ' returns 0 when there is none.
                Return Val(PropertyValue)
            End Get
            Set(ByVal value As Double)
                ' Str always uses '.' and puts a space before non-negative numbers, so 1.5 is
                ' stored as " 1.5", which Val reads back as 1.5.
                PropertyValue = Str(value)
            End Set
        End Property
    End Class
    ''' <summary> This array is used to store project properties to XML file (List can't be serialized if I'm not wrong) </summary>
    Public PropertiesArray() As PropertyClass
    ''' <summary>
    ''' Working list used between loads and saves; only PropertiesArray reaches the XML.
    ''' </summary>
    <XmlIgnore()> Public Properties As List(Of PropertyClass)
    Public Sub New()
        ' XmlSerializer also calls this constructor, so a deserialized object starts with an empty
        ' list for Load_ConvertList to fill.
        Properties = New List(Of PropertyClass)
    End Sub

    ''' <summary>
    ''' Removes only the first entry with that name; the Add overloads rely on this to keep one
    ''' entry per name.
    ''' </summary>
    Public Sub RemoveProperty(ByVal PropertyName As String)
        Dim k As Integer
        For k = 0 To Properties.Count - 1
            If Properties(k).PropertyName = PropertyName Then
                Properties.RemoveAt(k)
                Exit For
            End If
        Next
    End Sub

    Public Sub Add(ByVal PropertyName As String, ByVal Value As String)
        ' Each Add overload first drops any entry with the same name, so a repeated Add replaces
        ' the value and moves the entry to the end of the list.
        RemoveProperty(PropertyName)
        Dim pw As New PropertyClass
        pw.PropertyName = PropertyName
        pw.PropertyValue = Value
        Properties.Add(pw)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Integer)
        RemoveProperty(PropertyName)
        Dim pw As New PropertyClass
        pw.PropertyName = PropertyName
        pw.IntegerValue = Value
        Properties.Add(pw)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Boolean)
        RemoveProperty(PropertyName)
        Dim pw As New PropertyClass
        pw.PropertyName = PropertyName
        pw.BooleanValue = Value
        Properties.Add(pw)
    End Sub
    Public Sub Add(ByVal PropertyName As String, ByVal Value As Double)
        RemoveProperty(PropertyName)
        Dim pw As New PropertyClass
        pw.PropertyName = PropertyName
        pw.FloatValue = Value
        Properties.Add(pw)
    End Sub
    Public Function PropertyExists(ByVal Name As String) As Boolean
        For Each pw As PropertyClass In Properties
            If pw.PropertyName = Name Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Function GetPropertyObj(ByVal Name As String) As PropertyClass
        For Each pw As PropertyClass In Properties
            If pw.PropertyName = Name Then
                Return pw
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns "" for an unknown name, so an empty value and a missing entry look alike;
    ''' PropertyExists tells them apart. Setting an unknown name changes nothing, since only Add
    ''' creates entries.
    ''' </summary>
    Default Public Property [Property](ByVal Name As String) As String
        Get
            For Each pw As PropertyClass In Properties
                If pw.PropertyName = Name Then
                    Return pw.PropertyValue
                End If
            Next
            Return ""
        End Get
        Set(ByVal value As String)
            For Each pw As PropertyClass In Properties
                If pw.PropertyName = Name Then
                    pw.PropertyValue = value
                    Exit Property
                End If
            Next
        End Set
    End Property
    Public Function SaveToFile(ByVal FilePath As String) As Boolean
        ' The list is copied into the serializable array only for this call, and the array is
        ' reset afterwards whether the save succeeds or fails.
        PropertiesArray = Properties.ToArray
        Dim Obj As Object = Me
        Dim myWriter As System.Xml.XmlWriter = Nothing
        Try
            Dim WriterSettings As New System.Xml.XmlWriterSettings
            WriterSettings.Indent = True
            myWriter = System.Xml.XmlWriter.Create(FilePath, WriterSettings)
            Dim mySerializer As System.Xml.Serialization.XmlSerializer = New _
                System.Xml.Serialization.XmlSerializer(Obj.GetType)
            ' The serializer is built from the runtime type, so PropertiesArray is written and the
            ' XmlIgnore members are skipped.
            mySerializer.Serialize(myWriter, Obj)
            myWriter.Close()
            PropertiesArray = Nothing
            Return True
        Catch ex As Exception
            ' Any error while writing makes the method return False; a failure while closing here
            ' is swallowed so that result stands.
            If myWriter IsNot Nothing Then
                Try
                    myWriter.Close()
                Catch
                End Try
            End If
            PropertiesArray = Nothing
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves the deserialized array into the list and drops the array, the reverse of what
    ''' SaveToFile does.
    ''' </summary>
    Private Sub Load_ConvertList()
        Properties.Clear()
        Properties.AddRange(PropertiesArray)
        PropertiesArray = Nothing
    End Sub

    ''' <summary>
    ''' Returns Nothing when the file is missing or cannot be read or deserialized, so callers must
    ''' check the result before use.
    ''' </summary>
    Public Shared Function LoadFromFile(ByVal FilePath As String) As PropertyListClass
        Dim Obj As New PropertyListClass
        If System.IO.File.Exists(FilePath) = True Then
            Dim myReader As System.Xml.XmlReader = Nothing
            Try
                myReader = System.Xml.XmlReader.Create(FilePath)


                Dim mySerializer As System.Xml.Serialization.XmlSerializer = New _
                  System.Xml.Serialization.XmlSerializer(Obj.GetType())
                Obj = CType(mySerializer.Deserialize(myReader), PropertyListClass)
                myReader.Close()

                Obj.Load_ConvertList()

                Return Obj
            Catch ex As Exception
                If myReader IsNot Nothing Then myReader.Close()
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function
End Class
