' Editing operations on the project's channels: renaming, moving main channels after all others in
' the display order, adding a numbered music track, removing insert effects and computing the next
' track number. Every method works through the Project reference set in the constructor. The
' effect removals lock the engine channel while they change its effect list, and raise the
' inserts-update event after unlocking.
Imports System.Windows.Forms
Imports RulerControlOBJ = BriteRel.RulerControlClass
Imports GrapicsLayerOBJ = BriteRel.GraphicsLayersManagerClass.GraphicsLayerClass
Imports System.Windows.Forms.Form
Imports System.Drawing.Graphics
Imports BriteRel
Imports AudioEngine


Public Partial Class EditTrackClass
    Inherits EditParentClass

    Public Sub New(ByVal wProject As ProjectClass)
        MyBase.New()
        Project = wProject
    End Sub

    ''' <summary>
    ''' Project.Channel returns an Object, so the type is tested. An ID whose channel is neither
    ''' audio nor MIDI is ignored without error.
    ''' </summary>
    Public Sub SetTrackName(ByVal ChannelID As Long, ByVal NewName As String)
        Dim WChn As Object = Project.Channel(ChannelID)
        If TypeOf (WChn) Is AudioChannel Then
            Dim AudChn As AudioChannel = CType(WChn, AudioChannel)
            AudChn.ChannelName = NewName
        ElseIf TypeOf (WChn) Is MidiChannel Then
            Dim MidiChn As MidiChannel = CType(WChn, MidiChannel)
            MidiChn.ChannelName = NewName
        End If
    End Sub

    ''' <summary>
    ''' A stable partition: non-main channels keep their relative order and main audio channels
    ''' follow in theirs. For example, the order 5(main), 3, 7(main), 2 becomes 3, 2, 5, 7. The list
    ''' from ChannelsOrder is rewritten through Clear and AddRange, and then the tracks view is
    ''' refreshed.
    ''' </summary>
    Public Sub PutMainsAtLast()
        Dim ArrangedChannels As New List(Of Long)
        Dim MainsChannels As New List(Of Long)
        Dim chls As List(Of Long) = Project.ChannelsOrder
        Dim n, Chid As Integer
        Dim Chn As Object
        '------------------ arrange / find main channels -----------------'
        For n = 0 To chls.Count - 1
            Chid = chls(n)
            Chn = Project.Channel(Chid)
            If TypeOf (Chn) Is AudioChannel Then
                If (CType(Chn, AudioChannel)).Type = AudioChannel.AudioChannelType.Main Then
                    MainsChannels.Add(Chid)
                Else
                    ArrangedChannels.Add(Chid)
                End If
            Else
                ArrangedChannels.Add(Chid)
            End If
        Next
        '-----------------  now assemble them -----------------'
        chls.Clear()
        chls.AddRange(ArrangedChannels)
        chls.AddRange(MainsChannels)
        '--------------------- update tracks ---------------------'
        Project.RaiseEvent_UpdateTracksView(Me)
    End Sub

    Public Function AddNewMusicTrack() As Long
        Dim Ch As Long = AddNewAudioTrack()
        ' -1 while recording, when no channel was made.
        If Ch = -1 Then Return -1
        ' The name is set before IsMusicChannel, so the new channel is not yet counted. With two
        ' existing music input channels the count gives 3, and the name is "Music 3".
        Project.AudioChannel(Ch).ChannelName = "Music " & GetAudioChannelNumber(AudioChannel.AudioChannelType.Input, True)
        Project.AudioChannel(Ch).IsMusicChannel = True
        Return Ch
    End Function

    ''' <summary>
    ''' Remove all Fx of Given Track
    ''' </summary>
    Public Function RemoveTrackFX(ByVal ChannelID As Long) As Boolean
        Dim Ch As AudioChannel = Project.AudioChannel(ChannelID)
        If Ch Is Nothing Then
            Return False
        End If
        With Ch.AudioEngineChannel
            .LockChannel()
            ' Always takes the first entry until the list is empty, freeing each plugin while the
            ' channel stays locked.
            Do Until .Fxlist.Count = 0
                Dim FX As AudioEngine.VSTFx = (.Fxlist(0))
                .Fxlist.Remove(FX)
                FX.Free(False)
            Loop
            .UnlockChannel()
        End With
        Ch.RaiseEvent_UpdateAllInserts()
        Return True
    End Function
    ''' <summary>
    ''' Remove given FX from given track
    ''' </summary>
    ''' <param name="ChannelID">Channel ID</param>
    ''' <param name="FxID">Vst FX ID</param>
    Public Function RemoveTrackFX(ByVal ChannelID As Long, ByVal FxID As Long) As Boolean
        Dim Ch As AudioChannel = Project.AudioChannel(ChannelID)
        If Ch Is Nothing Then
            Return False
        End If
        With Ch.AudioEngineChannel
            .LockChannel()
            ' Exit For right after Remove keeps the enumerator from moving on over the changed
            ' list. True is returned even when no effect had that ID.
            For Each FX As AudioEngine.VSTFx In .Fxlist
                If FX.ObjectID = FxID Then
                    .Fxlist.Remove(FX)
                    FX.Free(False)
                    Exit For
                End If
            Next
            .UnlockChannel()
        End With
        Ch.RaiseEvent_UpdateAllInserts()
        Return True
    End Function

    ''' <summary>
    ''' Counts the channels that match both the type and the music flag, then adds one, so with no
    ''' matches the result is 1.
    ''' </summary>
    Public Function GetAudioChannelNumber(ByVal Type As AudioChannel.AudioChannelType, ByVal IsMusicChannel As Boolean) As Integer
        Dim cntr As Integer = 1
        For Each Chn As AudioChannel In Project.AudioChannels
            If Chn.Type = Type AndAlso Chn.IsMusicChannel = IsMusicChannel Then
                cntr += 1
            End If
        Next
        Return cntr
    End Function

    Public Function GetMidiChannelNumber() As Integer
        Return Project.MidiChannels.Count + 1
    End Function


End Class
