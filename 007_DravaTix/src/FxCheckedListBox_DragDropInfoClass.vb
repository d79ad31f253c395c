Partial Public Class frmMain

    Private Class FxCheckedListBox_DragDropInfoClass
    End Class
End Class
