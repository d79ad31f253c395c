' Stand-in for the DirectShowLib interop library: DirectShow is Windows only. Only the members that
' VideoTools' DirectShow path calls are here. That path runs only when Media Foundation fails to
' start; the stand-in graph builds no graph and answers E_NOTIMPL, so the path ends in its own
' error message.
Imports System.Runtime.InteropServices

Public Interface IMediaSample
End Interface

Public Interface IReferenceClock
End Interface

Public Interface ISampleGrabberCB
    Function SampleCB(ByVal SampleTime As Double, ByVal pSample As IMediaSample) As Integer
    Function BufferCB(ByVal SampleTime As Double, ByVal pBuffer As IntPtr, ByVal BufferLen As Integer) As Integer
End Interface

Public Enum PinDirection
    Input
    Output
End Enum

Public Structure PinInfo
    Public dir As PinDirection
    Public name As String
End Structure

Public Structure FilterInfo
    Public achName As String
End Structure

Public Interface IPin
    Function QueryPinInfo(ByRef pInfo As PinInfo) As Integer
    Function EnumMediaTypes(ByRef ppEnum As IEnumMediaTypes) As Integer
    Function ConnectedTo(ByRef ppPin As IPin) As Integer
    Function ConnectionMediaType(ByVal pmt As AMMediaType) As Integer
    Function Disconnect() As Integer
    Function Connect(ByVal pReceivePin As IPin, ByVal pmt As AMMediaType) As Integer
End Interface

Public Interface IEnumPins
    Function [Next](ByVal cPins As Integer, ByVal ppPins() As IPin, ByVal pcFetched As IntPtr) As Integer
End Interface

Public Interface IEnumMediaTypes
    Function [Next](ByVal cMediaTypes As Integer, ByVal ppMediaTypes() As AMMediaType, ByVal pcFetched As IntPtr) As Integer
End Interface

Public Interface IEnumFilters
    Function [Next](ByVal cFilters As Integer, ByVal ppFilter() As IBaseFilter, ByVal pcFetched As IntPtr) As Integer
End Interface

Public Interface IBaseFilter
    Function EnumPins(ByRef ppEnum As IEnumPins) As Integer
    Function FindPin(ByVal Id As String, ByRef ppPin As IPin) As Integer
    Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer
End Interface

