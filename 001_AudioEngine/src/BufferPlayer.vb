''' <summary>
''' Plays a block of interleaved float samples into the data flow, handing out RequestedSamples
''' frames per pull until the source or an optional end frame runs out. FillBuffer either shares the
''' caller's array (direct access) or copies or appends into a private one, and the fill, clear and
''' free methods lock SyncLockOBJ. Each pull allocates a fresh output Buffer, copies or
''' volume-scales the next frames, then advances PlaybackIndex; reaching the end drops the source,
''' so Playing turns False.
''' </summary>
Public Class BufferPlayer
    Inherits DataFlow_ParentClass

    Private SrcBuffer() As Single
    ''' <summary>
    ''' Frame position (samples per channel); the element offset into SrcBuffer is PlaybackIndex *
    ''' TotalChannels.
    ''' </summary>
    Private PlaybackIndex As Integer
    ''' <summary>
    ''' End frame that is not played; -1 means play to the end of SrcBuffer.
    ''' </summary>
    Private PlaybackEndIndex As Integer = -1
    Public MasterVolume As Double = 1

    ReadOnly Property PlaybackSample() As Integer
        Get
            Return PlaybackIndex
        End Get
    End Property

    Public Overrides Function Init(ByVal StartSampleN As Long, ByVal BufferSize_Samples As Integer, ByVal EngineSampleRate As Integer, ByVal InitNextChildObj As Boolean) As Boolean
        Return True
    End Function

    Private wPlayingExternalBuffer As Boolean
    ReadOnly Property PlayingExternalBuffer() As Boolean
        Get
            Return wPlayingExternalBuffer
        End Get
    End Property

    ReadOnly Property Playing() As Boolean
        Get
            Return SrcBuffer IsNot Nothing
        End Get
    End Property

    Public Event evRequestData(ByVal PlaybackIndex As Integer, ByVal RequestedSamples As Integer)
    Protected Overrides Function RequestData_Internal(ByVal SampleNumber As Long, ByVal RequestedSamples As Integer) As DataFlow_ParentClass.RequestDataResult

        If SrcBuffer Is Nothing Then
            Return RequestDataResult.DataNotAvailable
        ElseIf PlaybackIndex >= SrcBuffer.Count \ TotalChannels OrElse (PlaybackEndIndex <> -1 And PlaybackIndex >= PlaybackEndIndex) Then
            ' Reached when the position passes the frame count (Count \ TotalChannels) or the set
            ' end frame; the source is dropped either way.
            If wPlayingExternalBuffer Then
                SrcBuffer = Nothing
            Else
                SrcBuffer = Nothing
            End If
            wPlayingExternalBuffer = False
            Return RequestDataResult.DataNotAvailable
        End If

        Dim Samples2Copy As Integer = RequestedSamples
        ' Clips the copy to the frames left: with 1000 floats in stereo (500 frames),
        ' PlaybackIndex 400 and 256 requested, only 100 frames are copied.
        If (PlaybackIndex + Samples2Copy) * TotalChannels >= SrcBuffer.Count Then
            Samples2Copy = (SrcBuffer.Count \ TotalChannels) - PlaybackIndex
        End If
        If wPlayingExternalBuffer Then
            ' Raised before the copy with the frames about to be read; in direct mode SrcBuffer is
            ' the caller's own array.
            RaiseEvent evRequestData(PlaybackIndex, RequestedSamples)
        End If

        ' A fresh zeroed array each call, so frames past a clipped copy stay silent.
        ReDim Buffer(RequestedSamples * TotalChannels)
        Samples2Copy *= TotalChannels
        If MasterVolume = 1 Then
            Array.Copy(SrcBuffer, PlaybackIndex * TotalChannels, Buffer, 0, Samples2Copy)
        Else
            For i As Integer = 0 To Samples2Copy - 1
                Buffer(i) = CSng(SrcBuffer(i + PlaybackIndex * TotalChannels) * MasterVolume)
            Next
        End If

        ' Advances by the full request even after a clipped copy, which puts the index past the
        ' end so the next call drops the source.
        PlaybackIndex += RequestedSamples

        Return RequestDataResult.Valid
    End Function

    Public Sub ClearRemainingData()
        SyncLock SyncLockOBJ
            SrcBuffer = Nothing
            PlaybackIndex = 0
        End SyncLock
    End Sub

    Public Sub FillBuffer(ByVal Buffer() As Single, ByVal DirectAccess As Boolean, ByVal ClearPreviousData As Boolean, Optional ByVal StartI As Integer = 0, Optional ByVal EndI As Integer = -1)
        SyncLock SyncLockOBJ
            If DirectAccess Then
                If ClearPreviousData = False Then Throw New Exception("BufferPlayer::FillBuffer - DirectAccess without clearPreviousData")
                wPlayingExternalBuffer = True
                ' Keeps a reference to the caller's array; here StartI and EndI are frame
                ' positions.
                SrcBuffer = Buffer
                PlaybackIndex = StartI
                PlaybackEndIndex = EndI
            Else
                wPlayingExternalBuffer = False
                ' In copy mode StartI and EndI are inclusive element indices into Buffer, and EndI
                ' -1 means its last element.
                If EndI = -1 Then EndI = Buffer.Count - 1
                If ClearPreviousData Then
                    ReDim SrcBuffer(EndI - StartI)
                    Array.Copy(Buffer, StartI, SrcBuffer, 0, EndI - StartI + 1)
                    PlaybackIndex = 0
                Else
                    Dim CurBufferLen As Integer = 0
                    If SrcBuffer IsNot Nothing Then CurBufferLen = SrcBuffer.Count
                    ' Appends without touching PlaybackIndex, so playback carries on into the
                    ' added samples.
                    ReDim Preserve SrcBuffer(CurBufferLen + (EndI - StartI))
                    Array.Copy(Buffer, StartI, SrcBuffer, CurBufferLen, EndI - StartI + 1)
                End If
                PlaybackEndIndex = -1
            End If
        End SyncLock
    End Sub

    Public Sub FreeData()
        SyncLock SyncLockOBJ
            PlaybackIndex = 0
            SrcBuffer = Nothing
        End SyncLock
    End Sub

    Public Sub New(ByVal BufferSampleRate As Integer, ByVal Channels As Integer)
        DataInfo.BitsPerSamples = 32
        DataInfo.DataMode = DataInfo_Struct.DataMode_Enum.Interleave
        DataInfo.Mode = DataInfo_Struct.Channel_Mode_ENUM.SoftwareChannel
        DataInfo.SampleDataMode = SampleDataMode_Enum.Float
        DataInfo.SampleRate = BufferSampleRate
        TotalChannels = Channels
        ObjectType = AudioDataFlow_ObjEnum.AudioPreview


    End Sub

End Class
