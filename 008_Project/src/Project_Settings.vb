Imports System.Xml.Serialization
Imports GlobalDefinitions
Imports AudioEngine

Public Class Project_Settings
    ''' <summary>
    ''' Excluded from XML so the settings serialize without the whole project. It must be set again
    ''' after loading.
    ''' </summary>
    <XmlIgnore()> Public Project As ProjectClass

#Region "       Export Settings and Options"
    Public Class clsExportSettings
        Public LastStillImagePath As String
        Public WMF_UseDefaultSettings As Boolean = True
        Public WMF_VideoKbps As Integer = -1
        Public WMF_AudioBytesPerSec As Integer = -1
    End Class
    Public ExportSettings As New clsExportSettings

#End Region


#Region "       Time Signature Views"
    'Time Signatures
    '   Marks having hierarchical pens / highlighted pens (see Class GridView_TimeBar
    '   These are the user default settings for tramline views (viz. normally only every 4th bar)
    '   Each new time signature change introduces defualt settings for the user to easily change. (As defined by the user)
    '       (see Function OnPropertyChanged_Time_TimeSig)
    '   NB TimeSignature MidsiEvents are defined - Data(0) = Num of Bars; Data(1)=Num of beats per bar (MUST be divded into 4 - so all beats last a quarter note or a one unit of a multiple of quarterNotes)

    <XmlIgnore()> Public ReadOnly DefaultTimeSignatureViewSetting As New TimeSignatureView()

    Public Class TimeSignatureView
        Implements ICloneable
        Public HPenBeats As Double = 1
        Public HPen2Beats As Double = 4
        Public TSEventID As Long

        ''' <summary>
        ''' A shallow copy is enough because all fields are value types.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return MemberwiseClone()
        End Function
    End Class

    Public TimeSignatureViewSettingsList As New List(Of TimeSignatureView)

    ''' <summary>
    ''' Not a pure lookup: a missing entry is created and added to the list on first access. It
    ''' needs Project and a time signature event with this ID.
    ''' </summary>
    <XmlIgnore()> Default Public ReadOnly Property TimeSignatureViewSettings(ByVal EventID As Long) As TimeSignatureView
        Get
            Dim A As TimeSignatureView = pvGetTimeSignatureView(EventID)
            If A IsNot Nothing Then Return A
            'if none found with this EventID then an existing timeSig exist before this - and its like its pwn setting are used
            Dim PrevTSobj As MidiEvent = Project_Util.FindMidiEventInList(EventID, Project.TimeSignatureList)
            Dim TS As New TimeSignatureView
            For Each M As MidiEvent In Project.TimeSignatureList
                If M.ID = EventID Then Continue For
                ' The existing entry is moved to EventID, and its clone stays with the other
                ' event's ID, so both events end up with equal settings.
                If M.IsRawDataEqualTO(PrevTSobj) Then 'If the time signature data is the same then link their settings - otherwise may get duplicate settings or unconnected settings
                    Dim TS_Setting As TimeSignatureView = pvGetTimeSignatureView(M.ID)
                    If TS_Setting IsNot Nothing Then
                        TS = CType(TS_Setting.Clone, TimeSignatureView)
                        TS_Setting.TSEventID = EventID
                        TimeSignatureViewSettingsList.Add(TS)
                        Return TS_Setting 'TS Setting will note be attached to the timesignature because it already has one for same time Sig
                    End If
                End If
            Next

            TS.TSEventID = EventID
            ' Data(1) is an exponent: a beat lasts 4 / 2^Data(1) quarter notes. Data(1)=2 gives
            ' 4/4 as HPenBeats 1 and HPen2Beats 4.
            If PrevTSobj.Data(1) = 2 Then 'IF Binary - 2 beats every bar
                TS.HPenBeats = 1 '1/2
                TS.HPen2Beats = PrevTSobj.Data(0)  'the num bar
            Else
                'if Triplets / 6/8 --- nice triples groupings + every beat has no droops
                '                       - if N% 11 you will have 11 quarters grouped as 3 3 3 2
                'then the first of each hierarchical tramline grouping will have a triad long tramline
                If PrevTSobj.Data(1) = 3 And PrevTSobj.Data(0) Mod 3 = 0 Then
                    ' For example, 6/8 (Data(0)=6, Data(1)=3) gives a mark every 1.5 quarter notes
                    ' and a bar of 6 * 0.5 = 3.
                    TS.HPenBeats = 1.5
                Else
                    ' For example, 7/8 gives 4/8 = 0.5 and a bar end at 7 * 0.5 = 3.5 quarter
                    ' notes.
                    TS.HPenBeats = 4 / (2 ^ (PrevTSobj.Data(1)))  'Best for all other bars
                End If
                TS.HPen2Beats = PrevTSobj.Data(0) * (4 / (2 ^ (PrevTSobj.Data(1))))  'The Ending tramline
            End If
            TimeSignatureViewSettingsList.Add(TS)
            Return TS
        End Get
    End Property
    Private Function pvGetTimeSignatureView(ByVal EventID As Long) As TimeSignatureView
        For Each TS As TimeSignatureView In TimeSignatureViewSettingsList
            If TS.TSEventID = EventID Then Return TS
        Next
        Return Nothing
    End Function

#End Region


    Public GridView() As Boolean = New Boolean() {False, False, False, True}

    Public ShowBottomPanel As Boolean = True

    ''' <summary>
    ''' Not saved, so it is always False after loading.
    ''' </summary>
    <XmlIgnore()> Public WorkInMusicalTime As Boolean = False

    Public MultipleInputs As Boolean = False

#Region "       Record Settings"
    Enum RecordModeENUM
        Overlap
        PunchIn
        PunchInWithMute
    End Enum
    Public RecordMode As RecordModeENUM = RecordModeENUM.Overlap
    Public RecordingCounter As Integer = 1
#End Region

    Public JumpBackAfterPlayback As Boolean = True

    Public Sub New(ByVal Project As ProjectClass)
        Me.Project = Project
    End Sub

    ''' <summary>
    ''' Needed by XmlSerializer. Project stays Nothing until set.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