Public Interface IGraphBuilder
    Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer
    Function AddSourceFilter(ByVal lpcwstrFileName As String, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer
    Function Connect(ByVal ppinOut As IPin, ByVal ppinIn As IPin) As Integer
    Function EnumFilters(ByRef ppEnum As IEnumFilters) As Integer
End Interface

Public Interface IFilterGraph2
    Inherits IGraphBuilder
    Function RenderFile(ByVal lpcwstrFile As String, ByVal lpcwstrPlayList As String) As Integer
    Function FindFilterByName(ByVal pName As String, ByRef ppFilter As IBaseFilter) As Integer
    Function RemoveFilter(ByVal pFilter As IBaseFilter) As Integer
End Interface

Public Interface IMediaControl
    Function Run() As Integer
    Function [Stop]() As Integer
    Function Pause() As Integer
End Interface

Public Enum WindowStyle
    Child = &H40000000
End Enum

Public Interface IVideoWindow
    Function put_Caption(ByVal caption As String) As Integer
    Function get_Width(ByRef pWidth As Integer) As Integer
    Function get_Height(ByRef pHeight As Integer) As Integer
    Function put_Width(ByVal Width As Integer) As Integer
    Function put_Height(ByVal Height As Integer) As Integer
    Function put_Left(ByVal Left As Integer) As Integer
    Function put_Top(ByVal Top As Integer) As Integer
    Function put_Owner(ByVal Owner As IntPtr) As Integer
    Function put_WindowStyle(ByVal WindowStyle As WindowStyle) As Integer
End Interface

Public Enum EventCode
    Complete = 1
End Enum

Public Interface IMediaEvent
    Function GetEvent(ByRef lEventCode As EventCode, ByRef lParam1 As IntPtr, ByRef lParam2 As IntPtr, ByVal msTimeout As Integer) As Integer
    Function FreeEventParams(ByVal lEvCode As EventCode, ByVal lParam1 As IntPtr, ByVal lParam2 As IntPtr) As Integer
End Interface

Public Interface IMediaFilter
    Function SetSyncSource(ByVal pClock As IReferenceClock) As Integer
End Interface

<Flags()> Public Enum AMSeekingSeekingCapabilities
    None = 0
    CanSeekAbsolute = 1
    CanSeekForwards = 2
    CanSeekBackwards = 4
    CanGetCurrentPos = 8
    CanGetStopPos = 16
    CanGetDuration = 32
End Enum

<Flags()> Public Enum AMSeekingSeekingFlags
    NoPositioning = 0
    AbsolutePositioning = 1
End Enum

Public Interface IMediaSeeking
    Function GetCapabilities(ByRef pCapabilities As AMSeekingSeekingCapabilities) As Integer
    Function GetDuration(ByRef pDuration As Long) As Integer
    Function SetPositions(ByVal pCurrent As Long, ByVal dwCurrentFlags As AMSeekingSeekingFlags, ByVal pStop As Long, ByVal dwStopFlags As AMSeekingSeekingFlags) As Integer
End Interface

<StructLayout(LayoutKind.Sequential)> Public Class AMMediaType
    Public majorType As Guid
    Public subType As Guid
    Public formatType As Guid
    Public formatPtr As IntPtr
End Class

Public Interface ISampleGrabber
    Function SetMediaType(ByVal pmt As AMMediaType) As Integer
    Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer
    Function SetBufferSamples(ByVal BufferThem As Boolean) As Integer
    Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer
End Interface

<StructLayout(LayoutKind.Sequential, Pack:=2)> Public Class WaveFormatEx
    Public wFormatTag As Short
    Public nChannels As Short
    Public nSamplesPerSec As Integer
    Public nAvgBytesPerSec As Integer
    Public nBlockAlign As Short
    Public wBitsPerSample As Short
    Public cbSize As Short
End Class

<StructLayout(LayoutKind.Sequential)> Public Structure BitmapInfoHeader
    Public Size As Integer
    Public Width As Integer
    Public Height As Integer
    Public Planes As Short
    Public BitCount As Short
    Public Compression As Integer
    Public ImageSize As Integer
    Public XPelsPerMeter As Integer
    Public YPelsPerMeter As Integer
    Public ClrUsed As Integer
    Public ClrImportant As Integer
End Structure

<StructLayout(LayoutKind.Sequential)> Public Class VideoInfoHeader
    Public SrcRect As Rectangle32
    Public TargetRect As Rectangle32
    Public BitRate As Integer
    Public BitErrorRate As Integer
    Public AvgTimePerFrame As Long
    Public BmiHeader As BitmapInfoHeader
End Class

<StructLayout(LayoutKind.Sequential)> Public Structure Rectangle32
    Public left, top, right, bottom As Integer
End Structure

Public Class MediaType
    Public Shared ReadOnly Video As New Guid("73646976-0000-0010-8000-00aa00389b71")
    Public Shared ReadOnly Audio As New Guid("73647561-0000-0010-8000-00aa00389b71")
End Class

Public Class FormatType
    Public Shared ReadOnly VideoInfo As New Guid("05589f80-c356-11ce-bf01-00aa0055595a")
    Public Shared ReadOnly WaveEx As New Guid("05589f81-c356-11ce-bf01-00aa0055595a")
End Class

''' <summary>Finds a filter's pin: the stand-in filters have none.</summary>
Public Class DsFindPin
    ''' <summary>
    ''' Always returns Nothing, whatever filter, direction or index is passed, unlike DirectShowLib,
    ''' which returns the pin at that index and gives Nothing only when there is none.
    ''' </summary>
    Public Shared Function ByDirection(ByVal vSource As IBaseFilter, ByVal vDir As PinDirection, ByVal iIndex As Integer) As IPin
        Return Nothing
    End Function
End Class

Public Class MediaSubType
    Public Shared ReadOnly RGB24 As New Guid("e436eb7d-524f-11ce-9f53-0020af0ba770")
    Public Shared ReadOnly PCM As New Guid("00000001-0000-0010-8000-00aa00389b71")
End Class

Public Class DsError
    Public Shared Sub ThrowExceptionForHR(ByVal hr As Integer)
        ' As in DirectShowLib, only a negative hr throws, but the message here is one fixed text
        ' with the hex code, where DirectShowLib uses the error's own description.
        If hr < 0 Then Throw New COMException("DirectShow is not available on this system (0x" & hr.ToString("X8") & ")", hr)
    End Sub
End Class

''' <summary>Base of the stand-in filters: no pins, no filter data.</summary>
Public MustInherit Class StandInFilter
    Implements IBaseFilter
    Protected Const E_NOTIMPL As Integer = &H80004001

    Public Function EnumPins(ByRef ppEnum As IEnumPins) As Integer Implements IBaseFilter.EnumPins
        Return E_NOTIMPL
    End Function
    Public Function FindPin(ByVal Id As String, ByRef ppPin As IPin) As Integer Implements IBaseFilter.FindPin
        Return E_NOTIMPL
    End Function
    Public Function QueryFilterInfo(ByRef pInfo As FilterInfo) As Integer Implements IBaseFilter.QueryFilterInfo
        Return E_NOTIMPL
    End Function
End Class

Public Class NullRenderer
    Inherits StandInFilter
End Class

Public Class SampleGrabber
    Inherits StandInFilter
    Implements ISampleGrabber

    ''' <summary>
    ''' Every sample grabber call is refused with E_NOTIMPL, where the real grabber accepts a media
    ''' type, buffering and a callback, so no callback is ever registered here.
    ''' </summary>
    Public Function SetMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.SetMediaType
        Return E_NOTIMPL
    End Function
    Public Function GetConnectedMediaType(ByVal pmt As AMMediaType) As Integer Implements ISampleGrabber.GetConnectedMediaType
        Return E_NOTIMPL
    End Function
    Public Function SetBufferSamples(ByVal BufferThem As Boolean) As Integer Implements ISampleGrabber.SetBufferSamples
        Return E_NOTIMPL
    End Function
    Public Function SetCallback(ByVal pCallback As ISampleGrabberCB, ByVal WhichMethodToCallback As Integer) As Integer Implements ISampleGrabber.SetCallback
        Return E_NOTIMPL
    End Function
End Class

''' <summary>The filter graph manager: it can build no graph here.</summary>
Public Class FilterGraph
    Implements IFilterGraph2, IMediaControl, IMediaEvent, IMediaFilter, IMediaSeeking, IVideoWindow
    Private Const E_NOTIMPL As Integer = &H80004001

    ''' <summary>
    ''' Refuses without opening the file, where DirectShow would build a playback graph for it.
    ''' </summary>
    Public Function RenderFile(ByVal lpcwstrFile As String, ByVal lpcwstrPlayList As String) As Integer Implements IFilterGraph2.RenderFile
        Return E_NOTIMPL
    End Function
    Public Function FindFilterByName(ByVal pName As String, ByRef ppFilter As IBaseFilter) As Integer Implements IFilterGraph2.FindFilterByName
        Return E_NOTIMPL
    End Function
    Public Function RemoveFilter(ByVal pFilter As IBaseFilter) As Integer Implements IFilterGraph2.RemoveFilter
        Return E_NOTIMPL
    End Function
    Public Function Pause() As Integer Implements IMediaControl.Pause
        Return E_NOTIMPL
    End Function
    Public Function SetPositions(ByVal pCurrent As Long, ByVal dwCurrentFlags As AMSeekingSeekingFlags, ByVal pStop As Long, ByVal dwStopFlags As AMSeekingSeekingFlags) As Integer Implements IMediaSeeking.SetPositions
        Return E_NOTIMPL
    End Function
    ' No graph, so no video window: every call is refused.
    Public Function put_Caption(ByVal caption As String) As Integer Implements IVideoWindow.put_Caption
        Return E_NOTIMPL
    End Function
    Public Function get_Width(ByRef pWidth As Integer) As Integer Implements IVideoWindow.get_Width
        Return E_NOTIMPL
    End Function
    Public Function get_Height(ByRef pHeight As Integer) As Integer Implements IVideoWindow.get_Height
        Return E_NOTIMPL
    End Function
    Public Function put_Width(ByVal Width As Integer) As Integer Implements IVideoWindow.put_Width
        Return E_NOTIMPL
    End Function
    Public Function put_Height(ByVal Height As Integer) As Integer Implements IVideoWindow.put_Height
        Return E_NOTIMPL
    End Function
    Public Function put_Left(ByVal Left As Integer) As Integer Implements IVideoWindow.put_Left
        Return E_NOTIMPL
    End Function
    Public Function put_Top(ByVal Top As Integer) As Integer Implements IVideoWindow.put_Top
        Return E_NOTIMPL
    End Function
    Public Function put_Owner(ByVal Owner As IntPtr) As Integer Implements IVideoWindow.put_Owner
        Return E_NOTIMPL
    End Function
    Public Function put_WindowStyle(ByVal WindowStyle As WindowStyle) As Integer Implements IVideoWindow.put_WindowStyle
        Return E_NOTIMPL
    End Function

    Public Function AddFilter(ByVal pFilter As IBaseFilter, ByVal pName As String) As Integer Implements IGraphBuilder.AddFilter
        Return E_NOTIMPL
    End Function
    Public Function AddSourceFilter(ByVal lpcwstrFileName As String, ByVal lpcwstrFilterName As String, ByRef ppFilter As IBaseFilter) As Integer Implements IGraphBuilder.AddSourceFilter
        Return E_NOTIMPL
    End Function
    Public Function Connect(ByVal ppinOut As IPin, ByVal ppinIn As IPin) As Integer Implements IGraphBuilder.Connect
        Return E_NOTIMPL
    End Function
    Public Function EnumFilters(ByRef ppEnum As IEnumFilters) As Integer Implements IGraphBuilder.EnumFilters
        Return E_NOTIMPL
    End Function
    ''' <summary>
    ''' Run is refused, so no sample ever flows and no Complete event is ever produced.
    ''' </summary>
    Public Function Run() As Integer Implements IMediaControl.Run
        Return E_NOTIMPL
    End Function
    ''' <summary>
    ''' Stop returns 0, unlike the other graph calls, so stopping the graph never fails here even
    ''' though nothing was running.
    ''' </summary>
    Public Function [Stop]() As Integer Implements IMediaControl.Stop
        Return 0
    End Function
    Public Function GetEvent(ByRef lEventCode As EventCode, ByRef lParam1 As IntPtr, ByRef lParam2 As IntPtr, ByVal msTimeout As Integer) As Integer Implements IMediaEvent.GetEvent
        Return E_NOTIMPL
    End Function
    ''' <summary>
    ''' Returns 0 without freeing anything, since GetEvent never hands out parameters in this stub.
    ''' </summary>
    Public Function FreeEventParams(ByVal lEvCode As EventCode, ByVal lParam1 As IntPtr, ByVal lParam2 As IntPtr) As Integer Implements IMediaEvent.FreeEventParams
        Return 0
    End Function
    Public Function SetSyncSource(ByVal pClock As IReferenceClock) As Integer Implements IMediaFilter.SetSyncSource
        Return E_NOTIMPL
    End Function
    Public Function GetCapabilities(ByRef pCapabilities As AMSeekingSeekingCapabilities) As Integer Implements IMediaSeeking.GetCapabilities
        Return E_NOTIMPL
    End Function
    Public Function GetDuration(ByRef pDuration As Long) As Integer Implements IMediaSeeking.GetDuration
        Return E_NOTIMPL
    End Function
End Class

Namespace DES
    Public Interface IMediaDet
        Function put_Filename(ByVal newVal As String) As Integer
        Function get_OutputStreams(ByRef pVal As Integer) As Integer
        Function put_CurrentStream(ByVal newVal As Integer) As Integer
        Function get_StreamLength(ByRef pVal As Double) As Integer
        Function get_StreamType(ByRef pVal As Guid) As Integer
        Function get_StreamMediaType(ByVal pVal As AMMediaType) As Integer
    End Interface

    ''' <summary>The media detector: it reads no file here.</summary>
    Public Class MediaDet
        Implements IMediaDet
        Private Const E_NOTIMPL As Integer = &H80004001
        ''' <summary>
        ''' Refuses every path, so the detector never learns of a file and reports no streams, where
        ''' DirectShow's media detector opens the file.
        ''' </summary>
        Public Function put_Filename(ByVal newVal As String) As Integer Implements IMediaDet.put_Filename
            Return E_NOTIMPL
        End Function
        Public Function get_OutputStreams(ByRef pVal As Integer) As Integer Implements IMediaDet.get_OutputStreams
            Return E_NOTIMPL
        End Function
        Public Function put_CurrentStream(ByVal newVal As Integer) As Integer Implements IMediaDet.put_CurrentStream
            Return E_NOTIMPL
        End Function
        Public Function get_StreamLength(ByRef pVal As Double) As Integer Implements IMediaDet.get_StreamLength
            Return E_NOTIMPL
        End Function
        Public Function get_StreamType(ByRef pVal As Guid) As Integer Implements IMediaDet.get_StreamType
            Return E_NOTIMPL
        End Function
        Public Function get_StreamMediaType(ByVal pVal As AMMediaType) As Integer Implements IMediaDet.get_StreamMediaType
            Return E_NOTIMPL
        End Function
    End Class
End Namespace
