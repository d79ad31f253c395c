Partial Public Class frmMain
    ''' <summary>
    ''' Private nested class of frmMain, so only the form can create it.
    ''' </summary>
    Private Class ChannelTab_Util

    End Class
End Class
