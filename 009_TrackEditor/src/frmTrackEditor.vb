' Declares the state of the track editor form, which shows a project's channels on a beat-based
' grid with a ruler, zoom limits, automation editing and a video preview bar. The constructor
' builds the designer controls, and Dispose releases the designer's component container. Most
' fields here carry state between separate mouse events, such as the press position, the drag mode
' and the clip-alignment settings. The project instance, the move-key timer, the VU meter timer,
' the playback cursor and the video form are declared WithEvents, so handler methods can attach to
' their events with Handles clauses.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Threading
Imports System.ComponentModel.Design
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports BriteRel
Imports Project.ProjectInterfaces
Imports System.Linq
Imports Project.Constants
Imports Project.Utilities

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTrackEditor
    Inherits System.Windows.Forms.Form
    Implements Project.ProjectInterfaces.iTrackEditorForm


#Region "Controls"

#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because it creates the controls the rest of the form
    ''' works with.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the designer
        ' components throws.
        Try
            ' Components are disposed only when disposing is True, and only if the designer
            ' created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub


#Region "Fields"
    ''' <summary>
    ''' Each form instance creates its own ProjectClass, and WithEvents lets this form handle that
    ''' project's events.
    ''' </summary>
    Public WithEvents wProject As New Project.ProjectClass
    Public iMainFormObj As iMainForm


    'counters used to calculate the audio channel and automation line height while adding them to the grid (position of the new channel)
    Dim AddY As Integer
    Dim EventsStartX As Integer = BriteRel.DPI.ScaleX(327)
    Dim DefaultPixelsPerBeat As Integer = BriteRel.DPI.ScaleX(16) 'initial PixelsPerBeat

    'I need to store this value to understand when the ViewPixelsPerBeat change
    Dim ViewPixelsPerBeat As Double = DefaultPixelsPerBeat

    Dim wMode As GFTrackEventsCtrlParentClass.TrackEditorModeENUM


    Dim pvDragDropChannelID As Long


    ''' <summary>
    ''' This plain Object is suited to be a SyncLock target, because no other code can hold a
    ''' reference to it.
    ''' </summary>
    Dim frmThreadTimer_Lock As New Object


#End Region

#Region "Form stuff"

    ' prevent the form From closing when the user clicks on the "Close" Button
    ' Not very user friendly BUT at this stage prevent any unwanted problem related to closing-opening the form
    Protected Const CP_NOCLOSE_BUTTON As Integer = &H200

#End Region

#Region "Channels Variables"


    ''' <summary>
    ''' The list starts empty rather than Nothing, so code can add to it or loop over it without a
    ''' null check.
    ''' </summary>
    Dim Channels As List(Of ChannelData) = New List(Of ChannelData)

#End Region

#Region "Drawing and Canvas"

    Dim BottomPanel_Pen As New Pen(Color.Black, BriteRel.DPI.ScaleY(1))

#End Region

#Region "Context Menu Variables"
    ' Used to control when the EditorContextMenu will handle the click event of the menu items
    Private GlobalContextMenu_ClickedItem As String

    'Events Context Menu
    Dim AudioEvent_ContextMenu As New ContextMenu
    Dim AutomationPoint_ContextMenu As New ContextMenu
    Dim AutomationLine_ContextMenu As New ContextMenu
    Dim ChannelTitleBar_ContextMenu As New ContextMenu


#End Region


#Region "Mouse Move Variables"

    ''' <summary>
    ''' An alpha of 200 out of 255 draws the cursor as a partly see-through blue line, two
    ''' DPI-scaled pixels wide.
    ''' </summary>
    Dim CursorPen As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(200, Color.Blue), BriteRel.DPI.ScaleX(2))

    Dim AllowPlaybackScroll As Boolean = True


#End Region

#Region "Variables"

    Dim MouseDownSender_HashCode As Integer
    Dim MouseDownX As Integer
    Dim MouseDownY As Integer
    Dim MouseDownBeatPos As Double
    Dim MouseDownAddY As Integer
    Dim MoveStarted As Boolean
    Dim MoveTolerancePixels As Integer = BriteRel.DPI.ScaleX(4)
    Dim MoveClickedEventID As Long
    Dim MoveStartTrackID As Long
    Dim MoveAutomation_PrevValue As Double
    Dim MoveAutomation_Factor As Double
    Dim MoveAutomation_ClickedPointID As Long
    Dim MouseDownStartTrackID As Long
    Dim MoveEventsVertically As Boolean

    Dim EvHandling_CancelAutoScroll As Boolean

    Dim Brush_SelectAllTracks As Boolean
    Dim SelectionBoxMinSize As Integer = BriteRel.DPI.ScaleX(4)
    Dim PrevDifX As Double
    Dim PrevDifY As Integer
    Dim PrevMouseX As Integer

    ''' <summary>
    ''' A Windows.Forms.Timer raises Tick on the UI thread, so its handler can touch controls
    ''' directly.
    ''' </summary>
    Dim WithEvents Move_CheckKeysTimer As New System.Windows.Forms.Timer

    Dim VerticalMoveMode As WorkMode_Enum
    Dim MouseHandlingMode As MouseHandlingMode_Enum

#End Region


#Region "Protected properties"





#End Region


    'VERTICAL MOVE
    Dim ChannelCtrl_VerticalMove As ChannelCtrl_VerticalMove_STRUCT

    'VERTICAL RESIZE
    Dim ChannelCtrl_VerticalResizingInfo As ChannelCtrl_VerticalResize_STRUCT


#Region "Alignment to Clips Variables"

    Private ReadOnly wAlignToClip_TolerancePixels As Integer = BriteRel.DPI.ScaleX(3)


    Dim wAlignToClips As Boolean = True


    Dim AlignToClipsData As New AlignToClipsData_Class

#End Region

#Region " Middle Button Scroll"



    Dim MiddleButtonScroll As New MiddleButtonScrollClass

    ''' <summary>
    ''' Like the move timer, this timer ticks on the UI thread.
    ''' </summary>
    Dim WithEvents VUMeterTimer As New System.Windows.Forms.Timer



    Dim PrevTempoMap As Integer
    Dim WithEvents PlaybackCursor As Project.PlaybackCursor
    Public AlignXValue As Double = 0 ' initial value

    Dim ViewBeatPos As Double
    Dim ViewGridStepBeats As Double = 0
    Dim ViewGridXPos() As Byte
    ''' <summary>
    ''' Slot 0 holds Nothing, so any code drawing with these pens must skip that index. Slot 1 is a
    ''' lighter LightGray (+20) and slot 2 is a darker one (-30). Slot 3 is the shared system pen
    ''' Pens.LightGray, which must not be disposed.
    ''' </summary>
    Dim ViewGridPens() As Pen = New Pen() {Nothing, New Pen(GlobalDefinitions.Util.ColorBrightness(Color.LightGray, 20)), New Pen(GlobalDefinitions.Util.ColorBrightness(Color.LightGray, -30)), Pens.LightGray}

    Dim RulerPen As New Pen(Color.Black)

    ''' <summary>
    ''' Because the unit is GraphicsUnit.Pixel, these fonts render at 10 and 11 pixels however the
    ''' system font scaling is set.
    ''' </summary>
    Dim RulerTimeCaptionFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Dim RulerTimeCaptionFontBold As New Font("Arial", 11, FontStyle.Bold, GraphicsUnit.Pixel)


#End Region

#Region "Zoom controls variables"


    ''' <summary>
    ''' Zoom is limited to the scaled range of 8 to 512 pixels per beat. For example, the default of
    ''' 16 sits near the bottom of that range.
    ''' </summary>
    Private ReadOnly MaxPixelsPerBeat As Double = BriteRel.DPI.ScaleX(512)
    Private ReadOnly MinPixelsPerBeat As Double = BriteRel.DPI.ScaleX(8)

    ''' <summary>
    ''' Unlike the other pixel values in this form, these two constants are not DPI-scaled.
    ''' </summary>
    Const MinRulerLineDistance As Integer = 4

    Const MinGridDistance As Integer = 8 'pixels

    Dim UpdateZoom_IgnoreTrackBarFLAG As Boolean = False


#End Region

#Region "VideoBar Data"
    ''' <summary>
    ''' The field is typed as Form, so WithEvents handlers can only attach to Form events.
    ''' Preview-specific calls go through ifrmVideo instead.
    ''' </summary>
    Dim WithEvents wfrmVideo As Form 'frmVideo class variable to handle the video handle



    Dim ifrmVideo As ifrmVideoPreview

    Dim wVideoBar_CacheBitmap As Bitmap

    Dim VideoBar_PrevBeatPos As Double
    ''' <summary>
    ''' This field is an Integer while ViewPixelsPerBeat is a Double, so any zoom value stored here
    ''' is converted to a whole number.
    ''' </summary>
    Dim VideoBar_PrevViewPixelsPerBeat As Integer
    Dim VideoBar_PrevSnapshotWidth As Integer


#End Region


End Class
