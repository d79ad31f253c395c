' Shared helpers for a Windows Forms audio program: path placeholder expansion, free file and
' folder naming, time text parsing and formatting, polling of mouse and key state through user32,
' colour arithmetic, XML file serialization and recursive file search. Most Util methods stand
' alone; FixBound clamps the results of the colour helpers, and the key-state functions feed
' ConvertObj. Util_ThreadMessage is a lock-guarded stack that one thread pushes to and another
' drains. Vsts keeps a shared list of plugin records that order themselves by folder and display
' name. vtParameters is a tree of public fields whose nested objects are created with it.
Imports System.Collections.ObjectModel
Imports System.IO, System.Xml, System.Xml.Serialization
Imports AudioEngine

Public Class Util
#Region "isLeftButtonPressed etc."
    ''' <summary>
    ''' Standard Windows virtual-key codes for the left mouse button, Shift and Control, passed to
    ''' GetAsyncKeyState.
    ''' </summary>
    Private Const VK_LBUTTON = &H1
    Private Const VK_SHIFT = &H10
    Private Const VK_CONTROL = &H11

    ''' <summary>
    ''' The result is declared as UShort, so the "key is down" high bit reads as &amp;H8000 and
    ''' never as a negative number.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As UShort

    ''' <summary>
    ''' The value Shcore's SetProcessDpiAwareness takes for system-wide DPI awareness.
    ''' </summary>
    Const PROCESS_SYSTEM_DPI_AWARE = 1
    Public Declare Function SetProcessDPIAware Lib "user32.dll" Alias "SetProcessDPIAware" () As Boolean
    Public Declare Function SetProcessDpiAwareness Lib "Shcore.dll" Alias "SetProcessDpiAwareness" (ByVal value As Integer) As Integer

    ''' <summary>
    ''' Tries the Shcore call first and falls back to the older user32 call. Only a thrown
    ''' exception, such as a missing DLL or entry point, leads to the fallback; the Shcore call's
    ''' returned HRESULT is not examined.
    ''' </summary>
    Public Shared Sub SetDPIAwareness()
        Try
            SetProcessDpiAwareness(PROCESS_SYSTEM_DPI_AWARE)
            Exit Sub
        Catch ex As Exception
        End Try

        Try
            SetProcessDPIAware()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each {…} placeholder, ignoring case, with the matching folder. For example
    ''' "{appexe}\x.dll" becomes the executable's folder plus "\x.dll" and is then normalised by
    ''' GetFullPath. Text with no placeholder counts as absolute: it throws when WarnAbsolutePath is
    ''' True and is otherwise returned unchanged, without normalising.
    ''' </summary>
    Public Shared Function GetAbsolutePath(RelativePath As String, WarnAbsolutePath As Boolean) As String
        Dim FilePath As String = RelativePath
        FilePath = Replace(FilePath, "{AppEXE}", My.Application.Info.DirectoryPath, , , CompareMethod.Text)

        FilePath = Replace(FilePath, "{MyDocuments}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal), , , CompareMethod.Text)
        FilePath = Replace(FilePath, "{ApplicationData}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), , , CompareMethod.Text)
        FilePath = Replace(FilePath, "{CommonApplicationData}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), , , CompareMethod.Text)
        FilePath = Replace(FilePath, "{LocalApplicationData}", System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), , , CompareMethod.Text)

        ' No replacement happened when the expanded text equals the input.
        If RelativePath = FilePath And WarnAbsolutePath = True Then
            Throw New System.Exception("Absolute path passed: " & RelativePath)
        End If
        ' Written as the system writes paths: a program started from it (VideoTools, MP4 Encoder,
        ' VstTester) finds its libraries in the folder before the last separator.
        If FilePath <> RelativePath Then FilePath = IO.Path.GetFullPath(FilePath)

        Return FilePath
    End Function

    ''' <summary>
    ''' Bit i goes to index 31 - i, so the most significant bit comes first. For example, 5 gives 29
    ''' zeros followed by "101", and a negative n starts with "1".
    ''' </summary>
    Private Shared Function GetIntBinaryString(ByVal n As Integer) As String
        Dim b(31) As Char
        Dim i As Integer
        Dim z As Integer = 31

        For i = 0 To 31
            If (n And (1 << i)) <> 0 Then
                b(z) = "1"c
            Else
                b(z) = "0"c
            End If

            z -= 1
        Next

        Return New String(b)
    End Function

    Public Shared Sub Swap(ByRef int1 As Integer, ByRef int2 As Integer)
        Dim backup = int1
        int1 = int2 : int2 = backup
    End Sub

    Public Shared Sub Swap(ByRef int1 As Double, ByRef int2 As Double)
        Dim backup = int1
        int1 = int2 : int2 = backup
    End Sub
#End Region

    ''' <summary>
    ''' Lower-cases the extension so ".MP3" matches too; a name without an extension gives "" and
    ''' therefore False.
    ''' </summary>
    Public Shared Function ValidAudioExtension(filename As String) As Boolean
        Dim ext = LCase(Path.GetExtension(filename))

        Select Case ext
            Case ".mp3", ".wav", ".ogg", ".m4a", ".flac", ".wma"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns Folder itself if it does not exist; otherwise returns the first of "Folder (1)" to
    ''' "Folder (10000)" that does not exist. If "Song" and "Song (1)" both exist, the result is
    ''' "Song (2)". Returns "" when all 10000 are taken, which GetNewProjectFolder reports to the
    ''' user.
    ''' </summary>
    Public Shared Function GetAvailableDirName(Folder As String) As String
        If IO.Directory.Exists(Folder) Then
            For i = 1 To 10000
                Dim NewPath = Folder & " (" & i & ")"
                If Not IO.Directory.Exists(NewPath) Then
                    Return NewPath
                End If
            Next

            Return ""
        End If

        Return Folder
    End Function

    ''' <summary>
    ''' True when Name can name a project folder; otherwise tells the user, under Caption, and
    ''' gives False.
    ''' </summary>
    Public Shared Function CheckProjectName(Name As String, Caption As String) As Boolean
        ' OrElse checks for empty text first, so IndexOfAny only runs on a non-empty name.
        If Name = "" OrElse Name.IndexOfAny(IO.Path.GetInvalidFileNameChars) >= 0 OrElse Name.Contains("\") Then
            MsgBox("Please type a name for the project (without \ / : * ? "" < > |)", MsgBoxStyle.Exclamation, Caption)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The folder for a new project Name in ParentFolder, as GetAvailableDirName gives it (an
    ''' existing folder of that name is never reused). "" after telling the user, under Caption,
    ''' when no numbered name is free.
    ''' </summary>
    Public Shared Function GetNewProjectFolder(ParentFolder As String, Name As String, Caption As String) As String
        ' Joins with a literal "\", so ParentFolder is expected without a trailing separator.
        Dim wFolder As String = GetAvailableDirName(ParentFolder & "\" & Name)
        If wFolder = "" Then MsgBox("No free folder for a project named " & Name, MsgBoxStyle.Exclamation, Caption)
        Return wFolder
    End Function

    ''' <summary>
    ''' Puts "-n" before the extension, so an existing "C:\a\take.wav" yields "C:\a\take-1.wav",
    ''' then "-2" and so on up to 1000 before it throws.
    ''' </summary>
    Public Shared Function GetFreeFilePath(DesiredFilePath As String) As String
        If Not IO.File.Exists(DesiredFilePath) Then Return DesiredFilePath

        Dim filename = IO.Path.GetFileNameWithoutExtension(DesiredFilePath)
        Dim dir = IO.Path.GetDirectoryName(DesiredFilePath)
        Dim ext = IO.Path.GetExtension(DesiredFilePath)

        For i = 1 To 1000
            Dim newPath = dir & "\" & filename & "-" & i & ext
            If Not IO.File.Exists(newPath) Then
                '---found--
                Return newPath
            End If
        Next

        Throw New Exception("Could not get free file for " & vbCrLf & DesiredFilePath)
    End Function

    ''' <summary>
    ''' Reads "s", "m:s" or "h:m:s". For example "1:30,5" gives 60 + 30.5 = 90.5, and "1:02:03"
    ''' gives 3723. Text with four or more parts returns -1.
    ''' </summary>
    Public Shared Function TextToSecs(Text As String) As Double
        Dim dot_parts = Split(Text, ":")

        If dot_parts.Count = 2 Then
            Dim Secs As Double

            ' Hour and minute parts go through CDbl, which follows the current culture and throws
            ' on non-numeric text. The seconds part uses Val after turning commas into dots, so it
            ' never throws and stops at the first character it cannot read ("12abc" gives 12).
            Secs = CDbl(dot_parts(0)) * 60
            Secs += Val(Replace(dot_parts(1), ",", "."))

            Return Secs
        ElseIf dot_parts.Count = 3 Then
            Dim Secs As Double

            Secs = CDbl(dot_parts(0)) * 3600
            Secs += CDbl(dot_parts(1)) * 60
            Secs += Val(Replace(dot_parts(2), ",", "."))

            Return Secs
        ElseIf dot_parts.Count = 1 Then
            Return Val(Replace(Text, ",", "."))
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Splits the time into whole hours, whole minutes, whole seconds and a fraction. For example
    ''' 3725.4567 rounds to 3725.457 and becomes "1:02:05.46", or "1:02:05.457" with HighPrecision.
    ''' The hour part appears only when it is non-zero or AlwaysShowHour is set.
    ''' </summary>
    Public Shared Function GetMinutesSecsCaption(TimeSecs As Double, AlwaysShowHour As Boolean, Optional HighPrecision As Boolean = False) As String
        Dim Result As String
        Dim Hours As Integer
        Dim Mins As Integer
        Dim SecsX As Double
        Dim MinsLeft As Double
        Dim SecsX2 As Double

        ' Rounding to milliseconds first keeps the fraction within the three digits that
        ' HighPrecision prints.
        TimeSecs = Math.Round(TimeSecs, 3)

        ' Int floors the value, so the minutes and seconds are the remainders after whole hours.
        Hours = Int(TimeSecs / 3600)
        Mins = Int((TimeSecs - (Hours * 3600)) / 60)
        SecsX = TimeSecs - ((Mins * 60) + (Hours * 3600))

        SecsX2 = SecsX - Int(SecsX)

        If Hours > 0 Then
            Result = Hours & ":"
        Else
            If AlwaysShowHour Then
                Result = "0:"
            Else
                Result = ""
            End If
        End If

        If HighPrecision Then
            Result = Result & Format(Int(Mins), "00") & Format(Int(SecsX), ":00") & Format(SecsX2, ".000")
        Else
            Result = Result & Format(Int(Mins), "00") & Format(Int(SecsX), ":00") & Format(SecsX2, ".00")
        End If
        ' Format writes the fraction with the culture's decimal separator; this turns a comma into
        ' a dot.
        Return Replace(Result, ",", ".")
    End Function

#Region "Util_KeyDetection"
    ''' <summary>
    ''' These read the physical state at the moment of the call, not at the time of any queued
    ''' event, so they also work outside input handlers.
    ''' </summary>
    Public Shared Function IsLButtonPressed() As Boolean
        If (GetAsyncKeyState(VK_LBUTTON) And &H8000) <> 0 Then
            Return True
        End If

        Return False
    End Function

    Public Shared Function IsShiftKeyPressed() As Boolean
        If (GetAsyncKeyState(VK_SHIFT) And &H8000) <> 0 Then
            Return True
        End If

        Return False
    End Function

    Public Shared Function IsCtrlKeyPressed() As Boolean
        If (GetAsyncKeyState(VK_CONTROL) And &H8000) <> 0 Then
            Return True
        End If

        Return False
    End Function
#End Region
    ''' <summary>
    ''' If minValue is above maxValue, a value below minValue still returns minValue, because that
    ''' test runs first. For example, FixBound(300, 0, 255) gives 255.
    ''' </summary>
    Public Shared Function FixBound(value As Double, minValue As Double, maxValue As Double) As Double
        If value < minValue Then
            Return minValue
        ElseIf value > maxValue Then
            Return maxValue
        Else
            Return value
        End If
    End Function

    Public Shared Function FixBound(value As Integer, minValue As Integer, maxValue As Integer) As Integer
        If value < minValue Then
            Return minValue
        ElseIf value > maxValue Then
            Return maxValue
        Else
            Return value
        End If
    End Function

    ''' <summary>
    ''' Trims the name, then replaces each reserved path character and each character whose Asc code
    ''' is outside 32..254 with a space, one for one. For example "a:b?.wav" becomes "a b .wav".
    ''' </summary>
    Public Shared Function FixFileName(filename As String) As String
        Dim Result As String
        Dim Text As String = Trim(filename)
        Dim Ch As String
        Result = ""

        For i = 1 To Len(Text)
            Ch = Mid$(Text, i, 1)

            If Asc(Ch) >= 32 And Asc(Ch) < 255 Then
                Select Case Ch
                    Case "\", "/", ":", "*", "?", "<", ">", "|", """"
                        Ch = " "
                End Select

            Else
                'Not mostrable
                Ch = " "
            End If

            Result = Result & Ch
        Next

        Return Result
    End Function

    ''' <summary>
    ''' The writer is closed on both paths, so the file is released after a failure. Any exception,
    ''' including a Nothing Obj, gives False; a partly written file may be left behind.
    ''' </summary>
    Public Shared Function SerializeOBJ_ToFile(FilePath As String, Obj As Object) As Boolean
        Dim writer As XmlWriter = Nothing

        Try
            Dim settings As XmlWriterSettings = New XmlWriterSettings
            settings.Indent = True

            writer = XmlWriter.Create(FilePath, settings)

            Dim x As XmlSerializer = New XmlSerializer(Obj.GetType)
            x.Serialize(writer, Obj)

            writer.Close()

            Return True
        Catch ex As Exception
            If writer IsNot Nothing Then writer.Close()

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Obj must already hold an instance of the target type, because its runtime type chooses the
    ''' serializer. On success it is replaced by the loaded object. A missing file, bad XML or a
    ''' Nothing Obj gives False and leaves Obj unchanged.
    ''' </summary>
    Public Shared Function DeSerializeOBJ_FromFile(FilePath As String, ByRef Obj As Object) As Boolean
        If IO.File.Exists(FilePath) Then
            Try
                Using reader As XmlReader = XmlReader.Create(FilePath)
                    Dim x As XmlSerializer = New XmlSerializer(Obj.GetType)
                    Obj = x.Deserialize(reader)
                End Using

                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Any button other than left, such as middle or right, maps to RButton. Shift is checked
    ''' before Ctrl, so with both held down only the Shift flag is added. The modifiers come from
    ''' the key state when this runs, not from the original click.
    ''' </summary>
    Public Shared Sub ConvertObj(src As MouseEventArgs, ByRef [out] As KeyEventArgs)
        Dim key As Keys

        If src.Button = MouseButtons.Left Then
            key = Keys.LButton
        Else
            key = Keys.RButton
        End If

        If Util.IsShiftKeyPressed() Then
            key += Keys.Shift
        ElseIf Util.IsCtrlKeyPressed() Then
            key += Keys.Control
        End If

        [out] = New KeyEventArgs(key)
    End Sub

    ''' <summary>
    ''' Factor is the weight of color1 after clamping to 0..1. With Factor 0.25, red channels of 200
    ''' and 0 give 50. The result is always opaque, whatever the input alphas.
    ''' </summary>
    Public Shared Function MergeColors(color1 As Color, color2 As Color, Factor As Double) As Color
        Factor = FixBound(Factor, 0, 1)

        Dim w1 = Factor
        Dim w2 = 1 - Factor

        ' CInt rounds halves to even, for example 127.5 to 128 and 126.5 to 126.
        Return Color.FromArgb(255,
                              FixBound(CInt(color1.R * w1 + color2.R * w2), 0, 255),
                              FixBound(CInt(color1.G * w1 + color2.G * w2), 0, 255),
                              FixBound(CInt(color1.B * w1 + color2.B * w2), 0, 255))
    End Function

    ''' <summary>
    ''' A negative AddValue darkens. Each channel is clamped separately, so strong values change the
    ''' hue, and alpha is kept.
    ''' </summary>
    Public Shared Function ColorBrightness(Color As Color, AddValue As Integer) As Color
        Return AddRGB(Color, AddValue, AddValue, AddValue)
    End Function

    Public Shared Function AddRGB(color As Color, addR As Integer, addG As Integer, addB As Integer) As Color
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        r = FixBound(color.R + addR, 0, 255)
        g = FixBound(color.G + addG, 0, 255)
        b = FixBound(color.B + addB, 0, 255)

        Return System.Drawing.Color.FromArgb(CInt(color.A), r, g, b)
    End Function

    ''' <summary>
    ''' Moves each channel toward the three-channel average by Percentage, used as a fraction. For
    ''' (200,100,0) the average is 100, so 0.5 gives (150,100,50), 1 gives a full grey and 0 leaves
    ''' the colour unchanged. Alpha is kept.
    ''' </summary>
    Public Shared Function ColorToGrey(color As Color, [Percentage] As Double) As Color
        Dim r As Integer = CInt(color.R)
        Dim g As Integer = CInt(color.G)
        Dim b As Integer = CInt(color.B)

        Dim avg As Integer = CInt((r + g + b) / 3)

        Dim rPart As Integer = r - avg
        Dim gPart As Integer = g - avg
        Dim bPart As Integer = b - avg

        Return System.Drawing.Color.FromArgb(CInt(color.A), CInt(FixBound(r - rPart * Percentage, 0, 255)), CInt(FixBound(g - gPart * Percentage, 0, 255)), CInt(FixBound(b - bPart * Percentage, 0, 255)))
    End Function

    Public Class ListFindNearestItem
        ''' <summary>
        ''' Returns the index of the value closest to SearchValue, or -1 for an empty list. The
        ''' strict &lt; keeps the first of equally close items. For {10,20,30} and 24 the result is
        ''' 1.
        ''' </summary>
        Public Shared Function FindNearestInteger(wList As List(Of Integer), SearchValue As Integer) As Integer
            Dim SmallerDif, CurDif As Integer
            Dim SmallerIndex As Integer = -1

            For i = 0 To wList.Count - 1
                CurDif = Math.Abs(SearchValue - wList(i))

                If SmallerIndex = -1 OrElse CurDif < SmallerDif Then
                    SmallerDif = CurDif
                    SmallerIndex = i
                End If
            Next

            Return SmallerIndex
        End Function

        ''' <summary>
        ''' Works the same way as FindNearestInteger for Double lists, with the same tie rule and
        ''' the same -1 for an empty list.
        ''' </summary>
        Public Shared Function FindNearestDouble(wList As List(Of Double), SearchValue As Double) As Integer
            Dim SmallerDif, CurDif As Double
            Dim SmallerIndex As Integer = -1

            For i = 0 To wList.Count - 1
                CurDif = Math.Abs(SearchValue - wList(i))

                If SmallerIndex = -1 OrElse CurDif < SmallerDif Then
                    SmallerDif = CurDif
                    SmallerIndex = i
                End If
            Next

            Return SmallerIndex
        End Function
    End Class

    ''' <summary>
    ''' Pairs a numeric ID with text; ToString gives "ID Tag", for example "5 " when Tag is Nothing.
    ''' </summary>
    Public Class IDwithTag
        Public ID As Long
        Public Tag As String

        Sub New()
        End Sub

        Sub New(ID As Long)
            Me.ID = ID
        End Sub

        Sub New(ID As Long, Tag As String)
            Me.ID = ID
            Me.Tag = Tag
        End Sub

        Public Overrides Function ToString() As String
            Return ID & " " & Tag
        End Function
    End Class

    ''' <summary>
    ''' ToString returns only Text, so WinForms list controls show Text while Tag travels with the
    ''' item.
    ''' </summary>
    Public Class StringWithTag
        Public Text As String
        Public Tag As String

        Sub New()

        End Sub

        Sub New(ByVal Text As String)
            Me.Text = Text
        End Sub

        Sub New(ByVal Text As String, ByVal Tag As String)
            Me.Text = Text
            Me.Tag = Tag
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Generic form of StringWithTag with a Tag of any type; only Text is displayed.
    ''' </summary>
    Public Class StringWithTag(Of TagType)
        Public Text As String
        Public Tag As TagType

        Sub New()

        End Sub

        Sub New(ByVal Text As String)
            Me.Text = Text
        End Sub

        Sub New(ByVal Text As String, ByVal Tag As TagType)
            Me.Text = Text
            Me.Tag = Tag
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' Inherits the string Text and Tag and adds a typed Tag2. The constructors set the inherited
    ''' fields directly after the base parameterless constructor runs.
    ''' </summary>
    Public Class StringWithTag_EX1(Of itemType)
        Inherits StringWithTag
        Public Tag2 As itemType

        Sub New()
        End Sub

        Sub New(ByVal Text As String)
            Me.Text = Text
        End Sub

        Sub New(ByVal Text As String, ByVal Tag As String)
            Me.Text = Text
            Me.Tag = Tag
        End Sub

        Sub New(ByVal Text As String, ByVal Tag As String, ByVal Tag2 As itemType)
            Me.Text = Text
            Me.Tag = Tag
            Me.Tag2 = Tag2
        End Sub
    End Class

    ''' <summary>
    ''' FilesResult is never cleared by GetFiles, so repeated calls append to the earlier results,
    ''' whereas DirList is reset on each call.
    ''' </summary>
    Public Class GetFilesClass
        Public FilesResult As New List(Of String)
        Private DirList As New List(Of String)

        Public Sub GetFiles(DirPath As String, Extension As String())
            DirList.Clear()

            ' Subfolders are gathered first and the root is added last, so the root's files come
            ' after those of all its subfolders.
            GetFolders(DirPath)
            DirList.Add(DirPath)

            Dim List As ReadOnlyCollection(Of String)

            For Each item In DirList
                ' Each pattern is searched on its own, so a file that matches two patterns is
                ' added twice. A folder that cannot be read is skipped.
                For i As Integer = Extension.GetLowerBound(0) To Extension.GetUpperBound(0)
                    Try
                        List = My.Computer.FileSystem.GetFiles(item, FileIO.SearchOption.SearchTopLevelOnly, Extension(i))
                    Catch ex As Exception
                        List = Nothing
                    End Try

                    If List IsNot Nothing Then
                        For Each Found In List
                            FilesResult.Add(Found)
                        Next
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Depth-first: each folder is added before its own subfolders. A folder whose listing
        ''' throws, for example because access is denied, is dropped together with everything below
        ''' it.
        ''' </summary>
        Private Sub GetFolders(wPath As String)
            Dim c As ReadOnlyCollection(Of String)

            Try
                c = FileIO.FileSystem.GetDirectories(wPath)
            Catch ex As Exception
                Return
            End Try

            For Each path In c
                DirList.Add(path)
                GetFolders(path)
            Next
        End Sub
    End Class

End Class

Public Class Util_ThreadMessage
    Private ThreadLock As New Object
    ''' <summary>
    ''' Non-generic LIFO stack; every access holds ThreadLock.
    ''' </summary>
    Private wStack As New Stack

    Public Sub SetMessage(Message As String, MessageType As MessageTypeEnum)
        SyncLock ThreadLock
            Dim msg As New MessageClass

            msg.wMessage = Message
            msg.wMessageType = MessageType

            wStack.Push(msg)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Pops the newest messages first and discards Normal ones until it reaches a MustRead message,
    ''' which it returns at once, leaving older entries in place. With no MustRead it empties the
    ''' stack and returns the oldest Normal message. For the pushes N1, N2, M1, N3 the first call
    ''' drops N3 and returns M1; the next call drops N2 and returns N1. An empty stack gives "".
    ''' </summary>
    Public Function GetMessage() As String
        Dim msg As MessageClass

        SyncLock ThreadLock
            While wStack.Count > 0

                msg = wStack.Pop

                If msg.wMessageType = MessageTypeEnum.Normal Then
                    If wStack.Count = 0 Then
                        Return msg.wMessage
                    End If
                Else
                    Return msg.wMessage
                End If
            End While

            Return ""
        End SyncLock
    End Function

    Private Class MessageClass
        Public wMessageType As MessageTypeEnum
        Public wMessage As String
    End Class

    Public Enum MessageTypeEnum As Integer
        Normal
        MustRead
    End Enum
End Class

Public Class Vsts
    ''' <summary>
    ''' Shared list of plugin records; the VstInfo ordering is by folder and display name.
    ''' </summary>
    Public Shared VSTList As New List(Of VstInfo)

    Public Class VstInfo
        Implements IComparable(Of VstInfo)

        Public VstINFO As VSTFx.VST_INFO_Class
        Public Path As String
        Public FileSize As Integer
        Public Valid As Boolean
        Public RelativeFolderPath As String
        Public SettingsPath As String
        Public Enabled As Boolean
        Public CustomName As String
        Public NonCompatible As Boolean

        ''' <summary>
        ''' Compares the first three characters of VstINFO.dllPath, ignoring case, with "gf\" and
        ''' "gf:". Any exception, such as VstINFO being Nothing, gives False.
        ''' </summary>
        Public ReadOnly Property IsGFSoftwareEffect As Boolean
            Get
                Try
                    Select Case LCase(Left(VstINFO.dllPath, 3))
                        Case "gf\", "gf:"
                            Return True
                    End Select
                Catch ex As Exception
                End Try

                Return False
            End Get
        End Property

        ''' <summary>
        ''' A non-empty CustomName wins; otherwise the effect name is used, or the file name of Path
        ''' when there is no VstINFO.
        ''' </summary>
        Public ReadOnly Property DisplayName As String
            Get
                If CustomName <> "" Then
                    Return CustomName
                Else
                    If VstINFO Is Nothing Then Return IO.Path.GetFileName(Path)
                    Return VstINFO.effectName
                End If
            End Get
        End Property

        Public ReadOnly Property MenuPath As String
            Get
                ' This prefix test reads Path and is case-sensitive, unlike IsGFSoftwareEffect,
                ' which reads dllPath and ignores case. Matching entries use RelativeFolderPath as
                ' it is; all others go under "VSTs\".
                If Left(Path, 3) <> "GF\" Then
                    Return "VSTs\" & RelativeFolderPath
                Else
                    Return RelativeFolderPath
                End If
            End Get
        End Property

        ''' <summary>
        ''' Orders by "folder\display name" using the string's culture-aware CompareTo, so
        ''' "Delay\Echo" sorts before "Delay\Reverb" and entries in the same folder group together.
        ''' </summary>
        Public Function CompareTo(other As VstInfo) As Integer Implements IComparable(Of VstInfo).CompareTo
            Dim a As String = Me.RelativeFolderPath & "\" & Me.DisplayName
            Dim b As String = other.RelativeFolderPath & "\" & other.DisplayName
            Return a.CompareTo(b)
        End Function
    End Class
End Class

''' <summary>
''' The nested option and result objects are created with the instance, so none of them is Nothing
''' after construction.
''' </summary>
Public Class vtParameters
    Public Mode As ModeEnum
    Public FileVersion As String = "1.0"
    Public ExtractOptions As New ExtractOptionsClass
    Public EncodeOptions As New EncodeOptionsClass
    Public Result As New ResultClass

    Public Class ExtractOptionsClass
        Public SourceVideo As String
        Public SnapshotsFolder As String
        Public OutputAudioFile As String
        Public FrameIntervalSecs As Double
        Public SnapFilesPrefix As String
        Public ExtractAudioOnly As Boolean
        Public StartWhenLoaded As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public CloseWhenFinished As Boolean
    End Class

    Public Class EncodeOptionsClass
        Public SourceVideo As String
        Public SourceAudio As String
        Public OutputFile As String
        Public GetBitrateFromSource As Boolean
        Public ReadOnlyTextBoxes As Boolean
        Public BrowseOutputFileOnLoad As Boolean
        Public StartWhenLoaded As Boolean
        Public CloseWhenFinished As Boolean
        Public OptionPlayVideoFile As Boolean

        Public WMF_VideoKbps As Integer
        Public WMF_AudioBytesPerSec As Integer
    End Class

    Public Class ResultClass
        ''' <summary>
        ''' Starts at -1, so a result that is never filled in keeps -1.
        ''' </summary>
        Public ExitCode As Integer = -1
        Public ExitString As String
        Public ExtraInfo As String
        Public TotalSnaps As Integer
        Public OptionPlayVideoFile As Boolean
    End Class

    Public Enum ModeEnum As Integer
        Extract
        Encode
    End Enum
End Class

''' <summary>
''' Project is typed as Object, so implementers accept any project type; the two checkbox properties
''' carry the dialog's choices.
''' </summary>
Public Interface ifrmAddAudioFile
    Property File As String
    Property Project As Object
    Property CurPosition As Double
    Function ShowDialog(Owner As Form) As System.Windows.Forms.DialogResult

    Property Checkbox1_Checked As Boolean
    Property Checkbox2_Checked As Boolean
End Interface
