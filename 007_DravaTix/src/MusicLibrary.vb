' Keeps a library of audio files found under chosen scan folders and reads their tags through a
' native tags library opened on a BASS stream. SetScanDirs builds a folder list with no duplicates
' or nested folders. ScanNewFiles drops entries whose files are gone, finds new files by extension
' and adds them with their tags, raising progress events along the way. SaveToFile and
' LoadFromFile persist the collection with BinaryFormatter, and a binder limits which types can be
' read back. LibChanged decides whether a save happens, ScanCompleted turns later scans into a
' bare end event, and small helpers format captions and scale list columns.
Imports System.IO

Public Module MusicLibraryModule
    Public Structure AudioLibraryFile_Struct
        Public FilePath As String
        Public Title As String
        Public Artist As String
        Public Album As String
        Public Genre As String
        Public Year As String
        Public Comment As String
        Public TrackNumber As String
        Public Composer As String
        Public Copyright As String

        Public DefaultProjectName As String '---used in converting from ver 1.x
    End Structure
End Module

#Region "MusicLibrary (old)"

Public Class MusicLibraryClass
    Private Const SaveFileVersion As String = "01"
    Private Const SaveFileHeader As String = "FileList"
    ''' <summary>
    ''' Holds MusicLibraryFileHolder items keyed by the lowercased file path, and ScanNewFiles
    ''' relies on that key for its lookups.
    ''' </summary>
    Public AudioFilesList As New Collection
    Public ScanDirs As New List(Of String)

    Public Event StartNewFilesScan(ByVal FilesCount As Integer)
    Public Event UpdateFilesScan(ByVal CurFileCount As Integer)
    Public Event EndFilesScan()
    ''' <summary>
    ''' Checked after each new file is added, so another thread can cut the add loop short.
    ''' </summary>
    Public EndScanThread As Boolean
    ''' <summary>
    ''' Set at the end of ScanNewFiles; once true, later calls only raise EndFilesScan, and nothing
    ''' here sets it back.
    ''' </summary>
    Public ScanCompleted As Boolean = False
    ''' <summary>
    ''' Set by every add, remove and clear; SaveToFile writes nothing while it is false, and nothing
    ''' here clears it after a save.
    ''' </summary>
    Public LibChanged As Boolean

    '------------------------------
    '---Used by Search Thread
    '------------------------------
    Public Function GetScanDirsString() As String
        ' Each folder gets a leading "|", so {"C:\A","D:\B"} becomes "|C:\A|D:\B"; SetScanDirs
        ' skips the empty first part when it splits this back.
        Dim Result As String = ""
        For Each Path As String In ScanDirs
            Result &= "|" & Path
        Next

        Return Result
    End Function
    Public Sub SetScanDirs(ByVal wPaths As String)
        ' An empty string leaves the current list untouched instead of clearing it.
        If wPaths <> "" Then
            ScanDirs.Clear()
            Dim parts() As String = Split(wPaths, "|")
            ' Sorting puts a parent before its subfolders ("C:\Music" before "C:\Music\Rock"), so
            ' utilAddFolder sees the parent first and drops the child.
            Array.Sort(parts)
            For Each Path As String In parts
                If Path <> "" Then
                    utilAddFolder(Path)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rejects a path equal to a stored folder, ignoring case, or lying inside one; only the local
    ''' loop copy gets the trailing "\", and the stored entry is unchanged.
    ''' </summary>
    Private Sub utilAddFolder(ByVal path As String)
        Dim wLen As Integer
        wLen = Len(path)

        For Each FolderStruct As String In ScanDirs
            If StrComp(FolderStruct, path, vbTextCompare) = 0 Then
                Exit Sub
            Else
                ' The trailing separator stops "C:\Music" from covering "C:\Music2": "C:\Music\"
                ' differs from "C:\Music2", the first nine characters of the candidate.
                FolderStruct &= "\"
                If wLen > Len(FolderStruct) Then
                    If StrComp(FolderStruct, Left(path, Len(FolderStruct)), vbTextCompare) = 0 Then Exit Sub
                End If
            End If
        Next

        ScanDirs.Add(path)
    End Sub

    Public Sub ClearAllFiles()
        ' Marking the library changed makes the next SaveToFile write the now empty list.
        AudioFilesList.Clear()
        LibChanged = True
    End Sub

    Public Sub ScanNewFiles(ByVal CallDoEvents As Boolean)
        Dim wList As List(Of String)
        Dim flagFound As Boolean
        Dim wAddCollection, wRemoveCollection As Collection
        Dim wDir As String

        ' Only the first call does any work; every later call just signals the end.
        If ScanCompleted Then
            RaiseEvent EndFilesScan()
            Exit Sub
        End If

        Dim curCount, TotalCount, wNextUpdateAt As Integer

        '------------------------------------------------
        '---Remove files that no longer exist
        '------------------------------------------------
        wRemoveCollection = New Collection
        ' Missing paths are gathered first and removed in a second loop, so the collection is not
        ' changed while it is being enumerated.
        For Each wStruct As MusicLibraryFileHolder In AudioFilesList
            If Not My.Computer.FileSystem.FileExists(wStruct.FilePath) Then wRemoveCollection.Add(wStruct.FilePath)
        Next

        For Each Path As String In wRemoveCollection
            ' Collection keys compare without regard to case, so the original-case path finds the
            ' lowercased key.
            AudioFilesList.Remove(Path)
            LibChanged = True
        Next

        '--------------------------------------------------
        '---check for new files
        '--------------------------------------------------
        RaiseEvent StartNewFilesScan(0)
        wAddCollection = New Collection
        For Each wDir In ScanDirs
            wList = Util_ScanForAudioFiles(wDir)
            For Each Path As String In wList
                flagFound = False
                If AudioFilesList.Contains(LCase(Path)) = True Then
                    flagFound = True
                End If
                If Not flagFound Then
                    wAddCollection.Add(Path)
                End If
            Next
        Next

        '--------------------------------------------------
        '---add new files
        '--------------------------------------------------
        If wAddCollection.Count > 0 Then
            curCount = 0
            RaiseEvent StartNewFilesScan(wAddCollection.Count)
            For Each Path As String In wAddCollection
                ' A file whose tags cannot be read is skipped silently but still counts toward
                ' progress.
                Try
                    Dim myTag As New TagReaderClass(Path)

                    Dim wAudioFileInfo As New MusicLibraryFileHolder
                    wAudioFileInfo.Album = myTag.Album
                    wAudioFileInfo.Artist = myTag.Artist
                    wAudioFileInfo.Comment = myTag.Comment
                    wAudioFileInfo.Composer = myTag.Composer
                    wAudioFileInfo.Copyright = myTag.Copyright
                    wAudioFileInfo.FilePath = Path
                    wAudioFileInfo.Title = myTag.Title
                    wAudioFileInfo.TrackNumber = myTag.TrackNumber
                    wAudioFileInfo.Year = myTag.Year

                    Try
                        ' Add throws on a duplicate key; that error is swallowed and the existing
                        ' entry is kept.
                        AudioFilesList.Add(wAudioFileInfo, LCase(Path))
                        LibChanged = True
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try

                curCount += 1
                RaiseEvent UpdateFilesScan(curCount)
                ' A cancelled scan still raises EndFilesScan and sets ScanCompleted, so the next
                ' call does not resume it.
                If EndScanThread Then
                    Exit For
                End If
                ' With CallDoEvents, every fifth file pumps pending UI messages and sleeps 10 ms,
                ' keeping a window responsive when the scan runs on the UI thread.
                If (curCount Mod 5) = 0 Then
                    If CallDoEvents Then
                        Application.DoEvents()
                        Threading.Thread.Sleep(10)
                    End If
                End If
            Next
        End If

        RaiseEvent EndFilesScan()
        ScanCompleted = True
    End Sub
    ''' <summary>
    ''' Runs one GetFiles pass per extension pattern and appends each pass's FilesResult in pattern
    ''' order.
    ''' </summary>
    Private Function Util_ScanForAudioFiles(ByVal Path As String) As List(Of String)
        Dim wGetFiles As New GetFilesClass
        Dim wFiles() As String = {"*.wma", "*.mp3", "*.ogg", "*.wav", "*.flac", "*.m4a"}
        Dim I As Integer
        Dim File As String
        Dim wlist As New List(Of String)
        For I = 0 To wFiles.Length - 1
            wGetFiles.GetFiles(Path, wFiles(I))
            For Each File In wGetFiles.FilesResult
                wlist.Add(File)
            Next
        Next

        Return wlist
    End Function

    ''' <summary>
    ''' FilePath carries a "*" that is replaced by a counter, and the first name not yet on disk is
    ''' used; with "lib*.dat", StartCounter 3 and lib3.dat present, lib4.dat is written. If all
    ''' names up to 10000 exist, FilePath stays as given.
    ''' </summary>
    Public Sub SaveToFile(ByVal FilePath As String, ByVal StartCounter As Integer)
        Dim Counter As Integer
        Dim NewFilePath As String

        If Not LibChanged Then Exit Sub

        For Counter = StartCounter To 10000
            NewFilePath = Replace(FilePath, "*", Counter)
            If Not IO.File.Exists(NewFilePath) Then
                FilePath = NewFilePath
                Exit For
            End If
        Next

        ' Locking on the collection keeps other code that locks the same object from running
        ' during serialization; any write error is swallowed and LibChanged stays true.
        SyncLock AudioFilesList

            Try
                Dim binary_formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim stream As New System.IO.FileStream(FilePath, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.None)

                binary_formatter.Serialize(stream, AudioFilesList)
                stream.Close()
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds a string one Chr per byte; an index past the array ends the loop quietly and returns
    ''' what was built so far.
    ''' </summary>
    Private Function util_ByteArrayToString(ByRef wArray() As Byte, ByVal StartPos As Integer, ByVal Lengh As Integer) As String
        Dim Result As String = ""
        Dim I As Integer

        Try
            For I = StartPos To (StartPos + Lengh - 1)
                Result &= Chr(wArray(I))
            Next
        Catch ex As Exception

        End Try

        Return Result
    End Function

    Public Function LoadFromFile(ByVal FilePath As String, ByVal dynamicPath As Boolean, ByVal Counter As Integer) As Boolean
        Dim binary_formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim stream As IO.FileStream
        Dim Result As Boolean

        Dim wFileName, newPath As String
        ' With dynamicPath, the file name is a wildcard pattern such as the numbered names
        ' SaveToFile creates; the newest match by last write time is loaded and the others are
        ' deleted.
        If dynamicPath Then
            Dim wPath As String = IO.Path.GetDirectoryName(FilePath)
            wFileName = IO.Path.GetFileName(FilePath)
            ' A missing folder returns False before any file is touched.
            If Not IO.Directory.Exists(wPath) Then Return False
            Dim wFiles As String() = IO.Directory.GetFiles(wPath, wFileName)
            Dim wDate As DateTime

            newPath = ""
            ' This is the earliest DateTime, so any real file time beats it; if nothing matches,
            ' newPath stays empty, opening it fails and the method returns False.
            wDate = Date.FromBinary(0)
            For Each fn As String In wFiles
                Dim tempDate As DateTime = System.IO.File.GetLastWriteTime(fn)
                If tempDate > wDate Then
                    wDate = tempDate
                    newPath = fn
                End If
            Next

            For Each fn As String In wFiles
                If Not fn = newPath Then
                    Try
                        ' The attributes are reset to Normal first so that read-only copies can be
                        ' deleted too; a failed delete is ignored.
                        System.IO.File.SetAttributes(fn, System.IO.FileAttributes.Normal)
                        IO.File.Delete(fn)
                    Catch ex As Exception

                    End Try
                End If
            Next

            FilePath = newPath
        Else
            If Not IO.File.Exists(FilePath) Then
                Return False
            End If
        End If
        ' From here on only a failed deserialization turns the result False; a failed open returns
        ' False directly.
        Result = True

        binary_formatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        ' The binder rejects any type outside its short list, and the exception that follows lands
        ' in the catch below.
        binary_formatter.Binder = New LibraryFileBinder
        Try
            stream = New System.IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
        Catch ex As Exception
            Return False
        End Try

        Try
            ' If this throws, AudioFilesList keeps its earlier contents and the method returns
            ' False.
            AudioFilesList = CType(binary_formatter.Deserialize(stream), Collection)
        Catch ex As Exception
            Result = False
        End Try

        Try
            For Each wObj As Object In AudioFilesList
                ' One element of the wrong type empties the whole list instead of filtering it,
                ' and the method still returns True.
                If Not TypeOf wObj Is MusicLibraryFileHolder Then
                    AudioFilesList.Clear()
                    Exit For
                End If
            Next
        Catch ex As Exception
            AudioFilesList.Clear()
        End Try
        stream.Close()

        Return Result
    End Function

    ''' <summary>
    ''' Accepts Collection and MusicLibraryFileHolder when both the full type name and the
    ''' assembly's simple name match, so version differences are ignored. It also accepts any
    ''' System.Globalization type from the assembly that defines Object, and throws
    ''' SerializationException for everything else.
    ''' </summary>
    Private NotInheritable Class LibraryFileBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim wName As String = New System.Reflection.AssemblyName(assemblyName).Name
            For Each wType As Type In New Type() {GetType(Collection), GetType(MusicLibraryFileHolder)}
                If typeName = wType.FullName AndAlso wName = wType.Assembly.GetName().Name Then Return wType
            Next
            If wName = GetType(Object).Assembly.GetName().Name AndAlso typeName.StartsWith("System.Globalization.", StringComparison.Ordinal) Then
                Dim wGlobType As Type = GetType(Object).Assembly.GetType(typeName, False)
                If wGlobType IsNot Nothing Then Return wGlobType
            End If
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in library file: " & typeName)
        End Function
    End Class

