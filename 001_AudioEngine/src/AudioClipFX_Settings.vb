' Holds one clip's EQ settings and its ordered list of effects. The list stores only object IDs,
' while the VSTFx objects live in the shared ClipFXPool, through which every add, remove and
' lookup goes. The gain and low-cut setters raise EQPropertyChanged with the band index, which
' lets the connector rebuild one band, and DoEQ tells it whether to filter at all. Clone gives the
' copy its own ID list, and DoFxSnapshot records each plugin's state into VSTDataSnapshot.
Imports System.Xml.Serialization

Public Class AudioClipFX_Settings
    Implements ICloneable

#Region "EQ"
    ''' <summary>
    ''' Shared by all instances, so IDs from any settings object resolve in the same pool.
    ''' </summary>
    Public Shared ClipFXPool As ClipFXPool_Class

    ''' <summary>
    ''' Gains for bands 1 to 5. A value of 0 means the connector skips the band and DoEQ treats it
    ''' as unchanged.
    ''' </summary>
    Private wBand1Gain As Double = 0
    Private wBand2Gain As Double = 0
    Private wBand3Gain As Double = 0
    Private wBand4Gain As Double = 0
    Private wBand5Gain As Double = 0
    Public Shared ReadOnly LowCutFreq As Integer = 100
    ''' <summary>
    ''' Indexed by band number; the connector never reads entry 0, because its band 0 uses
    ''' LowCutFreq.
    ''' </summary>
    Private Shared BandFreqs() As Integer = {0, 40, 125, 500, 2000, 6000}
    Private wLowCutEnabled As Boolean
    ''' <summary>
    ''' For the low cut, NewValue is the Boolean widened to Double, so True arrives as -1.
    ''' </summary>
    Public Event EQPropertyChanged(ByVal BandIndex As Integer, ByVal NewValue As Double)
    Public Event EQBypass(Active As Boolean)

#End Region

