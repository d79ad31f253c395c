' Holds one open project: its audio and MIDI channels, tempo and signature lists, markers,
' snapshot cache and the helper objects built around it. It also drives the project's audio engine
' through idle, play and record runs. Helper objects are given the project in their constructors
' and raise its events through the public RaiseEvent_ wrappers, so interface code can listen on
' this class alone. Activate must run before the engine is used, because it binds the tempo list
' and points the shared clipboard and clip effects pool at this project. Playback starts through
' pvStartEngine, and a timer then moves the cursor from the engine's sample position. StopPlayback
' stops recording, frees the engine and turns recorded takes into audio events, grouped into undo
' entries per take.
Imports AudioEngine
Imports GlobalDefinitions

Imports System.Threading
Imports System.Threading.Timer
Imports System.Xml

Imports VSTManager


Public Class ProjectClass
    Implements IDisposable

    ''' <summary>
    ''' Snapshots already generated in this session. Util_GetWaveFormSnapshot reuses an entry while
    ''' its source file's last write time is unchanged and replaces it otherwise.
    ''' </summary>
    Public WaveFormSnapshotCache As New List(Of WaveSnapshot)


    ''' <summary>
    ''' Pairs a channel window with the channel ID it was opened for. Entries are added by
    ''' AddChannelFormToList and dropped when the window closes.
    ''' </summary>
    Private Class ChannelFormsClass
        Public wForm As Form
        Public ChannelID As Long
    End Class
    ''' <summary>
    ''' Shared across all instances, so each project built in the process gets the next number,
    ''' starting at 1.
    ''' </summary>
    Private Shared ProjectIDCounter As Integer = 1
    Public ProjectID As Integer

    Private ChannelForms As New List(Of ChannelFormsClass)

    Public ClipFXPool As New ClipFXPool_Class 'AudioEngine

    ''' <summary>
    ''' The helpers below are given this project in their constructors; WithEvents lets this class
    ''' handle their events with Handles clauses.
    ''' </summary>
    Public WithEvents ChannelsLink As New Project_ChannelsLink(Me)  'Project
    Public WithEvents VSTi As New VstInstruments(Me) 'VSTManager
    Public WithEvents Edit As New EditClass(Me) 'Project
    Public WithEvents Settings As New Project_Settings(Me) 'Project
    Public WithEvents Audio As New Project_Audio(Me) 'Project
    Public WithEvents Undo As New UndoManager(Me) 'Project
    ''' <summary>
    ''' Shared by every project. Its events go to the shared handlers further down, which pass them
    ''' on to whichever project Activate last assigned to Clipboard.Project.
    ''' </summary>
    Public Shared WithEvents Clipboard As New ClipboardManager

    Public Video As New Project_VideoInfo(Me) 'Project
    Public ChannelEventsHandler As New Project_ChannelEventsHandler(Me) 'Project

    Public TrackEditorSettings As New GlobalDefinitions.frmTrackEditorSettings

    Public ExportTagSettings As New Export.FileTagInfo

    Public Util As New Project_Util(Me) 'Project

    Public Paths As New Project_Paths

    ''' <summary>
    ''' The engine this project owns. Activate initializes it idle, pvStartEngine reinitializes it
    ''' for each run, and Deactivate, StopEngine and Dispose free it.
    ''' </summary>
    Public WithEvents AudioEngineOBJ As New AE

    Event RedrawTrackController(ByVal sender As Object, ByVal ChannelID As Long)
    Event UpdateTracksView(ByVal sender As Object)
    Event UpdateEventsView(ByVal sender As Object, ByVal ChannelID As Long)
    Event RedrawEventsCtrl(ByVal sender As Object, ByVal ChannelID As Long)

    Event ProjectLengthChanged(ByVal Sender As Object)
    Event ChangedProjectName(ByVal Sender As Object)
    Event ClearEventSelection(ByVal Sender As Object)

    Event UpdateChannelPropertiesTab(ByVal sender As Object, ByVal ChannelID As Long)
    Event VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project_VideoInfo.MessagesEnum, ByVal MessageData As Object)
    Event AskForDefaultInput(ByVal ChannelID As Long)
    Event RequestBrushArea(ByVal ChannelID As Long, ByRef Area As Defs.BrushAreaStruct)

    ''' <summary>
    ''' Has no data of its own: it raises RequestBrushArea so that a listener fills the ByRef
    ''' structure. With no listener, the default zero-initialized structure is returned.
    ''' </summary>
    Default Public ReadOnly Property ChannelBrushArea(ByVal ChannelID As Long) As Defs.BrushAreaStruct
        Get
            Dim A As Defs.BrushAreaStruct
            RaiseEvent RequestBrushArea(ChannelID, A)
            Return A
        End Get
    End Property


    ''' <summary>
    ''' Position of a channel in the display order, found by a linear scan of ChannelsOrder; -1 when
    ''' the ID is not listed.
    ''' </summary>
    Public ReadOnly Property ChannelOrder(ByVal ID As Long) As Integer
        Get
            Dim I As Integer
            For I = 0 To Me.ChannelsOrder.Count - 1
                If Me.ChannelsOrder(I) = ID Then Return I
            Next
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' The channels' update events, forwarded with the channel as Sender.
    ''' </summary>
    Event UpdateAllAux(ByVal Sender As Object)
    Event UpdateAllChannelInserts(ByVal Sender As Object)
    Event UpdateChannelProperties(ByVal Sender As Object)
    Event UpdateAutomatedProperties(ByVal Sender As Object)
    Event UpdateAllControls(ByVal Sender As Object)
    Event UpdateChannelTitleBar(ByVal Sender As Object)
    ''' <summary>
    ''' Visual Basic lets an event be raised only from its declaring class, so these public wrappers
    ''' let other objects raise this class's events.
    ''' </summary>
    Public Sub RaiseEvent_UpdateAllAux(ByVal Sender As Object)
        RaiseEvent UpdateAllAux(Sender)
    End Sub
    Public Sub RaiseEvent_UpdateAllChannelInserts(ByVal Sender As Object)
        RaiseEvent UpdateAllChannelInserts(Sender)
    End Sub
    Public Sub RaiseEvent_UpdateChannelProperties(ByVal Sender As Object)
        RaiseEvent UpdateChannelProperties(Sender)
    End Sub
    Public Sub RaiseEvent_UpdateAutomatedProperties(ByVal Sender As Object)
        RaiseEvent UpdateAutomatedProperties(Sender)
    End Sub
    Public Sub RaiseEvent_UpdateAllControls(ByVal Sender As Object)
        RaiseEvent UpdateAllControls(Sender)
    End Sub
    Public Sub RaiseEvent_UpdateChannelTitleBar(ByVal Sender As Object)
        RaiseEvent UpdateChannelTitleBar(Sender)
    End Sub

    Public Sub RaiseEvent_ProjectLengthChanged(ByVal Sender As Object)
        RaiseEvent ProjectLengthChanged(Sender)
    End Sub

    Public Sub RaiseEvent_AskForDefaultInput(ByVal ChannelID As Long)
        RaiseEvent AskForDefaultInput(ChannelID)
    End Sub

    Public Sub RaiseEvent_VideoObjectMessage(ByVal Sender As Object, ByVal Message As Project_VideoInfo.MessagesEnum, ByVal MessageData As Object)
        RaiseEvent VideoObjectMessage(Sender, Message, MessageData)
    End Sub

    Public Sub RaiseEvent_UpdateTracksView(ByVal sender As Object)
        RaiseEvent UpdateTracksView(sender)
    End Sub

    Public Sub RaiseEvent_UpdateChannelPropertiesTab(ByVal sender As Object, ByVal ChannelID As Long)
        RaiseEvent UpdateChannelPropertiesTab(sender, ChannelID)
    End Sub

    Public Sub RaiseEvent_RedrawEventsCtrl(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent RedrawEventsCtrl(Sender, ChannelID)
    End Sub

    Public Sub RaiseEvent_RedrawTrackController(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent RedrawTrackController(Sender, ChannelID)
    End Sub

    Public Sub RaiseEvent_UpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long)
        RaiseEvent UpdateEventsView(Sender, ChannelID)
    End Sub


    Public ReadOnly Property MainPath() As String
        Get
            Return Paths.MainPath
        End Get
    End Property
    Public Function SetProjectPath(ByVal path As String, ByVal CreateProjectFolder As Boolean) As Boolean
        Return Paths.SetMainPath(path, CreateProjectFolder)
    End Function

    ''' <summary>
    ''' Derived from the stored file name on each read, so it follows FileName changes; the folder
    ''' and extension are dropped.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            Return System.IO.Path.GetFileNameWithoutExtension(wFileName)
        End Get
    End Property


    Private wFileName As String
    ''' <summary>
    ''' Setting this raises ChangedProjectName even when the value is unchanged.
    ''' </summary>
    Property FileName() As String
        Get
            Return Me.wFileName
        End Get
        Set(ByVal Value As String)
            Me.wFileName = Value
            RaiseEvent ChangedProjectName(Me)
        End Set
    End Property

    Public AudioChannels As New List(Of AudioChannel)
    Public MidiChannels As New List(Of MidiChannel)

    ''' <summary>
    ''' Exposed only as the base PlaybackCursor type. Inside this class the project-specific
    ''' Project_SetPosition is used by the playback timer.
    ''' </summary>
    Private wCursor As New PlaybackCursorPROJECT(Me)
    ReadOnly Property Cursor() As PlaybackCursor
        Get
            Return Me.wCursor
        End Get
    End Property

    ''' <summary>
    ''' Walks channels in display order rather than list order and returns the first selected one,
    ''' audio or MIDI. Returns -1 when nothing is selected or ChannelsOrder is empty. Listed IDs
    ''' with no matching channel give Nothing from Channel and are skipped.
    ''' </summary>
    ReadOnly Property FirstSelectedChannel() As Long
        Get
            Dim C As Object, I As Integer, ID As Long
            For I = 0 To Me.ChannelsOrder.Count - 1
                ID = ChannelsOrder.Item(I)
                C = Me.Channel(ID)
                If TypeOf C Is AudioChannel Then
                    If DirectCast(C, AudioChannel).Selected Then
                        Return ID
                    End If
                ElseIf TypeOf C Is MidiChannel Then
                    If DirectCast(C, MidiChannel).Selected Then
                        Return ID
                    End If
                End If
            Next
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Linear search by ID; returns Nothing when no audio channel has it.
    ''' </summary>
    Public ReadOnly Property AudioChannel(ByVal ID As Long) As AudioChannel
        Get
            For Each X As AudioChannel In Me.AudioChannels
                If X.ID = ID Then
                    Return X
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MidiChannel(ByVal ID As Long) As MidiChannel
        Get
            For Each X As MidiChannel In Me.MidiChannels
                If X.ID = ID Then
                    Return X
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Audio channels are searched first, so an ID present in both lists resolves to the audio
    ''' channel; Nothing if neither list has it. Callers such as FirstSelectedChannel test the type
    ''' with TypeOf.
    ''' </summary>
    Public ReadOnly Property Channel(ByVal ID As Long) As Object
        Get
            Dim A As AudioChannel = Me.AudioChannel(ID)
            If A IsNot Nothing Then Return A
            Dim B As MidiChannel = Me.MidiChannel(ID)
            If B IsNot Nothing Then Return B
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' CType throws if the found channel does not implement iChannelCommonProperties; a missing ID
    ''' passes Nothing through.
    ''' </summary>
    Public ReadOnly Property ChannelInfo(ByVal ID As Long) As iChannelCommonProperties
        Get
            Return CType(Me.Channel(ID), iChannelCommonProperties)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new ArrayList on every call, audio channels first, then MIDI. Adding to or removing
    ''' from it does not change the project's own lists.
    ''' </summary>
    Public ReadOnly Property Channels() As ArrayList
        Get
            Dim A As New ArrayList
            A.AddRange(Me.AudioChannels)
            A.AddRange(Me.MidiChannels)
            Return A
        End Get
    End Property

    Public Markers As New List(Of AudioEngine.MidiFileImport.Marker)

    ''' <summary>
    ''' Left as Nothing until Activate assigns the engine clock's tempo event list to it.
    ''' </summary>
    Public TempoList As List(Of MidiEvent)
    Public TimeSignatureList As New List(Of MidiEvent)
    Public KeySignatureList As New List(Of MidiEvent)
    ''' <summary>
    ''' Channel IDs in display order, read by ChannelOrder and FirstSelectedChannel.
    ''' </summary>
    Public ChannelsOrder As New List(Of Long)

    ''' <summary>
    ''' Last ID handed out. IDCounter increments before returning, so the first ID issued is 1.
    ''' </summary>
    Private privIDCounter As Long = 0
    ''' <summary>
    ''' Reading this property has a side effect: each read advances the counter. After
    ''' SetIDCounter(41), for example, the next read returns 42 and the one after returns 43.
    ''' </summary>
    Public ReadOnly Property IDCounter As Long
        Get
            privIDCounter += 1
            Return privIDCounter
        End Get
    End Property
    ''' <summary>
    ''' Method form of IDCounter; it advances the counter the same way.
    ''' </summary>
    Public Function GetIDCounter() As Long
        Return Me.IDCounter
    End Function
    ''' <summary>
    ''' SenderCode is the hash code of the WaveSnapshot doing the work, letting listeners tell
    ''' snapshots apart. CurSample and TotalSamples of -1 mark the end of a generation.
    ''' </summary>
    Public Delegate Sub GeneratingSnapshotEventHandler(ByVal SenderCode As Integer, ByVal CurSample As Integer, ByVal TotalSamples As Integer)
    Public Event GeneratingSnapshot As GeneratingSnapshotEventHandler
    Private Sub Handler_GeneratingSnapshot(ByVal Sender As WaveSnapshot, ByVal CurSample As Integer, ByVal TotalSamples As Integer)
        RaiseEvent GeneratingSnapshot(Sender.GetHashCode, CurSample, TotalSamples)
    End Sub
    ''' <summary>
    ''' Returns a cached snapshot when the path matches (compared case-insensitively) and the file's
    ''' last write ticks equal those stored. A stale entry has its .xml and .dat cache files
    ''' deleted, with errors ignored, and is removed before a new snapshot is generated. The new
    ''' snapshot is added to the cache and returned even when generation failed, after the error box
    ''' is shown.
    ''' </summary>
    Function Util_GetWaveFormSnapshot(ByVal FilePath As String) As WaveSnapshot
        For Each Snap As WaveSnapshot In WaveFormSnapshotCache
            If StrComp(Snap.FilePath, FilePath, CompareMethod.Text) = 0 Then
                If Snap.FileLastWriteTICKS = IO.File.GetLastWriteTime(FilePath).Ticks Then
                    Return Snap
                Else
                    If Snap.SnapshotPath <> "" Then
                        Try
                            IO.File.Delete(Snap.SnapshotPath & ".xml")
                        Catch ex As Exception
                        End Try
                        Try
                            IO.File.Delete(Snap.SnapshotPath & ".dat")
                        Catch ex As Exception
                        End Try
                    End If
                    ' Removing from the list being enumerated invalidates the enumerator, so the
                    ' loop must be left right after.
                    WaveFormSnapshotCache.Remove(Snap)
                    Exit For
                End If
            End If
        Next

        Dim WaveSnap As New WaveSnapshot
        AddHandler WaveSnap.GeneratingSnapshot, AddressOf Handler_GeneratingSnapshot
        If WaveSnap.GenerateSnapshotFromFile(FilePath) = False Then
            MsgBox("Error generating snapshot: " & vbNewLine & FilePath & vbNewLine & "Error code: " & WaveSnap.ErrorString, MsgBoxStyle.Critical, "Easy audio mixer")
        Else
            If IO.Directory.Exists(Paths.SnapshotCachePath) = False Then
                Try
                    IO.Directory.CreateDirectory(Paths.SnapshotCachePath)
                Catch ex As Exception
                End Try
            End If
            Dim N As Integer = 0
            Dim DataPath As String

            ' Finds the first free numbered slot in the cache folder. With 0.xml and 1.xml
            ' present, N stops at 2 and the files become 2.xml and 2.dat. Only the .xml name is
            ' checked.
            Do

                DataPath = Paths.SnapshotCachePath & "\" & N
                If IO.File.Exists(DataPath & ".xml") = False Then
                    ' Stored on the snapshot before saving so later lookups can compare it with
                    ' the file's current write time.
                    WaveSnap.FileLastWriteTICKS = IO.File.GetLastWriteTime(FilePath).Ticks
                    If WaveSnap.SaveObjectData(DataPath & ".xml") Then
                        WaveSnap.SaveDataArray(DataPath & ".dat")
                        ' SnapshotPath is set only when the .xml save succeeds, so a failed save
                        ' leaves no path for later stale-entry cleanup to delete.
                        WaveSnap.SnapshotPath = DataPath
                    End If
                    Exit Do
                End If
                N += 1
            Loop


        End If
        ' The handler is detached before the final notice. That notice is raised directly with -1,
        ' -1, so listeners see completion whether generation succeeded or not.
        RemoveHandler WaveSnap.GeneratingSnapshot, AddressOf Handler_GeneratingSnapshot
        RaiseEvent GeneratingSnapshot(WaveSnap.GetHashCode, -1, -1)

        WaveFormSnapshotCache.Add(WaveSnap)
        Return WaveSnap
    End Function


    ''' <summary>
    ''' Binds engine-wide state to this project and must precede playback. It sets the tempo list,
    ''' the global clip effects pool and the shared clipboard's project, moves the cursor to 0 and
    ''' tells views to refresh. It then initializes the engine idle at sample 0 and returns the
    ''' result of that initialization.
    ''' </summary>
    Function Activate() As Boolean
        TempoList = AudioEngineOBJ.MidiClock.TempoEvents
        AudioEngine.AudioClipFX_Settings.ClipFXPool = ClipFXPool
        Me.Cursor.SetPosition(0)
        Clipboard.Project = Me
        RaiseEvent ProjectLengthChanged(Me)
        RaiseEvent UpdateUndoRedoList()
        Return AudioEngineOBJ.Init(AE.EngineRunMode_ENUM.Idle, 0)

    End Function
    ''' <summary>
    ''' Frees the engine and asks the video window to close; Activate initializes the engine again.
    ''' </summary>
    Sub Deactivate()
        AudioEngineOBJ.Free(False, True)
        Me.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.VideoCloseWindow, Nothing)
    End Sub
    Sub Close()
        Me.Dispose()
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Frees the engine only on the first call; later calls just set the flag again. The
        ' disposing argument is not consulted.
        If Not Me.disposedValue Then
            AudioEngineOBJ.Free(False, True)
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Passes the edit helper's notice on unchanged, so views subscribe only here.
    ''' </summary>
    Private Sub Edit_evUpdateEventsView(ByVal Sender As Object, ByVal ChannelID As Long) Handles Edit.evUpdateEventsView
        RaiseEvent UpdateEventsView(Sender, ChannelID)
    End Sub

    ''' <summary>
    ''' Takes the next shared project number and puts the engine clock in single-tempo mode at 60
    ''' BPM. It then adds one time signature event at beat 0. That event's ID comes from IDCounter,
    ''' so it takes 1 and later IDs start at 2.
    ''' </summary>
    Sub New()
        Me.ProjectID = ProjectClass.ProjectIDCounter
        ProjectClass.ProjectIDCounter += 1
        Me.AudioEngineOBJ.MidiClock.BPM = 60
        Me.AudioEngineOBJ.MidiClock.SingleBPM_Mode = True

        Dim M1 As New MidiEvent
        M1.ID = CInt(Me.IDCounter)
        M1.BeatN = 0
        M1.EventType = MidiEvent.MidiEvent_Type.TimeSignature
        M1.Data(0) = 5
        M1.Data(1) = 2
        M1.Data(2) = 18
        M1.Data(3) = 8
        Me.TimeSignatureList.Add(M1)
    End Sub

    ''' <summary>
    ''' Counts only audio channels whose Type is Input; other audio channel types and MIDI channels
    ''' are not counted.
    ''' </summary>
    Public ReadOnly Property TotalAudioInputChannels() As Integer
        Get
            Dim N As Integer = 0
            For Each X As AudioChannel In AudioChannels
                If X.Type = Project.AudioChannel.AudioChannelType.Input Then
                    N += 1
                End If
            Next
            Return N
        End Get
    End Property

    ''' <summary>
    ''' Sets the last issued value, so the next IDCounter read returns newValue + 1.
    ''' </summary>
    Public Sub SetIDCounter(ByVal newValue As Long)
        privIDCounter = newValue
    End Sub

    ''' <summary>
    ''' Has no flag of its own. The project counts as changed when the undo manager has marked an
    ''' undo as added, and setting this writes through to Undo.UndoAdded.
    ''' </summary>
    Public Property FileChanged() As Boolean
        Get
            Return Undo.UndoAdded
        End Get
        Set(ByVal Value As Boolean)
            Undo.UndoAdded = Value
        End Set
    End Property

    Public Event UpdateUndoRedoList()
    Public Event DoBackup()

    ''' <summary>
    ''' Undo manager events are re-raised so listeners need only this class.
    ''' </summary>
    Private Sub Undo_evDoBackup() Handles Undo.evDoBackup
        RaiseEvent DoBackup()
    End Sub

    Private Sub Undo_evUpdateUndoRedoList() Handles Undo.evUpdateUndoRedoList
        RaiseEvent UpdateUndoRedoList()
    End Sub

    ''' <summary>
    ''' Subscribes to FormClosed so the entry is removed when the window closes. Nothing stops more
    ''' than one form being listed for the same channel.
    ''' </summary>
    Public Sub AddChannelFormToList(ByVal ChannelID As Long, ByVal wForm As Form)
        Dim A As New ChannelFormsClass
        A.ChannelID = ChannelID
        A.wForm = wForm
        AddHandler wForm.FormClosed, AddressOf ChannelForm_FormClosed
        Me.ChannelForms.Add(A)
    End Sub
    ''' <summary>
    ''' Removes the first entry holding the closed form and exits at once, because indices shift
    ''' after RemoveAt.
    ''' </summary>
    Private Sub ChannelForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        For I As Integer = 0 To Me.ChannelForms.Count - 1
            If Me.ChannelForms(I).wForm Is sender Then
                Me.ChannelForms.RemoveAt(I)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' A shared handler cannot reach an instance directly, so it forwards to the project set by the
    ''' last Activate. Clipboard.Project must be set before the clipboard raises events.
    ''' </summary>
    Private Shared Sub sharedClipboard_ClearSelection() Handles Clipboard.ClearSelection
        Clipboard.Project.Clipboard_ClearSelection()
    End Sub
    Private Sub Clipboard_ClearSelection()
        RaiseEvent ClearEventSelection(Clipboard)
    End Sub
    ''' <summary>
    ''' Same routing as above; the whole ID array is handed to the active project.
    ''' </summary>
    Private Shared Sub sharedClipboard_UpdateChannels(ByVal ChannelsList() As Long) Handles Clipboard.UpdateChannels
        Clipboard.Project.Clipboard_UpdateChannels(ChannelsList)
    End Sub

    ''' <summary>
    ''' IDs of zero or below are skipped, so only positive channel IDs trigger a view refresh.
    ''' </summary>
    Private Sub Clipboard_UpdateChannels(ByVal ChannelsList() As Long)
        For Each ID As Long In ChannelsList
            If ID > 0 Then
                Me.RaiseEvent_UpdateEventsView(Me, ID)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Answers the engine's IsPlaying query. ReturnValue is -1 when the engine is stopped or
    ''' running idle, and stays 0 while it runs in any other mode. Other messages leave 0.
    ''' </summary>
    Private Sub AudioEngine_evMessageToHost(ByVal Message As AE.MessageToHostENUM, ByRef ReturnValue As Integer) Handles AudioEngineOBJ.evMessageToHost
        ReturnValue = 0
        Select Case Message
            Case AE.MessageToHostENUM.IsPlaying
                If Me.AudioEngineOBJ.IsRunning Then
                    If Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Idle Then
                        ReturnValue = -1
                    End If
                Else
                    ReturnValue = -1
                End If
        End Select

    End Sub
    Public Event evStartPlayback(ByVal Cursor As PlaybackCursor)
    Public Event evStartRecording(ByVal Cursor As PlaybackCursor)
    Public Event evStopPlayback(ByVal Cursor As PlaybackCursor)
    Public Event evStopRecording(ByVal Cursor As PlaybackCursor)

    ''' <summary>
    ''' Created with due time Infinite, so it does not fire until pvStartEngine calls Change(0,
    ''' 100). After that it ticks every 100 ms on a thread-pool thread until Change(Infinite) stops
    ''' it.
    ''' </summary>
    Private PlaybackTimer As New System.Threading.Timer(AddressOf PlaybackTimer_PROC, Nothing, Timeout.Infinite, 100)
    ''' <summary>
    ''' Tempo map index used when converting samples to beats; pvStartEngine resets it to 0.
    ''' </summary>
    Private Playback_TempoMap As Integer
    ''' <summary>
    ''' Serializes cursor updates with the calls that disable the timer, so disabling waits for an
    ''' update that is already running.
    ''' </summary>
    Private PlaybackTimer_Lock As New Object

    ''' <summary>
    ''' Runs on a thread-pool thread, not the UI thread, so cursor listeners are called from that
    ''' thread. The engine's sample position is converted to a beat with the active tempo map.
    ''' </summary>
    Private Sub PlaybackTimer_PROC(ByVal state As Object)
        SyncLock Me.PlaybackTimer_Lock
            With Me.AudioEngineOBJ
                wCursor.Project_SetPosition(.MidiClock.GetBeatN_From_Sample(.PlaybackSamplePos, Playback_TempoMap), True)
            End With
        End SyncLock
    End Sub

    ''' <summary>
    ''' These state properties read False whenever the engine is not running, whatever its last run
    ''' mode.
    ''' </summary>
    ReadOnly Property IsPlayingOrRecording() As Boolean
        Get
            If Me.AudioEngineOBJ.IsRunning Then
                Select Case Me.AudioEngineOBJ.CurrentRunMode
                    Case AE.EngineRunMode_ENUM.Play, AE.EngineRunMode_ENUM.Rec
                        Return True
                End Select
            End If
            Return False
        End Get
    End Property

    ReadOnly Property IsIdle() As Boolean
        Get
            If Me.AudioEngineOBJ.IsRunning Then
                If Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Idle Then Return True
            End If
            Return False
        End Get
    End Property

    ReadOnly Property IsRecording() As Boolean
        Get

            If Me.AudioEngineOBJ.IsRunning Then
                If Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Rec Then Return True
            End If
            Return False
        End Get
    End Property
    ReadOnly Property IsPlaying() As Boolean
        Get

            If Me.AudioEngineOBJ.IsRunning Then
                If Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Play Then Return True
            End If
            Return False

        End Get
    End Property


#Region "Engine stalling"
    Enum StallEngineResult
        NotStalled
        Stalled
        AlreadyStalled
    End Enum
    ''' <summary>
    ''' Set only when StallEngine actually stopped a running engine. StallSamplePos and
    ''' EngineRunMode hold what ResumeEngine needs to restart it.
    ''' </summary>
    Private EngineStalled As Boolean
    Private StallSamplePos As Long
    Private EngineRunMode As Integer
    ''' <summary>
    ''' Stops a running engine and remembers its mode and sample position. While recording it
    ''' returns False with NotStalled, so a take is not interrupted here. A second call before
    ''' resuming gets AlreadyStalled, so with nested callers only the outermost ResumeEngine
    ''' restarts the engine. If the engine is not running, the result is Stalled but nothing is
    ''' saved, and ResumeEngine then does nothing.
    ''' </summary>
    Function StallEngine(ByRef Result As StallEngineResult) As Boolean
        Result = StallEngineResult.Stalled
        If EngineStalled = False Then
            If Me.AudioEngineOBJ.IsRunning = True Then
                If Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Rec Then
                    Result = StallEngineResult.NotStalled
                    Return False
                Else
                    EngineRunMode = Me.AudioEngineOBJ.CurrentRunMode
                    StallSamplePos = Me.AudioEngineOBJ.PlaybackSamplePos
                    Me.AudioEngineOBJ.Stop()
                    Me.AudioEngineOBJ.Free(True, False)
                    EngineStalled = True
                End If
            End If
        Else
            Result = StallEngineResult.AlreadyStalled
        End If
        Return True
    End Function
    ''' <summary>
    ''' Pass the Result from the matching StallEngine call; only Stalled, with the flag still set,
    ''' restarts. The engine is reinitialized in its saved mode at the saved sample and is left
    ''' stopped if that fails. pvStartEngine clears the flag, so a run started in between cancels
    ''' the resume.
    ''' </summary>
    Sub ResumeEngine(ByVal PreviousResult As StallEngineResult)
        If PreviousResult = StallEngineResult.NotStalled Or PreviousResult = StallEngineResult.AlreadyStalled Then Exit Sub
        If EngineStalled = True Then
            EngineStalled = False
            If Me.AudioEngineOBJ.IsRunning = False Then
                If Me.AudioEngineOBJ.Init(CType(EngineRunMode, AE.EngineRunMode_ENUM), StallSamplePos) = False Then Exit Sub
                Me.AudioEngineOBJ.Start()
            End If
        End If
    End Sub
#End Region
#Region "Playback functions"
    ''' <summary>
    ''' Ignored while recording, and negative positions clamp to 0. During playback the run is
    ''' stopped and restarted, because the engine takes its start sample only at Init. Any jump back
    ''' done by StopPlayback is overridden by the SetPosition that follows.
    ''' </summary>
    Sub Seek(ByVal NewPosition As Double)
        If Me.IsRecording Then Exit Sub
        If NewPosition < 0 Then NewPosition = 0
        If Me.IsPlaying Then
            Me.StopPlayback(False)
            Me.wCursor.SetPosition(NewPosition)
            Me.StartPlayback()
        Else
            Me.wCursor.SetPosition(NewPosition)
        End If
    End Sub
    Function StartIdle() As Boolean
        Return pvStartEngine(AE.EngineRunMode_ENUM.Idle)
    End Function
    ''' <summary>
    ''' Keeps the engine running idle when AlwaysOn is set, any audio channel has a VST instrument
    ''' input, or any audio channel is armed. Otherwise an idle engine is stopped. A playing or
    ''' recording engine is left alone either way.
    ''' </summary>
    Function StartStopIdleIfNecessary() As Boolean
        Dim NeedIdle As Boolean = False
        If GlobalSettings.Engine.AlwaysOn Then NeedIdle = True
        For Each Chn As AudioChannel In Me.AudioChannels
            ' A VST instrument input needs the engine running. -1, no input, carries every bit of
            ' the mask, so it is left out.
            If Chn.InputDeviceID <> -1 AndAlso (Chn.InputDeviceID And 4503599627370496L) <> 0 Then
                NeedIdle = True
                Exit For
            End If
            If Chn.Record Then
                NeedIdle = True
                Exit For
            End If
        Next
        If NeedIdle Then
            If Me.IsPlayingOrRecording = False Then
                Me.StartIdle()
            End If
        Else
            If Me.AudioEngineOBJ.IsRunning And Me.AudioEngineOBJ.CurrentRunMode = AE.EngineRunMode_ENUM.Idle Then
                Me.StopEngine()
            End If
        End If

    End Function

    ''' <summary>
    ''' Sample where the last Play or Rec run began; StopPlayback converts it back to a beat for the
    ''' jump back.
    ''' </summary>
    Private PlaybackStartSample As Long
    Function StartPlayback() As Boolean
        Return pvStartEngine(AE.EngineRunMode_ENUM.Play)
    End Function

    ''' <summary>
    ''' While already playing, this is a punch-in: mutes are updated, the running engine switches to
    ''' Rec in place and a new take is logged at the cursor. From a stop, armed input channels have
    ''' their always-output VU mode turned off and a full Rec run is started.
    ''' </summary>
    Function StartRecording() As Boolean
        If Me.IsPlaying Then
            Me.Util.UpdateChannelsMute(True, True, Me.Settings.RecordMode)
            Me.AudioEngineOBJ.ChangeMode(AE.EngineRunMode_ENUM.Rec)
            Me.AudioEngineOBJ.RecorderOBJ.StartRecording()
            StartRecording_SaveNewEventData()
            RaiseEvent evStartRecording(Me.Cursor)
            Return True
        Else
            For Each Chn As AudioChannel In Me.AudioChannels
                If Chn.Type = Project.AudioChannel.AudioChannelType.Input And Chn.Record Then
                    Chn.VU_Meter_AlwaysOutputMode = False
                End If
            Next

            Return pvStartEngine(AE.EngineRunMode_ENUM.Rec)
        End If
    End Function
    Private RecordedEvents As New List(Of RecordedEventData)
    ''' <summary>
    ''' One entry per armed channel per take, appended in the order the takes started. StopRecording
    ''' closes open entries and pvProcessRecordingData turns them into events.
    ''' </summary>
    Private Class RecordedEventData
        Public FilePath As String
        Public ChannelID As Long
        Public StartBeatN As Double
        Public EndBeatN As Double
        ''' <summary>
        ''' Stays True until StopRecording fills EndBeatN and RecordingCounter. Only open entries
        ''' are closed, so earlier takes keep their values.
        ''' </summary>
        Public Open As Boolean = True
        Public RecordingCounter As Integer
    End Class
    ''' <summary>
    ''' Needs the writers created by pvInitAudioEngineRecorder, because each file path is read
    ''' through the channel's FileWriterID; the channel filter matches the one used to create them.
    ''' Every entry of a take starts at the cursor position at call time.
    ''' </summary>
    Private Sub StartRecording_SaveNewEventData()
        Dim PlaybackStartBeatN As Double = Me.Cursor.Position
        For Each Chn As AudioChannel In Me.AudioChannels
            If (Chn.Type = Project.AudioChannel.AudioChannelType.Input And Chn.Record) And (Chn.InputDeviceID > 0) Then
                Dim E As New RecordedEventData
                E.FilePath = Me.AudioEngineOBJ.RecorderOBJ.GetFileWriter(Chn.FileWriterID).FilePath
                E.ChannelID = Chn.ID
                E.StartBeatN = PlaybackStartBeatN
                Me.RecordedEvents.Add(E)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Shared start path for Idle, Play and Rec; returns False while playing or recording. An idle
    ''' engine is reused for an Idle request and otherwise stopped and freed, and any initialized
    ''' engine is freed before Init. For Play and Rec, a new recorder is built, listeners and
    ''' channels are notified, the cursor timer starts, the last run's take data is cleared and
    ''' mutes are set, all before the engine starts. If Start fails, the timer is stopped and False
    ''' is returned.
    ''' </summary>
    Private Function pvStartEngine(ByVal Mode As AE.EngineRunMode_ENUM) As Boolean
        If Me.IsPlayingOrRecording Then Return False

        ' A fresh run makes any pending stall obsolete, so a later ResumeEngine will not restart
        ' over it.
        EngineStalled = False
        If Me.IsIdle Then
            If Mode = AE.EngineRunMode_ENUM.Idle Then Return True
            Me.AudioEngineOBJ.Stop()
            Me.AudioEngineOBJ.Free(True, True)
        End If

        If Me.AudioEngineOBJ.Initialized Then
            Me.AudioEngineOBJ.Free(True, True)
        End If

        Me.Playback_TempoMap = 0
        ' This local shadows the field of the same name. The field is updated below only for Play
        ' and Rec, so an idle start keeps the last jump-back point.
        Dim PlaybackStartSample As Long = Me.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(Me.Cursor.Position, 0)
        If Me.AudioEngineOBJ.Init(Mode, PlaybackStartSample) = False Then
            Return False
        End If
        If Mode <> AE.EngineRunMode_ENUM.Idle Then
            Me.PlaybackStartSample = PlaybackStartSample
            pvInitAudioEngineRecorder()
            RaiseEvent evStartPlayback(Me.Cursor)
            For Each Chn As AudioChannel In Me.AudioChannels
                Chn.RaiseEvent_StartPlayback()
            Next
            For Each Chn As MidiChannel In Me.MidiChannels
                Chn.RaiseEvent_StartPlayback()
            Next
            Me.PlaybackTimer.Change(0, 100)

            ' By now StopPlayback has already turned the previous run's entries into events, so
            ' clearing here leaves only this run's takes.
            pvClearRecordingData()
            Me.Util.UpdateChannelsMute(Mode = AE.EngineRunMode_ENUM.Rec, Mode = AE.EngineRunMode_ENUM.Rec, Me.Settings.RecordMode)
            If Mode = AE.EngineRunMode_ENUM.Rec Then
                Me.AudioEngineOBJ.RecorderOBJ.StartRecording()
                StartRecording_SaveNewEventData()
                RaiseEvent evStartRecording(Me.Cursor)
            End If
            Me.AudioEngineOBJ.RecorderOBJ.Start()

        End If
        If Me.AudioEngineOBJ.Start() Then
            If Mode <> AE.EngineRunMode_ENUM.Idle Then
                Me.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStart, Nothing)
            End If
            Return True
        Else
            SyncLock Me.PlaybackTimer_Lock
                Me.PlaybackTimer.Change(Timeout.Infinite, 100)
            End SyncLock
            Return False
        End If
    End Function
    ''' <summary>
    ''' Static FlagBlock makes a call made while one is already in progress return at once. While
    ''' recording, the engine returns to Play mode, the take counter is advanced and open entries
    ''' are closed at the cursor beat with the counter value used during the take. For example, a
    ''' take recorded with counter 3 is tagged 3 and the counter becomes 4.
    ''' </summary>
    Sub StopRecording()
        Static FlagBlock As Boolean = False
        If FlagBlock Then Exit Sub
        FlagBlock = True
        If Me.IsRecording Then
            Dim CurSample As Long = Me.AudioEngineOBJ.PlaybackSamplePos
            ' Waits a millisecond at a time until the engine's sample position moves past the
            ' value read above, so the mode change comes after the engine has advanced again.
            While Me.AudioEngineOBJ.PlaybackSamplePos = CurSample : Threading.Thread.Sleep(1) : End While
            Me.AudioEngineOBJ.ChangeMode(AE.EngineRunMode_ENUM.Play)

            Me.AudioEngineOBJ.RecorderOBJ.StopRecording()
            Me.Util.UpdateChannelsMute(False, True, Me.Settings.RecordMode)

            Me.Settings.RecordingCounter += 1
            Dim PlaybackEndBeatN As Double = Me.Cursor.Position
            'Set end event property
            For Each Data As RecordedEventData In Me.RecordedEvents
                If Data.Open Then
                    Data.EndBeatN = PlaybackEndBeatN
                    Data.Open = False
                    Data.RecordingCounter = Me.Settings.RecordingCounter - 1
                End If
            Next
            For Each Chn As AudioChannel In Me.AudioChannels
                If Chn.Type = Project.AudioChannel.AudioChannelType.Input And Chn.Record And Chn.InputDeviceID > 0 Then
                    ' Uses the counter already advanced above, so a later punch-in writes to a
                    ' name different from this take's.
                    Me.AudioEngineOBJ.RecorderOBJ.GetFileWriter(Chn.FileWriterID).FilePath = Util_GetRecordFileName(Chn, Me.Paths.AudioPath, Me.AudioEngineOBJ.RecorderOBJ.FileWriters)
                End If
            Next
            RaiseEvent evStopRecording(Me.Cursor)
        End If
        FlagBlock = False
    End Sub

    Private Sub pvClearRecordingData()
        Me.RecordedEvents.Clear()
    End Sub

    ''' <summary>
    ''' Replaces any existing recorder and throws if the new one fails to initialize. Each armed
    ''' input channel with a positive device ID gets one writer, attached to its first hardware
    ''' input only. The writer's recorder ID is stored on the channel so later lookups can find it.
    ''' </summary>
    Private Sub pvInitAudioEngineRecorder()
        If Me.AudioEngineOBJ.RecorderOBJ IsNot Nothing Then
            Me.AudioEngineOBJ.RecorderOBJ.Free()
        End If
        Me.AudioEngineOBJ.RecorderOBJ = New AudioEngine.Recorder()
        If Me.AudioEngineOBJ.RecorderOBJ.Init(Me.AudioEngineOBJ) = False Then Throw New Exception("Error initializing Recorder")

        For Each Chn As AudioChannel In Me.AudioChannels
            If Chn.Type = Project.AudioChannel.AudioChannelType.Input And Chn.Record And Chn.InputDeviceID > 0 Then
                For Each AE_Input As AudioEngine.DataFlow_ParentClass In Chn.AudioEngineChannel.Inputs
                    If AE_Input.DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.HardwareInput Then
                        Dim FW As New FileWriter
                        FW.TotalChannels = 1
                        ' One channel unless this bit is set in the device ID, then two; the
                        ' non-zero Long converts to True.
                        If Chn.InputDeviceID And 17592186044416L Then
                            FW.TotalChannels = 2
                        End If
                        FW.FilePath = Util_GetRecordFileName(Chn, Me.Paths.AudioPath, Me.AudioEngineOBJ.RecorderOBJ.FileWriters)
                        FW.Init(0, AE.ASIO_BufferSize, 0, False)
                        FW.InputObj = AE_Input
                        FW.InputDeviceLatencyMS = 0
                        If TypeOf (AE_Input) Is AudioEngine.DeviceInput Then
                            Dim dev As AudioEngine.DeviceInput = CType(AE_Input, AudioEngine.DeviceInput)
                            ' Latency comes from the first device only; any other input keeps 0.
                            If dev.DeviceIDs(0) IsNot Nothing Then FW.InputDeviceLatencyMS = dev.DeviceIDs(0).WDM_RecordLatencyMS
                        End If
                        Me.AudioEngineOBJ.RecorderOBJ.AddWriter(FW)
                        Chn.FileWriterID = FW.RecorderID
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds "&lt;channel&gt; - Rec &lt;counter&gt; &lt;year-month-day HHmm&gt;.wav" in audioPath,
    ''' with month and day not zero-padded. If that file exists, suffixes (2) to (10000) are checked
    ''' against the disk only. If instead a writer already targets the name, suffixes are checked
    ''' against writer paths only. If every suffix is taken, the unsuffixed name is returned.
    ''' </summary>
    Private Function Util_GetRecordFileName(ByVal Chn As AudioChannel, ByVal audioPath As String, ByVal fileWriters As List(Of AudioEngine.FileWriter)) As String
        Dim D As Date = Date.Now
        Dim DateStr As String = D.Year & "-" & D.Month & "-" & D.Day
        DateStr &= " " & Format(D.Hour, "00") & Format(D.Minute, "00")
        Dim ext As String = ".wav"
        Dim Name As String = Chn.ChannelName & " - Rec " & Settings.RecordingCounter & " " & DateStr
        Dim WriteOption As Integer = 0 'No file found
        If System.IO.File.Exists(audioPath & "\" & Name & ext) Then
            WriteOption = 1 'First file  already exists
        Else
            For Each FW As AudioEngine.FileWriter In fileWriters
                If StrComp(FW.FilePath, audioPath & "\" & Name & ext, CompareMethod.Text) = 0 Then
                    WriteOption = 2 'WriterEngine is already writing to this file (and the file exists)
                    Exit For
                End If
            Next
        End If
        Dim CountStr As String
        If WriteOption <> 0 Then
            For C As Integer = 2 To 10000
                CountStr = "(" & C & ")"
                If WriteOption = 1 Then
                    If System.IO.File.Exists(audioPath & "\" & Name & CountStr & ext) Then Continue For
                    Name &= CountStr
                    Exit For
                Else
                    Dim Match As Boolean = False
                    For Each FW As AudioEngine.FileWriter In fileWriters
                        If StrComp(FW.FilePath, audioPath & "\" & Name & CountStr & ext, CompareMethod.Text) = 0 Then
                            Match = True
                            Exit For
                        End If
                    Next
                    If Match = False Then
                        Name &= CountStr
                        Exit For
                    End If
                End If

            Next
        End If
        Return audioPath & "\" & Name & ext
    End Function
    ''' <summary>
    ''' Consecutive entries with the same RecordingCounter share one undo entry titled with that
    ''' number, and a new counter flushes the previous entry if it holds states. For each valid
    ''' file, the channel's events are saved for undo and existing events under the take are removed
    ''' unless the mode is Overlap. An audio event is then added at the take's start beat, all while
    ''' the channel's event list is locked.
    ''' </summary>
    Private Sub pvProcessRecordingData()
        Dim CurRec As Integer = -1
        Dim u As UndoClass = Nothing
        For Each E As RecordedEventData In Me.RecordedEvents
            If E.RecordingCounter <> CurRec Then
                If u IsNot Nothing Then If u.States.Count > 0 Then Undo.AddUndo(u)
                u = New UndoClass : u.ChannelID = 0 : u.UndoType = BriteRel.UndoStateTypeENUM.Events : u.Title = "recording " & E.RecordingCounter
                CurRec = E.RecordingCounter
            End If
            Dim Info As New AudioFileInfo(E.FilePath)
            ' Files that do not read as valid are skipped, leaving no event or undo state for that
            ' channel.
            If Info.Valid Then
                Dim Chn As AudioChannel = Me.AudioChannel(E.ChannelID)
                Dim UE As New Project.UndoState.EventsCopy
                UE.SaveState(Me, Chn.ID)
                u.States.Add(UE)
                Chn.AudioEngineEvents.LockEventList()
                ' The end beat comes from samples: the start sample plus the length in seconds
                ' times the sample rate. A 2.5 second file at 48000 samples per second that starts
                ' at sample 96000 ends at sample 216000, which is converted back to a beat with
                ' tempo map 0.
                Dim EndBeatN As Double = Me.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(CLng(Info.FileLengthSecs * AudioEngine.AE.SampleRate + Me.AudioEngineOBJ.MidiClock.GetSample_From_BeatN(E.StartBeatN, 0)), 0)
                If Me.Settings.RecordMode <> Project_Settings.RecordModeENUM.Overlap Then Me.Edit.Events.Brush_RemoveEvents(E.ChannelID, E.StartBeatN, EndBeatN, False)
                Dim Ev As AudioEngine.WaveEventClass = Me.Edit.Events.AddAudioEvent(E.ChannelID, E.StartBeatN, Info, False)
                Ev.Title = "Record " & E.RecordingCounter
                Chn.AudioEngineEvents.UnLockEventList()
            End If

        Next

        ' Refreshes every armed input channel with a positive device ID, including those whose
        ' file was skipped.
        For Each Chn As AudioChannel In Me.AudioChannels
            If Chn.Type = Project.AudioChannel.AudioChannelType.Input Then
                If Chn.Record And Chn.InputDeviceID > 0 Then
                    RaiseEvent_UpdateEventsView(Me, Chn.ID)
                End If
            End If
        Next
        ' The last take's entry is added here, and ProjectLengthChanged fires only when that entry
        ' holds at least one state.
        If u IsNot Nothing Then
            If u.States.Count > 0 Then
                Undo.AddUndo(u)
                RaiseEvent ProjectLengthChanged(Me)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Order matters. Recording is stopped first so takes are closed, then the cursor timer and
    ''' engine stop, and recorded files are read into events only after the engine is freed. With
    ''' JumpBackAfterPlayback on and HoldPosition False, the cursor returns to the run's start beat.
    ''' Does nothing when the engine is idle or stopped.
    ''' </summary>
    Sub StopPlayback(ByVal HoldPosition As Boolean)
        If Me.IsPlayingOrRecording Then
            Me.StopRecording()
            SyncLock Me.PlaybackTimer_Lock
                Me.PlaybackTimer.Change(Timeout.Infinite, 100)
            End SyncLock
            Me.StopEngine()
            RaiseEvent evStopPlayback(Me.Cursor)
            Me.RaiseEvent_VideoObjectMessage(Me, Project_VideoInfo.MessagesEnum.PlaybackStop, Nothing)
            pvProcessRecordingData()
            If Me.Settings.JumpBackAfterPlayback And HoldPosition = False Then
                Me.Cursor.SetPosition(Me.AudioEngineOBJ.MidiClock.GetBeatN_From_Sample(Me.PlaybackStartSample, 0))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Acts on any running engine, idle runs included, so channels get the stop notice after an
    ''' idle run too.
    ''' </summary>
    Sub StopEngine()
        If Me.AudioEngineOBJ.IsRunning Then
            Me.AudioEngineOBJ.Stop()
            Me.AudioEngineOBJ.Free(True, True)
            For Each Chn As AudioChannel In Me.AudioChannels
                Chn.RaiseEvent_StopPlayback()
            Next
            For Each Chn As MidiChannel In Me.MidiChannels
                Chn.RaiseEvent_StopPlayback()
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Answers -1 for IsPlaying and CanEnableInput. Any other message reaches End Function and
    ''' returns the default 0.
    ''' </summary>
    Function MessageToHost(ByVal Message As AudioEngine.AE.MessageToHostENUM) As Integer
        Select Case Message
            Case AudioEngine.AE.MessageToHostENUM.IsPlaying, AudioEngine.AE.MessageToHostENUM.CanEnableInput
                Return -1
        End Select
    End Function

End Class
