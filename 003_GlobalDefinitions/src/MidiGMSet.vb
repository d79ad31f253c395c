' Builds two context menus for choosing a MIDI patch: one grouped by the instrument categories
' parsed from the GMInstruments text resource, and one grouped by number in blocks of ten. The
' shared constructor parses the resource before building the menus, because the named menu is
' built from the parsed list. Clicking any item stores its tag in mnuSelectedPatch; the tag is the
' zero-based patch number, or 1000 for None. CheckMenuItem and GMPatchName then work through the
' item arrays that the menus filled.
Imports System.Windows.Forms

Public Class MidiGMSet
    Public Class GMInstrument
        Public Name As String
        Public PatchN As Integer
        Public Sub New()
        End Sub
        Public Sub New(ByVal Name As String, ByVal PatchN As Integer)
            Me.Name = Name
            Me.PatchN = PatchN
        End Sub
        Public Overrides Function ToString() As String
            ' Returns the patch number, not the name.
            Return CStr(PatchN)
        End Function
    End Class

    Private Shared GMInstruments As Collection

    Private Shared wGMInstrumentsMenu As ContextMenu

    Private Shared wNumberedInstrumentsMenu As ContextMenu

    ''' <summary>
    ''' Both arrays are indexed by zero-based patch number: PatchesMenus holds the named items and
    ''' PatchesMenus2 the numbered ones.
    ''' </summary>
    Private Shared PatchesMenus(0 To 127) As MenuItem
    Private Shared PatchesMenus2(0 To 127) As MenuItem

    ''' <summary>
    ''' Stays -1 until an item is clicked. Nothing resets it, so it keeps the last choice made.
    ''' </summary>
    Public Shared mnuSelectedPatch As Integer = -1


    Public Shared ReadOnly Property GMPatchName(ByVal Index As Integer?) As String
        Get
            If Index Is Nothing Then
                Return "None"
            Else
                Return PatchesMenus(CInt(Index)).Text
            End If
        End Get
    End Property

    Public Shared ReadOnly Property GMInstrumentsMenu() As ContextMenu
        Get
            Return wGMInstrumentsMenu
        End Get
    End Property

    Public Shared ReadOnly Property NumberedInstrumentsMenu() As ContextMenu
        Get
            Return wNumberedInstrumentsMenu
        End Get
    End Property

    Public Shared Sub CheckMenuItem(ByVal PatchN As Integer)
        Dim i As Integer
        For i = 0 To 127
            ' A number outside 0 to 127, such as the None tag 1000, clears every check mark.
            PatchesMenus(i).Checked = CBool(i = PatchN)
            PatchesMenus2(i).Checked = CBool(i = PatchN)
        Next
    End Sub

    Private Shared Sub LoadNumberedMenu()
        wNumberedInstrumentsMenu = New ContextMenu

        Dim mnu As MenuItem = wNumberedInstrumentsMenu.MenuItems.Add("None")
        mnu.Tag = 1000
        AddHandler mnu.Click, AddressOf mnuHandler


        wNumberedInstrumentsMenu.MenuItems.Add("-")

        Dim cap As String
        Dim end_index As Integer
        ' Thirteen blocks cover 1 to 130. The last block, labelled 121 - 130, is cut off at 128.
        ' Items show one-based numbers, while their tags and array slots are zero-based.
        For i = 0 To 12
            cap = CStr(i * 10 + 1) & " - " & CStr((i + 1) * 10)

            Dim mnuSub As New MenuItem(cap)

            end_index = (i + 1) * 10
            If end_index > 128 Then end_index = 128

            For i2 As Integer = (i * 10 + 1) To end_index
                mnu = mnuSub.MenuItems.Add(CStr(i2))
                mnu.Tag = (i2 - 1)
                AddHandler mnu.Click, AddressOf mnuHandler

                PatchesMenus2(i2 - 1) = mnu
            Next
            wNumberedInstrumentsMenu.MenuItems.Add(mnuSub)
        Next
    End Sub

    Private Shared Sub LoadGMMenu()
        wGMInstrumentsMenu = New ContextMenu

        Dim mnu As MenuItem = wGMInstrumentsMenu.MenuItems.Add("None")
        mnu.Tag = 1000
        AddHandler mnu.Click, AddressOf mnuHandler


        wGMInstrumentsMenu.MenuItems.Add("-")

        ' The first entry of each page is its category heading and becomes the submenu caption;
        ' the remaining entries become items tagged with their patch number.
        For Each page As List(Of GMInstrument) In GMInstruments
            Dim mnuSub As New MenuItem(page(0).Name)

            For i As Integer = 1 To page.Count - 1
                Dim SubMnu As MenuItem = mnuSub.MenuItems.Add(page(i).Name)
                SubMnu.Tag = page(i).PatchN
                AddHandler SubMnu.Click, AddressOf mnuHandler
                PatchesMenus(page(i).PatchN) = SubMnu
            Next
            wGMInstrumentsMenu.MenuItems.Add(mnuSub)
        Next
    End Sub

    Private Shared Sub mnuHandler(ByVal Sender As MenuItem, ByVal e As EventArgs)
        mnuSelectedPatch = CInt(Sender.Tag)
    End Sub

    Private Shared Sub LoadList()
        ' A line that starts with a non-space is a category heading. An indented line longer than
        ' two characters after trimming is an instrument, numbered from 0 in file order across all
        ' categories.
        Dim s() As String = Split(My.Resources.GMInstruments, vbCrLf)
        Dim tmpList As New Collection
        Dim CurrentList As List(Of GMInstrument) = Nothing

        Dim PatchN As Integer = 0
        For Each aLine As String In s
            If aLine.Length > 0 Then
                If aLine.Chars(0) <> " " Then
                    If CurrentList IsNot Nothing AndAlso CurrentList.Count > 0 Then
                        tmpList.Add(CurrentList)
                    End If
                    CurrentList = New List(Of GMInstrument)
                    CurrentList.Add(New GMInstrument(aLine, -1))
                Else
                    aLine = Trim$(aLine)

                    If aLine.Length > 2 Then
                        CurrentList.Add(New GMInstrument(aLine, PatchN))
                        PatchN = PatchN + 1
                    End If
                End If
            End If
        Next

        ' Adds the last category, because the loop only stores a category when the next heading
        ' arrives.
        If Not CurrentList Is Nothing AndAlso CurrentList.Count > 0 Then tmpList.Add(CurrentList)

        GMInstruments = tmpList
    End Sub

    ''' <summary>
    ''' Runs once, before any shared member is first used, so both menus and the item arrays exist
    ''' by then.
    ''' </summary>
    Shared Sub New()
        LoadList()
        LoadGMMenu()
        LoadNumberedMenu()
    End Sub

End Class