#Region "FX"
    <XmlIgnore()> _
    Private pvFXList As New List(Of Long)(10)
    ''' <summary>
    ''' The connector rewires its plugin inputs on the next block while this is True, then clears
    ''' it.
    ''' </summary>
    <XmlIgnore()> _
    Public ChangeFXPathOrderFLAG As Boolean = False
    <XmlIgnore()> _
    Public VSTDataSnapshot As VSTDataSnapshot_Class
    ''' <summary>
    ''' Duplicate IDs are not checked.
    ''' </summary>
    Public Sub AddVST(vst As VSTFx)
        pvFXList.Add(vst.ObjectID)
        ClipFXPool.AddVST(vst)
    End Sub

    ''' <summary>
    ''' Returns the live list, so changes made through it alter this object.
    ''' </summary>
    Public Function GetFXList() As List(Of Long)
        Return pvFXList
    End Function

    ''' <summary>
    ''' Removes only the first matching ID and does nothing if the ID is absent.
    ''' </summary>
    Public Sub RemoveVSTbyID(ID As Long)
        For I = 0 To pvFXList.Count - 1
            If pvFXList(I) = ID Then
                RemoveFX_at_Index(I)
                Exit For
            End If
        Next
    End Sub

    ReadOnly Property HashCode() As String
        Get
            ' The Integer hash is converted implicitly to String.
            Return GetHashCode()
        End Get
    End Property

    ''' <summary>
    ''' Removes the plugin from the pool as well as from this list; an index outside the list throws
    ''' from List.
    ''' </summary>
    Public Sub RemoveFX_at_Index(index As Long)
        Dim ID As Long = pvFXList.Item(index)
        ClipFXPool.RemoveVST(ID)

        pvFXList.RemoveAt(index)

    End Sub

    ''' <summary>
    ''' Each plugin is looked up before its pool entry is removed, so it can still be freed. With
    ''' PreserveVSTs True the pool keeps the plugins, although this list is cleared.
    ''' </summary>
    Public Sub RemoveAllFX(FreeVsts As Boolean, PreserveVSTs As Boolean)
        For x = 0 To Me.FXCount - 1
            Dim ID As Long = pvFXList.Item(x)
            Dim vst As VSTFx = ClipFXPool(ID)

            If PreserveVSTs = False Then ClipFXPool.RemoveVST(ID)
            If FreeVsts = True Then vst.Free(False)
        Next

        pvFXList.Clear()
    End Sub

    ''' <summary>
    ''' The ID previously at that index is not removed from the pool here.
    ''' </summary>
    Public Sub ReplaceFX_at_Index(index As Long, vstObj As VSTFx)
        pvFXList.Item(index) = vstObj.ObjectID
        ClipFXPool.AddVST(vstObj)
    End Sub

    ReadOnly Property FXCount As Integer
        Get
            Return pvFXList.Count
        End Get
    End Property

    ''' <summary>
    ''' Each access resolves the ID through the shared pool.
    ''' </summary>
    Default ReadOnly Property FXList(Index As Integer) As VSTFx
        Get
            Dim id As Long = pvFXList.Item(Index)
            Return ClipFXPool(id)
        End Get
    End Property
    ReadOnly Property FXIDList(Index As Integer) As Long
        Get
            Dim id As Long = pvFXList.Item(Index)
            Return id
        End Get
    End Property

    ''' <summary>
    ''' Example: with bypass off, low cut off and Band3Gain at -2 this returns True; with bypass on
    ''' it returns False.
    ''' </summary>
    ReadOnly Property DoEQ() As Boolean
        Get
            'return FALSE If EQ bypassed
            If wBypassEQ = True Then Return False

            'return FALSE if no change in any bands
            If wLowCutEnabled = True Then Return True
            If wBand1Gain <> 0 Then Return True
            If wBand2Gain <> 0 Then Return True
            If wBand3Gain <> 0 Then Return True
            If wBand4Gain <> 0 Then Return True
            If wBand5Gain <> 0 Then Return True

            Return False
        End Get
    End Property

    <XmlIgnore()> _
    Public Property BypassEQ() As Boolean
        Get
            Return wBypassEQ
        End Get
        Set
            wBypassEQ = Value
            RaiseEvent EQBypass(Value)
        End Set
    End Property

    Private wBypassEQ As Boolean
    Shared ReadOnly Property BandFreq(Index As Integer) As Integer
        Get
            Return BandFreqs(Index)
        End Get
    End Property
    ''' <summary>
    ''' Band 0 reports 12 while the low cut is enabled, so the connector's zero-gain test also gates
    ''' it. An index outside 0 to 5 returns 0.
    ''' </summary>
    ReadOnly Property BandGain(Index As Integer) As Double
        Get
            Select Case Index
                Case 0
                    If wLowCutEnabled Then Return 12 Else Return 0
                Case 1
                    Return wBand1Gain
                Case 2
                    Return wBand2Gain
                Case 3
                    Return wBand3Gain
                Case 4
                    Return wBand4Gain
                Case 5
                    Return wBand5Gain
            End Select
        End Get
    End Property
    <XmlIgnore()> _
    Public Property LowCutEnabled() As Boolean
        Get
            Return wLowCutEnabled
        End Get
        Set
            wLowCutEnabled = Value
            RaiseEvent EQPropertyChanged(0, Value)
        End Set
    End Property
    <XmlIgnore()> _
    Public Property Band1Gain() As Double
        Get
            Return wBand1Gain
        End Get
        Set
            wBand1Gain = Value
            RaiseEvent EQPropertyChanged(1, Value)
        End Set
    End Property
    <XmlIgnore()> _
    Public Property Band2Gain() As Double
        Get
            Return wBand2Gain
        End Get
        Set
            wBand2Gain = Value
            RaiseEvent EQPropertyChanged(2, Value)
        End Set
    End Property
    <XmlIgnore()> _
    Public Property Band3Gain() As Double
        Get
            Return wBand3Gain
        End Get
        Set
            wBand3Gain = Value
            RaiseEvent EQPropertyChanged(3, Value)
        End Set
    End Property
    <XmlIgnore()> _
    Public Property Band4Gain() As Double
        Get
            Return wBand4Gain
        End Get
        Set
            wBand4Gain = Value
            RaiseEvent EQPropertyChanged(4, Value)
        End Set
    End Property
    <XmlIgnore()> _
    Public Property Band5Gain() As Double
        Get
            Return wBand5Gain
        End Get
        Set
            wBand5Gain = Value
            RaiseEvent EQPropertyChanged(5, Value)
        End Set
    End Property
#End Region


   

    ''' <summary>
    ''' A VstID of 0 snapshots every effect; otherwise only matching IDs are recorded. The snapshot
    ''' is replaced unless the call appends to an existing one.
    ''' </summary>
    Public Sub DoFxSnapshot(VstID As Long, AppendToCurrentList As Boolean)
        If AppendToCurrentList = False OrElse VSTDataSnapshot Is Nothing Then VSTDataSnapshot = New VSTDataSnapshot_Class

        For Each SingleId In pvFXList
            If VstID = 0 OrElse SingleId = VstID Then
                Dim vst As VSTFx = ClipFXPool(SingleId)
                Dim dItem As New VSTDataSnapshot_Class.VSTData_Item_Class
                With dItem
                    .OriginalID = vst.ObjectID
                    .Bypass = vst.Bypass
                    .DisplayName = vst.DisplayName
                    .VSTPath = vst.Info.dllPath

                    Dim chunk As Byte()
                    ' The chunk is filled through the ByRef argument.
                    vst.Program_SaveToArray(chunk)
                    .ChunkData = chunk
                End With

                VSTDataSnapshot.Items.Add(dItem)
            End If
        Next
    End Sub

#Region "Clone"
    Public Function Clone() As Object Implements ICloneable.Clone
        ' MemberwiseClone shares the ID list, the snapshot and the event handler lists with the
        ' original, so only the list is replaced. Handlers attached to the original also fire for
        ' the clone, and the snapshot object stays shared.
        Dim NEwOBJ As AudioClipFX_Settings = DirectCast(Me.MemberwiseClone, AudioClipFX_Settings)
        NEwOBJ.pvFXList = New List(Of Long)(10)

        If pvFXList.Count > 0 Then
            Dim tmpObjs(pvFXList.Count - 1) As Long
            pvFXList.CopyTo(tmpObjs)
            NEwOBJ.pvFXList.AddRange(tmpObjs)
        End If

        Return NEwOBJ

    End Function
#End Region
End Class
