Imports GlobalDefinitions
Imports Project
Imports AudioEngine
Imports System.Xml.Serialization

''' <summary>
''' An effects template: a channel's chain of inserts (each plug-in's path, name, bypass state and
''' program), kept as Path\Name.xml under GlobalSettings.EffectsTemplatePath.
''' </summary>
Public Class EffectTemplateClass

    Public Class EffectItem
        Public dllPath As String
        Public DisplayName As String
        Public Bypass As Boolean
        Public ProgramData As Byte()
    End Class

    <XmlIgnore()> Public Path As String
    <XmlIgnore()> Public Name As String
    Public Effects As New List(Of EffectItem)

    <XmlIgnore()> Public ReadOnly Property FilePath() As String
        Get
            Return Path & "\" & Name & ".xml"
        End Get
    End Property

    ''' <summary>
    ''' The template's path below the templates folder, without ".xml", as AudioChannel.FxTemplate
    ''' keeps it.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property RelativePath() As String
        Get
            Dim wRoot As String = Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False)
            Return Replace(IO.Path.GetFullPath(Path & "\" & Name), wRoot, "", 1, 1, CompareMethod.Text)
        End Get
    End Property

    Public Function SaveChannelEffects(ByVal wChn As Project.AudioChannel) As Boolean
        Effects.Clear()
        Dim TmpFile As String = IO.Path.GetTempFileName()
        Try
            For Each wFx As VSTFx In wChn.AudioEngineChannel.FXList
                Dim Item As New EffectItem
                Item.dllPath = wFx.Info.dllPath
                Item.DisplayName = wFx.DisplayName
                Item.Bypass = wFx.Bypass
                If wFx.Program_SaveToFile(TmpFile) Then Item.ProgramData = IO.File.ReadAllBytes(TmpFile)
                Effects.Add(Item)
            Next
            IO.Directory.CreateDirectory(Path)
            If Not Util.SerializeOBJ_ToFile(FilePath, Me) Then Return False
        Catch ex As Exception
            Return False
        Finally
            IO.File.Delete(TmpFile)
        End Try
        EffectTemplateList.SetEffectOBJ(FilePath, Me)
        Return True
    End Function

    ''' <summary>
    ''' Replaces the channel's inserts with the template's.
    ''' </summary>
    Public Function LoadChannelEffects(ByVal P As ProjectClass, ByVal ChannelID As Long) As Boolean
        Dim wChn As Project.AudioChannel = P.AudioChannel(ChannelID)
        If wChn Is Nothing Then Return False
        P.Edit.Track.RemoveTrackFX(ChannelID)
        Dim Result As Boolean = True
        Dim TmpFile As String = IO.Path.GetTempFileName()
        For Each Item As EffectItem In Effects
            Dim wFx As VSTFx = CreateEffect(P, wChn, Item.dllPath)
            If wFx Is Nothing Then
                Result = False
                Continue For
            End If
            If Item.ProgramData IsNot Nothing Then
                IO.File.WriteAllBytes(TmpFile, Item.ProgramData)
                If Not wFx.Program_LoadFromFile(TmpFile) Then Result = False
            End If
            wFx.DisplayName = Item.DisplayName
            wFx.Bypass = Item.Bypass
        Next
        IO.File.Delete(TmpFile)
        Return Result
    End Function

    ''' <summary>
    ''' True while the channel holds the template's plug-ins, in the same order.
    ''' </summary>
    Public Function UsesCurrentTemplate(ByVal wChn As Project.AudioChannel) As Boolean
        If wChn.AudioEngineChannel.FXList.Count <> Effects.Count Then Return False
        For i As Integer = 0 To Effects.Count - 1
            If StrComp(wChn.AudioEngineChannel.FXList(i).Info.dllPath, Effects(i).dllPath, CompareMethod.Text) <> 0 Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Built-in effects are kept as "gf:Name" and made through "GF\Name"; other plug-ins by their
    ''' file. The new insert goes at the end of the channel's chain.
    ''' </summary>
    Private Shared Function CreateEffect(ByVal P As ProjectClass, ByVal wChn As Project.AudioChannel, ByVal dllPath As String) As VSTFx
        Dim wPath As String = dllPath
        If StrComp(Left(wPath, 3), "gf:", CompareMethod.Text) = 0 Then wPath = "GF\" & Mid(wPath, 4)
        Dim wFx As VSTFx = VSTManager.Manager.GetVSTObj(wPath, AE.SampleRate, P.AudioEngineOBJ.MidiClock)
        If wFx Is Nothing OrElse Not wFx.LoadVST(wPath, P.GetHashCode()) Then Return Nothing
        wChn.AddVstToChannel(wFx, wPath, False)
        Return wFx
    End Function

    ''' <summary>
    ''' Puts one built-in effect (VstPath "gf\Name") on a channel with the preset file PresetFile.
    ''' An effect of that name already on the channel is kept and gets the preset; otherwise a new
    ''' one is added. With ForceDefault no preset is read: a new effect keeps its default settings,
    ''' an existing one its own.
    ''' </summary>
    Public Shared Function EAM_LoadSingleEffect(ByVal P As ProjectClass, ByVal ChannelID As Long, ByVal VstPath As String, ByVal PresetFile As String, ByVal ForceDefault As Boolean, ByVal Owner As Form, ByVal FxType As VSTFx.VST_FX_Type) As Boolean
        Dim wChn As Project.AudioChannel = P.AudioChannel(ChannelID)
        If wChn Is Nothing Then Return False
        Dim wFx As VSTFx = wChn.util_GetVSTByName("gf:" & Mid(VstPath, 4))
        If wFx Is Nothing Then
            wFx = CreateEffect(P, wChn, VstPath)
            If wFx Is Nothing Then Return False
        End If
        wFx.EffectType = FxType
        If ForceDefault Then Return True
        Return wFx.Program_LoadFromFile(PresetFile)
    End Function

End Class

''' <summary>
''' The effects templates read so far, by file.
''' </summary>
Public Class EffectTemplateList

    Private Shared Templates As New Dictionary(Of String, EffectTemplateClass)

    Public Shared Function GetEffectOBJ(ByVal FilePath As String) As EffectTemplateClass
        Dim Key As String = LCase(IO.Path.GetFullPath(FilePath))
        If Templates.ContainsKey(Key) Then Return Templates(Key)
        Dim wObj As Object = New EffectTemplateClass
        Util.DeSerializeOBJ_FromFile(FilePath, wObj)
        Dim wTemplate As EffectTemplateClass = CType(wObj, EffectTemplateClass)
        wTemplate.Path = IO.Path.GetDirectoryName(FilePath)
        wTemplate.Name = IO.Path.GetFileNameWithoutExtension(FilePath)
        Templates(Key) = wTemplate
        Return wTemplate
    End Function

    Public Shared Sub SetEffectOBJ(ByVal FilePath As String, ByVal Template As EffectTemplateClass)
        Templates(LCase(IO.Path.GetFullPath(FilePath))) = Template
    End Sub

End Class
