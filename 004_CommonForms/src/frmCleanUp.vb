''' <summary>
''' Exposes the form's four labels through the ifrmCleanUp interface, so code that holds only the
''' interface can update them. The form refuses to close until AllowClose is set to True.
''' </summary>
Public Class frmCleanUp
    Implements Project.Project_Util.ifrmCleanUp
    Public AllowClose As Boolean = False
    Private Sub frmCleanUp_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Every close request is cancelled, including the user's, so a caller must set AllowClose
        ' to True before calling Close.
        If Not AllowClose Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' The property is private, so these labels can be reached only through the interface.
    ''' </summary>
    Private ReadOnly Property ifrmCleanUp_Label1() As System.Windows.Forms.Label Implements Project.Project_Util.ifrmCleanUp.Label1
        Get
            Return Label1
        End Get
    End Property
    Private ReadOnly Property ifrmCleanUp_Label2() As System.Windows.Forms.Label Implements Project.Project_Util.ifrmCleanUp.Label2
        Get
            Return Label2
        End Get
    End Property
    Private ReadOnly Property ifrmCleanUp_Label3() As System.Windows.Forms.Label Implements Project.Project_Util.ifrmCleanUp.Label3
        Get
            Return Label3
        End Get
    End Property
    Private ReadOnly Property ifrmCleanUp_Label4() As System.Windows.Forms.Label Implements Project.Project_Util.ifrmCleanUp.Label4
        Get
            Return Label4
        End Get
    End Property
End Class
