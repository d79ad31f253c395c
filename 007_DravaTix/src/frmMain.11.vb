Imports GlobalDefinitions
Imports CommonForms
Imports TrackEditor

Partial Public Class frmMain
    Implements iMainForm, iMainFormKC

End Class
