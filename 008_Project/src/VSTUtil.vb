Imports AudioEngine
Imports VSTManager
Imports GlobalDefinitions.Vsts
Imports System.Windows.Forms

Public Class VSTUtil

    ''' <summary>
    ''' Shows the FX context menu and returns the Tag of the clicked item: ":copyall:" or
    ''' ":copy:" tags with channel and object IDs, the manager's own item, or "" when nothing
    ''' was chosen.
    ''' </summary>
    Public Shared Function ShowVSTFxMenu(ByVal OwnerCtrl As Control, ByVal X As Integer, ByVal Y As Integer, ByVal Project As Project.ProjectClass, ByVal ChannelID As Long) As String
        mnuClickedItem = ""
        ' Stays False unless another channel has at least one effect, and then the Copy
        ' submenu is disabled.
        Dim Res As Boolean

        If Project Is Nothing Then
            VSTManager.Manager.mnuCopy.Enabled = False
        Else
            VSTManager.Manager.mnuCopy.MenuItems.Clear()
            With Project
                Dim mnu As MenuItem
                Dim mnu2 As MenuItem
                Dim mnuPar As MenuItem = Nothing
                For Each ChnID As Long In .ChannelsOrder
                    ' The channel the menu is shown for is left out, so effects are only
                    ' offered from other channels.
                    If ChnID <> ChannelID Then
                        mnuPar = Nothing
                        Dim BaseChn As Object = .Channel(ChnID)
                        If TypeOf (BaseChn) Is AudioChannel Then
                            Dim Chn As AudioChannel = CType(BaseChn, AudioChannel)
                            'Search FXs
                            For Each VSTobj As VSTFx In Chn.AudioEngineChannel.FXList
                                Res = True
                                'Add the item
                                If mnuPar Is Nothing Then
                                    mnuPar = VSTManager.Manager.mnuCopy.MenuItems.Add(Chn.ChannelName)
                                    mnu2 = mnuPar.MenuItems.Add("Copy all", AddressOf VSTMenu_Click)
                                    mnu2.Tag = ":copyall:" & ChnID
                                    mnuPar.MenuItems.Add("-")
                                End If
                                mnu = mnuPar.MenuItems.Add(VSTobj.DisplayName, AddressOf VSTMenu_Click)
                                mnu.Tag = ":copy:" & ChnID & "-" & VSTobj.ObjectID
                            Next
                        End If
                    End If
                Next
            End With
            VSTManager.Manager.mnuCopy.Enabled = Res
        End If

        VSTManager.Manager.mnuClickedItem = ""
        VSTManager.Manager.VstFXContextMenu.Show(OwnerCtrl, New Point(X, Y))
        ' Lets the pending click handler run before the result is read below.
        System.Windows.Forms.Application.DoEvents()

        'VSTManager module menu's click
        Dim R As String = mnuClickedItem
        ' A click on this module's items takes precedence over one on the manager's own items.
        If R = "" Then R = VSTManager.Manager.mnuClickedItem
        Return R
    End Function
    Private Shared Sub VSTMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        mnuClickedItem = CType(sender, MenuItem).Tag
        ' A Tag of "/f/" counts as no selection.
        If mnuClickedItem = "/f/" Then mnuClickedItem = ""
    End Sub
    ''' <summary>
    ''' Shared, so only one menu result can be pending at a time. It is cleared at the start of
    ''' each call.
    ''' </summary>
    Private Shared mnuClickedItem As String

    'Carica il VST, inizializza i parametri ma non fa altro, per evitare che chiami richieste vicarie. (ad esempio carica uno dei suoi presets se c'è)
    Public Shared Function LoadVstEX(ByVal VstOBJ As VSTFx, ByVal vstPath As String, ByVal OwnerHashCode As Integer) As Boolean
        ' When loading fails, nothing else is set up and False is returned.
        If VstOBJ.LoadVST(vstPath, OwnerHashCode) = False Then
            Return False
        End If

        'Leggiamo e salviamo le informazioni relative a questo vst o dalla cache o direttamente dal plugin
        'A. Installiamo nella lista delle info dei VST le info
        Dim Info As VstInfo = VSTManager.Manager.GetVstInfo(vstPath)
        VstOBJ.DisplayName = Info.DisplayName
        'Setup VST's presets path
        VSTManager.Manager.SetupVSTPresetsPath(VstOBJ, Info)
        Return True
    End Function


End Class
