' Stand-in for HelpViewer.exe, the help viewer that the main window's Help menu starts (the program and
' its help pages are not in the tree): a plain window that says so, closed with OK.
Imports System.Windows.Forms

Module HelpViewerMain

    Sub Main()
        Application.EnableVisualStyles()
        Dim Viewer As New Form With {.Text = "Help", .Width = 420, .Height = 160, .StartPosition = FormStartPosition.CenterScreen}
        Dim Message As New Label With {.Text = "The help pages are not part of this build.", .Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}
        Dim OK As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
        AddHandler OK.Click, Sub() Viewer.Close()
        Viewer.Controls.Add(Message)
        Viewer.Controls.Add(OK)
        Viewer.AcceptButton = OK
        Application.Run(Viewer)
    End Sub

End Module
