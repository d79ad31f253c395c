' Extends Button with two string properties holding shortcut text, stored in plain fields; the
' class adds no behavior of its own.
Imports System.ComponentModel

Public Class CtrlButtonEx1
    Inherits Button

    Public Property KeyShortcutInfo() As String
        Get
            Return wKeyShortcutInfo
        End Get
        Set(value As String)
            wKeyShortcutInfo = value
        End Set
    End Property
    Private wKeyShortcutInfo As String

    ''' <summary>
    ''' The Editor attribute lets the designer edit this value as multiline text.
    ''' </summary>
    <Editor("System.ComponentModel.Design.MultilineStringEditor, System.Design", "System.Drawing.Design.UITypeEditor")> Public Property KeyShortCutSpecialText() As String
        Get
            Return wKeyShortCutSpecialText
        End Get
        Set(value As String)
            wKeyShortCutSpecialText = value
        End Set
    End Property
    Private wKeyShortCutSpecialText As String
End Class
