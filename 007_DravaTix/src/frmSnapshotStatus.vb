''' <summary>
''' Progress of the video snapshots being made; the main window fills ProgressBar1 and closes it.
''' </summary>
Public Class frmSnapshotStatus

End Class