End Class

''' <summary>
''' Saved files store these public fields by name through BinaryFormatter, so renaming or removing
''' one changes the format that existing library files are read with.
''' </summary>
<Serializable()> _
Public Class MusicLibraryFileHolder
    Public FilePath As String
    Public Title As String
    Public Artist As String
    Public Album As String
    Public Genre As String
    Public Year As String
    Public Comment As String
    Public TrackNumber As String
    Public Composer As String
    Public Copyright As String
End Class


''' <summary>
''' Reads all tags in its constructor and keeps them as read-only fields; if the file cannot be
''' opened as a stream, Title and Artist stay "Unknown" and the rest stay empty.
''' </summary>
Public Class TagReaderClass
    Public ReadOnly Title As String = "Unknown"
    Public ReadOnly Artist As String = "Unknown"
    Public ReadOnly Album As String = ""
    Public ReadOnly Genre As String = ""
    Public ReadOnly Year As String = ""
    Public ReadOnly Comment As String = ""
    Public ReadOnly TrackNumber As String = ""
    Public ReadOnly Composer As String = ""
    Public ReadOnly Copyright As String = ""

    ''' <summary>
    ''' The BASS stream handle, valid only while the constructor runs and freed at its end.
    ''' </summary>
    Private wStream As Integer

    Public Declare Function TAGS_Read Lib "tags.dll" (ByVal handle As Integer, ByVal fmt As String) As IntPtr
    Public Declare Function TAGS_GetLastErrorDesc Lib "tags.dll" () As Integer
    Public Declare Function TAGS_GetVersion Lib "tags.dll" () As Integer

    ''' <summary>
    ''' Shared by all instances because the constructor changes the process-wide current directory,
    ''' so two readers must not interleave.
    ''' </summary>
    Public Shared ThreadLock As Object = New Object

    Public Sub New(ByVal FilePath As String)
        SyncLock ThreadLock
            Dim dllPath As String = GlobalDefinitions.Util.GetAbsolutePath(GlobalDefinitions.GlobalSettings.DLLPath, False)
            ' A 4-byte IntPtr means a 32-bit process, so the x86 native folder is used; otherwise
            ' the x64 folder is used.
            If IntPtr.Size = 4 Then
                dllPath &= "\x86"
            Else
                dllPath &= "\x64"
            End If
            ' Windows searches the current directory when it loads tags.dll, so it is pointed at
            ' the folder that matches the process bitness.
            My.Computer.FileSystem.CurrentDirectory = dllPath

            wStream = AudioEngine.Bass.BassModule.BASS_StreamCreateFileEX(0, FilePath, 0, 0, 2097152)

            If wStream <> 0 Then
                Title = GetTag("%IFV1(%TITL,%TITL)")
                Artist = GetTag("%IFV1(%ARTI,%ARTI)")
                ' Tags with neither title nor artist fall back to the file name split on "-".
                ' "Artist - Song" gives Title " Song" and Artist "Artist ", spaces kept, and
                ' "A-B-C" gives Title "C" and Artist "B".
                If Trim(Title) = "" AndAlso Trim(Artist) = "" Then
                    Dim parts() As String = Split(IO.Path.GetFileNameWithoutExtension(FilePath), "-")
                    If parts.Count > 1 Then
                        Title = parts(parts.Count - 1)
                        Artist = parts(parts.Count - 2)
                    Else
                        ' With no dash, the whole file name becomes the title and the artist is
                        ' "-".
                        Title = parts(0)
                        Artist = "-"
                    End If
                Else
                    ' When only one of the two tags is present, the missing one gets a placeholder
                    ' instead of a name guessed from the file.
                    If Trim(Title) = "" Then Title = "-"
                    If Trim(Artist) = "" Then Artist = "No artist"
                End If

                Album = GetTag("%ALBM")
                Genre = GetTag("%GNRE")
                Year = GetTag("%YEAR")
                Comment = GetTag("%CMNT")
                TrackNumber = GetTag("%TRCK")
                Composer = GetTag("%COMP")
                Copyright = GetTag("%COPY")

                My.Computer.FileSystem.CurrentDirectory = dllPath
                AudioEngine.Bass.BassModule.BASS_StreamFree(wStream)
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' TAGS_Read returns the string's address, and zero yields an empty string.
    ''' </summary>
    Private Function GetTag(ByVal Tag As String) As String
        Dim wStr As IntPtr
        Dim wPtr As IntPtr
        Dim Result As String
        wStr = TAGS_Read(wStream, Tag)
        If wStr <> IntPtr.Zero Then
            wPtr = wStr
            ' PtrToStringAnsi copies up to the first null byte and decodes it with the system ANSI
            ' code page.
            Result = Runtime.InteropServices.Marshal.PtrToStringAnsi(wPtr)
            Return Result
        Else
            Return ""
        End If
    End Function
