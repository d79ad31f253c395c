''' <summary>
''' Converts between sample positions, beats and tempo, using either one fixed BPM or a tempo map of
''' contiguous regions that TempoChanged builds from the tempo events. Each map lookup takes an
''' optional ByRef index of the region used last and checks that region first. Failing that, it
''' scans forward from the next region or restarts from the first, so steady playback mostly hits
''' the cached region. The lock object comes from the caller and guards the mode flag and the swap
''' of the map. Init must run before map lookups.
''' </summary>
Public Class MidiClock

    Dim wLock As Object
    Public BPM As Double = 60
    Public SampleRate As Integer
    Public TempoEvents As List(Of MidiEvent)

    ''' <summary>
    ''' One span of constant tempo. Its end sample and end beat equal the next region's start, so a
    ''' position on a boundary matches both regions and the scans return the earlier one.
    ''' </summary>
    Public Class TempoRegion
        Public StartSampleN As Long
        Public EndSampleN As Long
        Public BPM As Double
        Public StartBeatN As Double
        Public EndBeatN As Double
    End Class
    Dim wSingleBPM_Mode As Boolean = True
    Public Property SingleBPM_Mode As Boolean
        Get
            SyncLock wLock
                Return wSingleBPM_Mode
            End SyncLock
        End Get
        Set(ByVal value As Boolean)
            SyncLock wLock
                wSingleBPM_Mode = value
            End SyncLock
        End Set
    End Property

    Dim wTempoMap() As TempoRegion
    Dim TotalTempoMaps As Integer
    ''' <summary>
    ''' In single-BPM mode, Index is ignored and a new region is returned each time, covering sample
    ''' 0 to 4294967296 at the current BPM.
    ''' </summary>
    Default Public ReadOnly Property TempoMap(ByVal Index As Integer) As TempoRegion
        Get
            If wSingleBPM_Mode Then
                Return New TempoRegion() With {.BPM = Me.BPM, .StartSampleN = 0, .EndSampleN = 4294967296, .StartBeatN = 0, .EndBeatN = 2147483648}
            Else
                Return wTempoMap(Index)
            End If
        End Get
    End Property



    Public Function GetLastTempoBPM() As Double
        SyncLock wLock
            If wSingleBPM_Mode Then Return Me.BPM
            ' This is the map's last region, the one stretched to beat 2147483648.
            Return wTempoMap(TotalTempoMaps).BPM
        End SyncLock
    End Function

    ''' <summary>
    ''' Samples per beat are SampleRate / (BPM / 60): at 44100 Hz and 120 BPM that is 22050, so beat
    ''' 2 maps to sample 44100. With a map, the offset from the region's start beat is added to its
    ''' start sample.
    ''' </summary>
    Public Function GetSample_From_BeatN(ByVal BeatN As Double, Optional ByRef PrevUsedTempoMap As Integer = 0) As Long
        If (TempoEvents Is Nothing) Or SingleBPM_Mode Then
            Return CLng(SampleRate / (Me.BPM / 60) * BeatN)
        Else
            If PrevUsedTempoMap > TotalTempoMaps Then PrevUsedTempoMap = 0
            ' A position past the hinted region is searched from the next region on, and an
            ' earlier one restarts from region 0. The index found is written back to the caller's
            ' hint.
            If wTempoMap(PrevUsedTempoMap).StartBeatN <= BeatN And wTempoMap(PrevUsedTempoMap).EndBeatN >= BeatN Then GoTo ItsInRange
            If BeatN > wTempoMap(PrevUsedTempoMap).EndBeatN Then
                PrevUsedTempoMap = SetPosition(BeatN, PrevUsedTempoMap + 1) '- Going towards new tempo regions
            Else
                PrevUsedTempoMap = SetPosition(BeatN) '- Popping back to first tempo regions
            End If
ItsInRange:
            With wTempoMap(PrevUsedTempoMap)
                If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then Return CLng(.StartSampleN + SampleRate / (.BPM / 60) * (BeatN - .StartBeatN))
            End With
            Throw New Exception("MidiClock::GetSample_From_BeatN - Position not found")
        End If
    End Function

    ''' <summary>
    ''' Uses the same hint search as GetSample_From_BeatN, but over sample ranges, and returns that
    ''' region's BPM.
    ''' </summary>
    Public Function GetTempo_At_SampleN(ByVal SampleN As Long, Optional ByRef PrevUsedTempoMap As Integer = 0) As Double
        If (TempoEvents Is Nothing) Or SingleBPM_Mode Then
            Return Me.BPM
        Else
            If PrevUsedTempoMap > TotalTempoMaps Then PrevUsedTempoMap = 0
            If wTempoMap(PrevUsedTempoMap).StartSampleN <= SampleN And wTempoMap(PrevUsedTempoMap).EndSampleN >= SampleN Then GoTo ItsInRange
            If SampleN > wTempoMap(PrevUsedTempoMap).EndSampleN Then
                PrevUsedTempoMap = SetPosition(SampleN, PrevUsedTempoMap + 1) '- Going towards new tempo regions
            Else
                PrevUsedTempoMap = SetPosition(SampleN) '- Popping back to first tempo regions
            End If
ItsInRange:
            With wTempoMap(PrevUsedTempoMap)
                If .StartSampleN <= SampleN And .EndSampleN >= SampleN Then Return .BPM
            End With
            Throw New Exception("MidiClock::GetTempo_At_SampleN - Position not found")
        End If
    End Function
    Public Function GetTempo_At_BeatN(ByVal BeatN As Double, Optional ByRef PrevUsedTempoMap As Integer = 0) As Double
        If (TempoEvents Is Nothing) Or SingleBPM_Mode Then
            Return Me.BPM
        Else
            If PrevUsedTempoMap > TotalTempoMaps Then PrevUsedTempoMap = 0
            If wTempoMap(PrevUsedTempoMap).StartBeatN <= BeatN And wTempoMap(PrevUsedTempoMap).EndBeatN >= BeatN Then GoTo ItsInRange
            If BeatN > wTempoMap(PrevUsedTempoMap).EndBeatN Then
                PrevUsedTempoMap = SetPosition(BeatN, PrevUsedTempoMap + 1) '- Going towards new tempo regions
            Else
                PrevUsedTempoMap = SetPosition(BeatN) '- Popping back to first tempo regions
            End If
ItsInRange:
            With wTempoMap(PrevUsedTempoMap)
                If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then Return .BPM
            End With
            Throw New Exception("MidiClock::GetTempo_At_BeatN - Position not found")
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetSample_From_BeatN: at 44100 Hz and 120 BPM, sample 66150 is 66150 / 22050 =
    ''' beat 3. With a map, the region's start beat is added.
    ''' </summary>
    Public Function GetBeatN_From_Sample(ByVal SampleN As Long, Optional ByRef PrevUsedTempoMap As Integer = 0) As Double
        If (TempoEvents Is Nothing) Or SingleBPM_Mode Then
            Return SampleN / (SampleRate / (Me.BPM / 60))
        Else
            If PrevUsedTempoMap > TotalTempoMaps Then PrevUsedTempoMap = 0
            If wTempoMap(PrevUsedTempoMap).StartSampleN <= SampleN And wTempoMap(PrevUsedTempoMap).EndSampleN >= SampleN Then GoTo ItsInRange
            If SampleN > wTempoMap(PrevUsedTempoMap).EndSampleN Then
                PrevUsedTempoMap = SetPosition(SampleN, PrevUsedTempoMap + 1) '- Going towards new tempo regions
            Else
                PrevUsedTempoMap = SetPosition(SampleN) '- Popping back to first tempo regions
            End If
ItsInRange:
            With wTempoMap(PrevUsedTempoMap)
                If .StartSampleN <= SampleN And .EndSampleN >= SampleN Then Return (SampleN - .StartSampleN) / (SampleRate / (.BPM / 60)) + .StartBeatN
            End With
            Throw New Exception("MidiClock::GetBeatN_From_Sample - Position not found")
        End If
    End Function

    Public Sub Init(ByVal SamplePos As Long)
        ' The count is reset first, so in single-BPM mode, where TempoChanged exits at once, no
        ' count from an earlier map is left behind.
        TotalTempoMaps = -1
        TempoChanged()
        SetPosition(SamplePos)
    End Sub
    Public Sub Start()

    End Sub
    Public Sub [Stop]()

    End Sub

    ''' <summary>
    ''' A linear scan from StartI to EndI inclusive, where EndI -1 means the last region. Returns
    ''' the first region containing SamplePos, or -1. The argument type picks this overload or the
    ''' beat one, so a beat passed as Long is matched against sample ranges.
    ''' </summary>
    Public Function SetPosition(ByVal SamplePos As Long, Optional ByVal StartI As Integer = 0, Optional ByVal EndI As Integer = -1) As Integer
        If EndI = -1 Then EndI = TotalTempoMaps
        For I As Integer = StartI To EndI
            With wTempoMap(I)
                If .StartSampleN <= SamplePos And .EndSampleN >= SamplePos Then Return I
            End With
        Next
        Return -1
    End Function
    Public Function SetPosition(ByVal BeatN As Double, Optional ByVal StartI As Integer = 0, Optional ByVal EndI As Integer = -1) As Integer
        If EndI = -1 Then EndI = TotalTempoMaps
        For I As Integer = StartI To EndI
            With wTempoMap(I)
                If .StartBeatN <= BeatN And .EndBeatN >= BeatN Then Return I
            End With
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Each tempo event closes the open region at its beat and sets its end sample to start sample
    ''' + beat span × 60 / BPM × SampleRate; the next region starts there. At 44100 Hz, 120 BPM from
    ''' beat 0 and 60 BPM from beat 8 give a first region ending at 8 × 0.5 × 44100 = 176400, where
    ''' the second begins. Only events of type Tempo make regions.
    ''' </summary>
    Public Sub TempoChanged()
        If wSingleBPM_Mode Then Exit Sub
        Dim CurTempoMap As TempoRegion
        Dim LastPosition As Long = 0

        If ((Not wSingleBPM_Mode) And ((TempoEvents Is Nothing) OrElse (TempoEvents.Count = 0))) Then Throw New Exception("MidiClock::UpdateTempoList - Empty tempo list")

        Dim TempMap_Internal(TempoEvents.Count - 1) As TempoRegion
        Dim TotalRegions As Integer = 0
        For EventN As Integer = 0 To TempoEvents.Count - 1
            Dim I As MidiEvent = TempoEvents(EventN)
            If I.EventType = MidiEvent.MidiEvent_Type.Tempo Then
                If CurTempoMap IsNot Nothing Then
                    CurTempoMap.EndBeatN = I.BeatN
                    Dim BeatDiff As Double = I.BeatN - CurTempoMap.StartBeatN
                    Dim SampleDifference As Long = CLng(BeatDiff * (60 / CurTempoMap.BPM * SampleRate))
                    CurTempoMap.EndSampleN = SampleDifference + CurTempoMap.StartSampleN
                    LastPosition = CurTempoMap.EndSampleN
                End If
                Dim I2 As New TempoRegion
                With I2
                    .StartSampleN = LastPosition '- Temporarily
                    .BPM = I.FloatData
                    .StartBeatN = I.BeatN
                End With
                CurTempoMap = I2
                TempMap_Internal(TotalRegions) = I2
                TotalRegions += 1
            End If
        Next
        ' The last region is stretched to beat 2147483648, and its end sample is worked out the
        ' same way.
        If CurTempoMap IsNot Nothing Then
            CurTempoMap.EndBeatN = 2147483648
            Dim BeatDiff As Double = CurTempoMap.EndBeatN - CurTempoMap.StartBeatN
            Dim SampleDifference As Long = CLng(BeatDiff * (60 / CurTempoMap.BPM * SampleRate))
            CurTempoMap.EndSampleN = SampleDifference + CurTempoMap.StartSampleN
        End If
        ' Other events in the list take no slot, so the table is cut to the regions made.
        ReDim Preserve TempMap_Internal(TotalRegions - 1)
        ' The map is built in a local array and swapped in, together with its count, under the
        ' shared lock.
        SyncLock wLock
            TotalTempoMaps = TempMap_Internal.Count - 1
            wTempoMap = TempMap_Internal
        End SyncLock
    End Sub

    Public Sub New(ByRef Lock As Object)
        wLock = Lock
        ' The sample rate is read once here, and every conversion uses this field.
        Me.SampleRate = AE.SampleRate
    End Sub
End Class
