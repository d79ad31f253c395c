''' <summary>
''' Modal dialog that lists a project's audio channels and returns the one the user picks. The
''' caller must set Project, and may set SelectedChannelID, before showing it. On Load the list box
''' is filled in the project's channel order, skipping non-audio channels and tagging the current
''' one. OK stores the chosen ID in ResultChannelID and returns DialogResult.OK, while Cancel leaves
''' that ID unchanged.
''' </summary>
Public Class frmKC_ChannelBrowser
    ''' <summary>
    ''' Wraps a channel ID with its display text; ToString gives the list box the text to show.
    ''' </summary>
    Private Class ListBoxItem
        Public ChannelID As Long
        Public ChannelName As String

        Public Overrides Function ToString() As String
            Return ChannelName
        End Function

        Public Sub New(ChannelID As Long, ChannelName As String)
            Me.ChannelID = ChannelID
            Me.ChannelName = ChannelName
        End Sub
    End Class

    Public Project As Project.ProjectClass
    Public SelectedChannelID As Long

    Private wResultChannelID As Long
    Public ReadOnly Property ResultChannelID() As Long
        Get
            Return wResultChannelID
        End Get
    End Property

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        If ListBox1.SelectedItem Is Nothing Then
            MsgBox("Please select a channel", vbExclamation, Me.Text)
            Exit Sub
        End If

        Try
            ' The cast recovers the ID, so ResultChannelID only means something when the dialog
            ' returns OK.
            wResultChannelID = DirectCast(ListBox1.SelectedItem, ListBoxItem).ChannelID
        Catch ex As Exception
            Beep()
            Exit Sub
        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Property DialogTitle() As String
        Get
            Return Me.Text
        End Get
        Set(value As String)
            Me.Text = value
        End Set
    End Property

    Public Property DialogText() As String
        Get
            Return Label1.Text
        End Get
        Set(value As String)
            Label1.Text = value
        End Set
    End Property

    Private Sub UpdateChannelList()
        ListBox1.Items.Clear()

        For Each ChannelID As Long In Project.ChannelsOrder
            Dim TempChannel As Object = Project.Channel(ChannelID)
            If Not TypeOf TempChannel Is Project.AudioChannel Then Continue For
            Dim TempAudioChannel As Project.AudioChannel = TempChannel

            Dim CurrentFlag As String = ""
            ' The suffix only changes the display text, e.g. channel 5 titled Drums shows as
            ' "Drums (Current)" when SelectedChannelID is 5.
            If ChannelID = SelectedChannelID Then CurrentFlag = " (Current)"

            ListBox1.Items.Add(New ListBoxItem(ChannelID, TempAudioChannel.Title & CurrentFlag))
        Next
    End Sub

    Private Sub frmKC_ChannelBrowser_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        UpdateChannelList()
    End Sub
End Class