End Class

Public Class Util2
    ''' <summary>
    ''' Values of 1000 or more are shown in kilohertz with up to two decimals, so 2500 gives "2.5
    ''' KHz" and 440 gives "440 Hz"; CStr follows the current culture's decimal separator.
    ''' </summary>
    Public Shared Function GetFreqCaption(ByVal Freq As Integer) As String
        If Freq >= 1000 Then
            Return CStr(Math.Round(Freq / 1000, 2)) & " KHz"
        Else
            Return CStr(Freq) & " Hz"
        End If
    End Function
    ''' <summary>
    ''' Only positive values get a "+" sign, so 3 gives "+3.0 dB", 0 gives "0.0 dB" and -6 gives
    ''' "-6.0 dB".
    ''' </summary>
    Public Shared Function GetdBCaption(ByVal value_dB As Double) As String
        Dim wAdd As String = ""
        If value_dB > 0 Then wAdd = "+"
        Return wAdd & Format(value_dB, "#0.0") & " dB"
    End Function
End Class

Public Class UtilControls
    ''' <summary>
    ''' Each column's current width is passed through BriteRel.DPI.ScaleX, so calling this twice on
    ''' the same ListView scales the widths twice.
    ''' </summary>
    Public Shared Sub UpdateListViewByDPI(ByVal ctrl As ListView)
        If ctrl.Columns.Count > 0 Then
            For I As Integer = 0 To ctrl.Columns.Count - 1 Step 1
                ctrl.Columns(I).Width = BriteRel.DPI.ScaleX(ctrl.Columns(I).Width)
            Next
        End If
    End Sub
End Class
#End Region
