Imports System.Speech

Imports GlobalDefinitions
Imports Project
Imports AudioEngine
Imports CommonForms
Imports TrackEditor
Imports BriteRel

Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared, so every open instance of this form reads and writes the same settings object. It is
    ''' created once, when the class is first used, and is never tied to a single window.
    ''' </summary>
    Public Shared KCSettings As New KCSettingsClass

    'project
    ''' <summary>
    ''' Because this is WithEvents, handlers that name it in a Handles clause attach when the field
    ''' is assigned. Reassigning it moves those handlers to the new object. While it is Nothing, no
    ''' channel events reach this form.
    ''' </summary>
    Private WithEvents ProjectChannelEvents As Project.Project_ChannelEventsHandler

End Class
