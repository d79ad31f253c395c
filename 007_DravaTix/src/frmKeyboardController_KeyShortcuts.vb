' Adds two helpers to frmKeyboardController: a class that parses shortcut text such as
' "Ctrl+Alt+F5" into modifier flags, a key name and a Keys value, and a comparer that orders
' buttons by TabIndex.
Partial Public Class frmKeyboardController
    Inherits System.Windows.Forms.Form

    Private Class KeyShortCutClass
        ''' Keys
        Public SourceString, Key As String
        Public Ctrl, Alt As Boolean
        ''' Converted Keys
        Private wKeyCode As Integer = 0
        Public Tag As Object
        ReadOnly Property KeyCode As System.Windows.Forms.Keys
            Get
                ' A wKeyCode of 0 means not yet converted, so the parse runs once; since Keys.None
                ' is also 0, a key that converts to None is parsed again on each read.
                If wKeyCode = 0 Then
                    wKeyCode = util_GetKeyCode(Key)
                End If
                Return wKeyCode
            End Get
        End Property
        Private Function util_GetKeyCode(ByVal Key As String) As System.Windows.Forms.Keys
            ' Enum.Parse ignores case here; no Key gives Keys.None, and a name that is not a Keys name throws.
            If Key Is Nothing Then Return System.Windows.Forms.Keys.None
            Return System.Enum.Parse(GetType(System.Windows.Forms.Keys), Key, True)
        End Function
        Sub New(ShortCut As String)
            SourceString = ShortCut
            FillData()
        End Sub
        Private Sub FillData()
            ' "ctrl + Alt + f5" gives Ctrl and Alt True and Key "f5"; every part other than alt or
            ' ctrl overwrites Key, so for "Shift+A" Key ends as "A".
            Dim S() As String = Split(SourceString, "+")
            For Each X As String In S
                X = Trim(X)
                If StrComp(X, "alt", CompareMethod.Text) = 0 Then
                    Alt = True
                    Continue For
                End If
                If StrComp(X, "ctrl", CompareMethod.Text) = 0 Then
                    Ctrl = True
                    Continue For
                End If
                If X <> "" Then
                    Key = X
                End If
            Next
        End Sub
    End Class

    Private Class ButtonComparer
        Inherits Generic.Comparer(Of Windows.Forms.Button)
        Public Overrides Function Compare(x As System.Windows.Forms.Button, y As System.Windows.Forms.Button) As Integer
            ' Orders buttons by ascending TabIndex: TabIndex 3 against 5 gives -2, so the first
            ' button comes before.
            Return x.TabIndex - y.TabIndex
        End Function
    End Class

End Class
