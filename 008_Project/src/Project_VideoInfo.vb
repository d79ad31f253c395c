' Holds a project's video file together with a series of JPEG snapshot frames taken from it at a
' fixed interval, and the zoom ratio used to show those frames. SetVideoFile or LoadData1 stores
' the file, frame count and interval. LoadSnapshots then reads the frames from the project's
' snapshot folder, and the first frame it loads sets the unscaled size that SnapshotWidth and
' SnapshotHeight scale. Changes reach the owning ProjectClass through
' RaiseEvent_VideoObjectMessage, so Project must be set before those calls.
Imports VB = Microsoft.VisualBasic
Imports System.Xml.Serialization
Imports Project.SaveFiles.EAMFormat1

Public Class Project_VideoInfo
    Implements ICloneable


    ''' <summary>
    ''' Kept out of XML serialization. It is set by the owner constructor and is required by
    ''' RemoveVideo, SetVideoFile and LoadSnapshots, which use it without a check.
    ''' </summary>
    <XmlIgnore()> Public Project As ProjectClass
    Private wShowVideoBar As Boolean = True
    Private wVideoFile As String
    Public FilePrefix As String
    Private wTotalSnapshots As Integer
    Private wSnapshotsIntervalSecs As Double
    Private wImage() As Image
    Private wSnapshotOriginalWidth As Integer
    Private wSnapshotOriginalHeight As Integer
    Private wSnapshotCurrentRatio As Double = 1
    Private MinimunSize As Double = BriteRel.DPI.ScaleX_Float(0.5)
    Private MaximumSize As Double = BriteRel.DPI.ScaleX_Float(1)
    Private SnapZoomStep As Double = BriteRel.DPI.ScaleX_Float(0.25)

    Public Enum MessagesEnum
        VideoChanged
        PosChanged
        PlaybackStart
        PlaybackStop
        VideoBarChanged
        VideoShowWindow
        VideoCloseWindow
    End Enum

    Public Sub SnapZoomIn()
        ' Clamps after stepping, so with a step of 0.25 and a limit of 1.0, a ratio of 0.9 becomes
        ' 1.0 rather than 1.15.
        wSnapshotCurrentRatio += SnapZoomStep : If wSnapshotCurrentRatio > MaximumSize Then wSnapshotCurrentRatio = MaximumSize
    End Sub

    Public Sub SnapZoomOut()
        wSnapshotCurrentRatio -= SnapZoomStep : If wSnapshotCurrentRatio < MinimunSize Then wSnapshotCurrentRatio = MinimunSize
    End Sub

    Public Property ShowVideoBar() As Boolean
        Get
            Return wShowVideoBar
        End Get
        Set(value As Boolean)
            wShowVideoBar = value : If Project IsNot Nothing Then Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoBarChanged, Nothing)
        End Set
    End Property

    Public Sub RemoveVideo()
        ' Assigning Nothing to the Integer count stores 0. Dropping the array makes SnapshotImage
        ' return Nothing for any index, and listeners are sent VideoChanged.
        wVideoFile = "" : wTotalSnapshots = Nothing : wImage = Nothing : Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoChanged, Nothing)
    End Sub

    Public ReadOnly Property SnapshotResizeRatio() As Double
        Get
            Return wSnapshotCurrentRatio
        End Get
    End Property

    Public Property SnapshotWidth() As Integer
        Get
            Return CInt(wSnapshotOriginalWidth * wSnapshotCurrentRatio)
        End Get
        Set(value As Integer)
            ' Width and height share one ratio, so setting one rescales the other and keeps the
            ' aspect ratio. With frames 640 wide, setting 320 gives a ratio of 0.5.
            wSnapshotCurrentRatio = value / wSnapshotOriginalWidth
        End Set
    End Property

    Public Property SnapshotHeight() As Integer
        Get
            Return CInt(wSnapshotOriginalHeight * wSnapshotCurrentRatio)
        End Get
        Set(value As Integer)
            wSnapshotCurrentRatio = value / wSnapshotOriginalHeight
        End Set
    End Property

    Public ReadOnly Property TotalSnapshots() As Integer
        Get
            Return wTotalSnapshots
        End Get
    End Property

    Public ReadOnly Property SnapshotsIntervalSecs() As Double
        Get
            Return wSnapshotsIntervalSecs
        End Get
    End Property

    Public ReadOnly Property VideoFile() As String
        Get
            Return wVideoFile
        End Get
    End Property

    Public ReadOnly Property HasVideoFile() As Boolean
        Get
            ' A file that was never set is Nothing, which VB compares equal to an empty string, so
            ' this stays False until a name is stored.
            Return wVideoFile <> ""
        End Get
    End Property


    Public ReadOnly Property SnapshotImage(ByVal Index As Integer) As Image
        Get
            If wImage Is Nothing Then Return Nothing
            If Index < 0 OrElse Index > wImage.GetUpperBound(0) Then Return Nothing

            Return wImage(Index)
        End Get
    End Property

    Public Sub New()
    End Sub


    Public Sub New(ByVal OwnerProject As ProjectClass)
        Project = OwnerProject
    End Sub


    Public Sub SetVideoFile(ByVal File As String, ByVal TotalSnapshots As Integer, ByVal SnapshotsIntervalSecs As Double)
        Dim tmp As Integer

        wVideoFile = File : wTotalSnapshots = TotalSnapshots : wSnapshotsIntervalSecs = SnapshotsIntervalSecs
        ' A count of -1 marks no video, so the name is blanked. LoadSnapshots then returns -1,
        ' which the check below does not report.
        If TotalSnapshots = -1 Then wVideoFile = ""
        tmp = LoadSnapshots() : If tmp > 0 Then MsgBox("Couldn't load " & tmp & " video frames", MsgBoxStyle.Exclamation, "Load Snapshots")

        wSnapshotCurrentRatio = BriteRel.DPI.ScaleX_Float(0.75)

        Project.RaiseEvent_VideoObjectMessage(Me, MessagesEnum.VideoChanged, Nothing)
    End Sub

    Public Function LoadSnapshots() As Integer
        Dim i As Integer
        Dim path As String
        Dim Errors As Integer
        Dim FirstTime As Boolean

        wSnapshotOriginalWidth = 0 : wSnapshotOriginalHeight = 0
        If TotalSnapshots > 0 Then
            ' ReDim with an upper bound gives TotalSnapshots + 1 slots. This matches the loop over
            ' frames 0 through TotalSnapshots inclusive, each named prefix plus index plus .jpg.
            ReDim wImage(TotalSnapshots)
            path = Project.Paths.VideoSnapshotsPath & "\"
            Errors = 0
            FirstTime = True
            For i = 0 To TotalSnapshots
                Try
                    ' The full path gives the system's separators: GDI+ opens the file itself.
                    wImage(i) = Image.FromFile(IO.Path.GetFullPath(path & FilePrefix & i & ".jpg"))
                    ' The first frame that loads, not necessarily frame 0, fixes the unscaled
                    ' size. If no frame loads, the size stays 0.
                    If FirstTime Then
                        wSnapshotOriginalWidth = wImage(i).Width
                        wSnapshotOriginalHeight = wImage(i).Height
                        FirstTime = False
                    End If
                Catch ex As Exception
                    wImage(i) = Nothing
                    Errors += 1
                End Try
            Next

            Return Errors
        Else
            wImage = Nothing
            Return -1
        End If
    End Function


    Public Function Util_GetNearestSnapshotIndex(ByVal Sec As Double) As Integer
        Dim tmp As Double

        ' Divides by the interval and rounds to the nearest frame: at 2 s per frame, 7.4 s gives
        ' 3.7 and frame 4. Math.Round rounds halves to even, so 5 s gives 2.5 and frame 2.
        tmp = Sec / wSnapshotsIntervalSecs

        Return CInt(Math.Round(tmp))
    End Function


    ''' <summary>
    ''' Unlike RemoveVideo, this keeps the loaded frames, raises no message, and sets the count to
    ''' -1 rather than 0.
    ''' </summary>
    Public Sub ClearCurrentVideo()
        wVideoFile = ""
        wTotalSnapshots = -1
    End Sub


    Public Function Clone() As Object Implements ICloneable.Clone
        Return MemberwiseClone()
    End Function

    ''' <summary>
    ''' Only settings are saved. The frames are rebuilt from the snapshot folder on load.
    ''' </summary>
    Public Function GetSaveData1() As VideoInfo_SaveData
        Dim tmp As New VideoInfo_SaveData

        With tmp
            .wSnapshotCurrentRatio = wSnapshotCurrentRatio
            .wSnapshotsIntervalSecs = wSnapshotsIntervalSecs
            .wTotalSnapshots = wTotalSnapshots
            .wVideoFile = wVideoFile
            .SnapshotPrefix = FilePrefix
        End With

        Return tmp
    End Function

    Public Function LoadData1(ByVal wObj As VideoInfo_SaveData) As Boolean
        With wObj
            wSnapshotCurrentRatio = .wSnapshotCurrentRatio
            wSnapshotsIntervalSecs = .wSnapshotsIntervalSecs
            wTotalSnapshots = .wTotalSnapshots
            wVideoFile = .wVideoFile
            FilePrefix = .SnapshotPrefix
        End With

        ' Unlike SetVideoFile, this keeps the saved zoom ratio and sends no VideoChanged message.
        LoadSnapshots()
    End Function

    Public Class MessageData_PosChanged
        Private wPos As Double

        Public ReadOnly Property NewPositionSecs() As Double
            Get
                Return wPos
            End Get
        End Property


        Public Sub New(ByVal NewPosition As Double)
            wPos = NewPosition
        End Sub
    End Class

End Class
