Partial Class frmSetAutoTune

End Class
