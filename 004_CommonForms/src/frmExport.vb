''' <summary>
''' Runs an export as a progress dialog in one of two modes chosen through workMode, with its engine
''' objects supplied through the iExportForm properties before ShowDialog. In BounceProject mode,
''' Shown starts the audio engine, and progress arrives through the FastBounce UpdateStatus event,
''' which closes the dialog when it reports completion. In ConvertToWMA mode, Shown runs the encoder
''' loop itself, pumping messages between steps so Cancel can set a flag that aborts the encode.
''' Either way, DialogResult tells the caller whether the export finished (OK) or was cancelled.
''' </summary>
Public Class frmExport
    Implements Project.Export.iExportForm

    Enum formMode
        BounceProject
        ConvertToWMA
    End Enum

    Private wworkMode As formMode = formMode.BounceProject
    ''' <summary>
    ''' Read only by the WMA loop in frmExport_Shown, which checks it after each encode step.
    ''' </summary>
    Private wCancelRequested As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private wwmaEncoder As AudioEngine.WmaEncoder
    Private wAudioEngineOBJ As AudioEngine.AE

    ''' <summary>
    ''' Declared WithEvents so FastBounceObj_UpdateStatus is wired to whichever object is assigned.
    ''' It must be set before a bounce starts, or no progress is shown.
    ''' </summary>
    Private WithEvents wFastBounceObj As AudioEngine.AE_FastBounce


#Region " EVENTS "

    ''' <summary>
    ''' While bouncing, cancel closes the dialog at once. While encoding, the loop is running inside
    ''' frmExport_Shown, so cancel only raises the flag for that loop to act on.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        If wworkMode = formMode.BounceProject Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        ElseIf wworkMode = formMode.ConvertToWMA Then
            wCancelRequested = True
        End If
    End Sub

    Private Sub frmExport_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim Percentage As Double

        If wworkMode = formMode.BounceProject Then
            wAudioEngineOBJ.Start()
        ElseIf wworkMode = formMode.ConvertToWMA Then
            Me.Text = "Convert to WMA"
            Me.Refresh()

            ' Encode returns True when finished and leaves the progress fraction in Percentage.
            ' For example, 0.423 is shown as "42 %".
            Do Until wwmaEncoder.Encode(Percentage)
                Label2.Text = CInt(Percentage * 100) & " %"
                Threading.Thread.Sleep(1)
                ' Without DoEvents, the Cancel click could never be processed while this loop runs
                ' on the UI thread.
                Application.DoEvents()
                If wCancelRequested Then
                    wwmaEncoder.Abort()
                    Exit Do
                End If
            Loop


            ' After an abort the result is Cancel; otherwise the encoder ran to completion and the
            ' result is OK.
            If wCancelRequested Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            Me.Close()
        End If
    End Sub

    Private Sub FastBounceObj_UpdateStatus(ByVal Percentage As Integer) Handles wFastBounceObj.UpdateStatus
        ' The value 1000 marks completion. Any other value is shown as a percentage, for example
        ' 57 as "57 %".
        If Percentage = 1000 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            Label2.Text = Percentage & " %"
        End If
    End Sub

#End Region

    Public Property AudioEngineOBJ() As AudioEngine.AE Implements Project.Export.iExportForm.AudioEngineOBJ
        Get
            Return wAudioEngineOBJ
        End Get
        Set(ByVal value As AudioEngine.AE)
            wAudioEngineOBJ = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a fresh form, so code that holds only an iExportForm can make new instances.
    ''' </summary>
    Public Function Create() As Project.Export.iExportForm Implements Project.Export.iExportForm.Create
        Create = New frmExport
    End Function

    Public Property FastBounceObj() As AudioEngine.AE_FastBounce Implements Project.Export.iExportForm.FastBounceObj
        Get
            Return wFastBounceObj
        End Get
        Set(ByVal value As AudioEngine.AE_FastBounce)
            wFastBounceObj = value
        End Set
    End Property

    Public Overloads Function ShowDialog(ByVal Owner As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult Implements Project.Export.iExportForm.ShowDialog
        Return MyBase.ShowDialog(Owner)
    End Function

    Public Property wmaEncoder() As AudioEngine.WmaEncoder Implements Project.Export.iExportForm.wmaEncoder
        Get
            Return wwmaEncoder
        End Get
        Set(ByVal value As AudioEngine.WmaEncoder)
            wwmaEncoder = value
        End Set
    End Property

    Public Property workMode() As Project.Export.formMode Implements Project.Export.iExportForm.workMode
        Get
            Return wworkMode
        End Get
        Set(ByVal value As Project.Export.formMode)
            wworkMode = value
        End Set
    End Property
End Class
