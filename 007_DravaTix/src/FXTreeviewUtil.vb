' Fills a TreeView with the XML effect templates found under the configured templates folder, one
' folder node per subdirectory and one effect node per file whose Tag holds its absolute path. An
' optional filter keeps only files whose relative path contains every space-separated term. The
' other shared methods read that tree back: the selected node becomes a relative template name, a
' channel's template is found by comparing Tag paths, and image 3 marks the node of the template a
' channel uses while 2 marks a plain effect. Saving and loading templates go through
' EffectTemplateClass, and loading records an undo entry first.
Imports Project
Imports GlobalDefinitions

Public Class FXTreeviewUtil

    ''' <summary>
    ''' Pairs a folder key relative to the templates root, such as "Reverb\Plate", with the node
    ''' collection that holds that folder's children; the root entry uses an empty key and the
    ''' tree's own Nodes.
    ''' </summary>
    Private Structure PathList_Struct
        Dim Path As String
        Dim NodesOBJ As TreeNodeCollection
        Public Sub New(ByVal Path As String, ByVal NodesOBJ As TreeNodeCollection)
            Me.Path = Path
            Me.NodesOBJ = NodesOBJ
        End Sub
    End Structure


    'retourne la largeur totale du contenu
    Public Shared Function UpdateEffectsTreeView(ByVal FxTreeView As TreeView, ByVal Filter As String) As Integer
        Dim wGetFiles As New GetFilesClass

        wGetFiles.GetFiles(Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath, False), "*.xml")

        Dim FilteredList As New List(Of String)
        For Each wFile As String In wGetFiles.FilesResult
            Dim AddFile As Boolean = True
            If Filter <> "" Then
                'transform the path of the file into something relative
                Dim wRelativeName As String = Replace(wFile, Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False), "")
                ' Each term must occur, case-insensitively, in the relative path; filter "rev
                ' hall" keeps "Reverb\Hall.xml" but drops "Delay\Echo.xml". A double space yields
                ' an empty term, which InStr reports as found, so it removes nothing.
                Dim wFilters() As String = Split(Filter, " ")
                For i As Integer = 0 To wFilters.Length - 1
                    If InStr(wRelativeName, wFilters(i), CompareMethod.Text) = 0 Then
                        'filter not ok
                        AddFile = False
                        Exit For
                    End If
                Next
            End If

            If AddFile Then FilteredList.Add(wFile)
        Next


        'note: files that aren't on the same dir are not ordered !
        Dim Curdir As String = ""
        ' Curdir and CurdirObj remember the previous file's folder, so consecutive files in one
        ' folder skip the PathList search.
        Dim CurdirObj As TreeNodeCollection = FxTreeView.Nodes
        Dim PathList As New List(Of PathList_Struct)
        ' Flat, case-insensitive lookup of every folder node already made; index 0 is always the
        ' root. Clearing below keeps the same collection object, so this entry stays valid.
        PathList.Add(New PathList_Struct("", FxTreeView.Nodes))

        Dim ItemCount As Integer = 0

        Dim ContentWidth As Integer = 0
        FxTreeView.Nodes.Clear()

        FxTreeView.BeginUpdate()

        For Each wFile As String In FilteredList
            Dim wDir As String = Replace(IO.Path.GetDirectoryName(wFile), Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False), "")
            'ajout d'un "\" pour les deux cas suivants : dir = <cur dir>	 ou	 dir <> <repertoire de base>
            If (StrComp(IO.Path.GetDirectoryName(wFile) & IO.Path.DirectorySeparatorChar, Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False), CompareMethod.Text) = 0) Then
                wDir = ""  'just root of Templates dir
            End If
            ' Folder keys and nodes are split on "\", whatever separator the system's paths use.
            wDir = Replace(wDir, IO.Path.DirectorySeparatorChar, "\")

            If Curdir <> wDir Then  'recherche si on connait ce path
                Dim dirfound As Boolean = False
                For Each ptmp As PathList_Struct In PathList
                    If StrComp(ptmp.Path, wDir, CompareMethod.Text) = 0 Then 'path found
                        Curdir = ptmp.Path
                        CurdirObj = ptmp.NodesOBJ
                        dirfound = True
                        Exit For
                    End If
                Next
                If dirfound = False Then 'path not found, must create it (and maybe missing parent directories too)
                    'not found -> directories not yet known : Create them
                    'build intermediate dir
                    Dim PathSplit() As String = Split(wDir, "\")
                    Dim curpath As String = PathSplit(0)
                    Dim newFolder As TreeNode
                    Dim PathNodes As TreeNodeCollection = PathList(0).NodesOBJ
                    ' Walks the key's prefixes from the top, e.g. "A", "A\B", "A\B\C". Each known
                    ' prefix moves PathNodes down to it; at the first missing one the inner loop
                    ' creates it and every deeper level, registers each under its full key, and
                    ' ends the walk. With "A" known and wDir "A\B\C", nodes B and C are added
                    ' under A and keys "A\B" and "A\B\C" are registered.
                    For iTemp As Integer = 0 To PathSplit.GetUpperBound(0)
                        If iTemp > 0 Then curpath &= "\" & PathSplit(iTemp)

                        Dim wFound As Boolean = False
                        For Each ptmp As PathList_Struct In PathList  'check existance
                            If StrComp(ptmp.Path, curpath, CompareMethod.Text) = 0 Then 'path found
                                PathNodes = ptmp.NodesOBJ
                                wFound = True
                                Exit For
                            End If
                        Next
                        If wFound = False Then
                            For j As Integer = iTemp To PathSplit.GetUpperBound(0)
                                newFolder = PathNodes.Add(PathSplit(j))
                                PathList.Add(New PathList_Struct(curpath, newFolder.Nodes))
                                PathNodes = newFolder.Nodes
                                ItemCount += 1
                                If j < PathSplit.GetUpperBound(0) Then curpath &= "\" & PathSplit(j + 1)
                                ContentWidth += FxTreeView.ItemHeight
                            Next
                            'add the current path just created
                            CurdirObj = PathNodes
                            Curdir = curpath
                            Exit For
                        End If
                    Next

                End If
            End If

            ' Effect nodes carry their absolute path in Tag and image 2; folder nodes have no Tag,
            ' which is how GetSelectedEffect and SearchNode tell them apart.
            Dim NewEffect As TreeNode = CurdirObj.Add(IO.Path.GetFileNameWithoutExtension(wFile))
            NewEffect.Tag = wFile
            NewEffect.ImageIndex = 2
            NewEffect.SelectedImageIndex = 2
            ItemCount += 1
            ContentWidth += FxTreeView.ItemHeight
        Next
        FxTreeView.EndUpdate()

        ' The result is ItemHeight times the number of nodes added, folders included: 3 folders
        ' and 5 effects at ItemHeight 16 give 128.
        Return ContentWidth
    End Function
    ''' <summary>
    ''' For an effect node the Tag becomes a root-relative name without extension, e.g.
    ''' &lt;root&gt;\Reverb\Hall.xml gives "Reverb\Hall", while a file directly in the root gives
    ''' "\Hall" since its directory part is empty. For a folder node the texts from the top down are
    ''' joined, each followed by "\", e.g. "Reverb\Plate\".
    ''' </summary>
    Public Shared Function GetSelectedEffect(ByVal FxTreeView As TreeView) As String
        If FxTreeView.SelectedNode Is Nothing Then Return ""

        With FxTreeView.SelectedNode
            If .Tag IsNot Nothing Then 'effect selected
                Dim wret As String = CStr(.Tag)
                wret = Replace(wret, Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\", False), "", 1, -1, CompareMethod.Text)
                Return IO.Path.GetDirectoryName(wret) & "\" & IO.Path.GetFileNameWithoutExtension(wret)
            Else
                Dim wfullTemplate As String = Nothing
                Dim wnode As TreeNode = FxTreeView.SelectedNode
                Do
                    wfullTemplate = wnode.Text & "\" & wfullTemplate
                    wnode = wnode.Parent
                Loop While wnode IsNot Nothing
                Return wfullTemplate
            End If
        End With
    End Function

    ''' <summary>
    ''' SavePath is relative to the templates root, with "/" turned into "\"; its last part is the
    ''' template name and the rest its folder. A path with no file name, such as one ending in "\",
    ''' returns False without saving; otherwise SaveChannelEffects decides the result.
    ''' </summary>
    Public Shared Function SaveTemplate(ByVal wChn As Project.AudioChannel, ByVal SavePath As String) As Boolean
        Dim globalpath As String = Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\" & SavePath, False)
        globalpath = Replace(globalpath, "/", "\")
        Dim wDir As String = IO.Path.GetDirectoryName(globalpath)
        Dim wName As String = IO.Path.GetFileNameWithoutExtension(globalpath)
        If wName = "" Then Return False
        Dim TempOBJ As New EffectTemplateClass
        TempOBJ.Path = wDir
        TempOBJ.Name = wName

        If TempOBJ.SaveChannelEffects(wChn) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The undo entry is added before the preset is applied. On failure a message box is shown and
    ''' False is returned with FxTemplate unchanged; on success the channel keeps the template's
    ''' relative path, which SelectChannelTemplateNode later uses.
    ''' </summary>
    Public Shared Function LoadFXPreset(ByVal Project As ProjectClass, ByVal AudChannel As AudioChannel, ByVal PresetPath As String) As Boolean
        Dim ChannelID As Int64 = AudChannel.ID

        'create undo - must be done with effect editor (not imply project have easy effect editor)
        'the state is saved explicitely here because order is more interresting to have channel settings first to load effects
        'and effects last to undo effects
        Dim wUndoChn As New Global.Project.UndoClass("Change effect settings", ChannelID, BriteRel.UndoStateTypeENUM.FxList, Global.Project.UndoClass.InternalType.None)


        Dim wUndoFX As New Global.Project.UndoState.FxListPlusVSTData
        With wUndoFX
            .ChannelID = ChannelID
            .UndoFolder = Project.Paths.UndoPath
            .UndoType = BriteRel.UndoStateTypeENUM.FxList
            .SaveState(Project, ChannelID)

            Dim wUndoTemplate As New Global.Project.UndoState.ChannelFxTemplate
            wUndoTemplate.SaveState(Project, ChannelID)

            wUndoChn.States.Add(wUndoFX)
            wUndoChn.States.Add(wUndoTemplate)
        End With
        Project.Undo.AddUndo(wUndoChn)


        Dim wTemplateSettings As EffectTemplateClass = EffectTemplateList.GetEffectOBJ(PresetPath)

        If wTemplateSettings.LoadChannelEffects(Project, ChannelID) = False Then
            'not able to load preset
            MsgBox("Error loading effects", MsgBoxStyle.OkOnly, "Easy audio mixer")
            Return False
        End If

        AudChannel.FxTemplate = wTemplateSettings.RelativePath

        Return True
    End Function


    ' recupere le treeviewitem du template affecte au canal
    Public Shared Function GetChannelTemplate_TreeItem(ByVal Project As Project.ProjectClass, ByVal FXPath As String, ByVal ctrl As TreeView) As TreeNode
        'recherche du node correspondant
        Return SearchNode(FXPath, ctrl.Nodes)
    End Function

    ''' <summary>
    ''' Depth-first over every level: each node showing SearchImageIndex gets NewImageIndex for both
    ''' its normal and selected image.
    ''' </summary>
    Public Shared Sub ReplaceNodesImages(ByVal SearchImageIndex As Integer, ByVal NewImageIndex As Integer, ByVal nodeCol As TreeNodeCollection)
        For Each wNode As TreeNode In nodeCol
            If wNode.ImageIndex = SearchImageIndex Then
                wNode.ImageIndex = NewImageIndex
                wNode.SelectedImageIndex = NewImageIndex
            End If
            If wNode.Nodes.Count > 0 Then
                ReplaceNodesImages(SearchImageIndex, NewImageIndex, wNode.Nodes)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth-first, returning the first node whose String Tag equals CmpPath, or Nothing; folder
    ''' nodes have no Tag, so only their descendants can match.
    ''' </summary>
    Private Shared Function SearchNode(ByVal CmpPath As String, ByVal nodeCol As TreeNodeCollection) As TreeNode
        For Each wnode As TreeNode In nodeCol
            If wnode.Tag IsNot Nothing AndAlso TypeOf wnode.Tag Is String Then
                If CStr(wnode.Tag) = CmpPath Then Return wnode
            End If
            If wnode.Nodes.Count > 0 Then
                Dim wRes As TreeNode = SearchNode(CmpPath, wnode.Nodes)
                If wRes IsNot Nothing Then Return wRes
            End If
        Next
        Return Nothing
    End Function


    Public Shared Sub SelectChannelTemplateNode(ByVal FxTreeView As TreeView, ByVal Project As Project.ProjectClass, ByVal wChn As Project.AudioChannel)
        ' Resetting every mark first means at most the node chosen below carries image 3
        ' afterwards.
        ReplaceNodesImages(3, 2, FxTreeView.Nodes) 'searh existing nodes with  type = template used = yellow) -> replace to as free.

        If wChn Is Nothing OrElse wChn.FxTemplate = "" Then GoTo KoSection
        ' This must match the absolute Tag paths built by UpdateEffectsTreeView, written as the
        ' system writes paths.
        Dim wFXPath As String = Util.GetAbsolutePath(GlobalSettings.EffectsTemplatePath & "\" & wChn.FxTemplate & ".xml", False)
        Dim wSearchResult As TreeNode = FXTreeviewUtil.GetChannelTemplate_TreeItem(Project, wFXPath, FxTreeView)
        If wSearchResult Is Nothing Then GoTo KoSection 'no template found

        Dim wOBJ As EffectTemplateClass = EffectTemplateList.GetEffectOBJ(CStr(wSearchResult.Tag))
        ' The node is marked only while the template still matches the channel's effects;
        ' otherwise the channel is shown as having no template.
        If Not wOBJ.UsesCurrentTemplate(wChn) Then GoTo KoSection

        FxTreeView.SelectedNode = wSearchResult

        wSearchResult.ImageIndex = 3
        wSearchResult.SelectedImageIndex = 3
        Exit Sub 'exit now

' Reached when there is no channel, no template name, no matching node or no match with the
' current effects; the tree is left with no selection, and any exception from clearing it is
' ignored.
KoSection:
        'select nothing
        Try
            FxTreeView.SelectedNode = Nothing
        Catch ex As Exception
        End Try
    End Sub
End Class
