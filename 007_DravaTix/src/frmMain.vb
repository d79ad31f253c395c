Imports CommonForms
Imports DalneZo.Audio
Imports NormeDor
Imports DalneZo.MIDI
Imports DalneZo.WMF
Imports System.Security
Imports DravaTix.Definitions
Imports DravaTix.Accessibility
Imports TrackEditor
Imports TrackEditor.Definitions
Imports DalneZo.Definitions
Imports DalneZo.Common
Imports DalneZo.Speech
Imports BriteRel
Imports System.Windows.Forms

Public Partial Class frmMain
    Implements TrackEditor.iMainForm, iMainFormKC

End Class
