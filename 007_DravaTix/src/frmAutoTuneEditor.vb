''' <summary>
''' Friend access keeps this class usable only within its own assembly.
''' </summary>
Friend Class frmAutoTuneEditor

End Class
