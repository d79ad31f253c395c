Imports TrackEditor.GFTrackEventsCtrlParentClass
Imports BriteRel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits System.Windows.Forms.Form

End Class
