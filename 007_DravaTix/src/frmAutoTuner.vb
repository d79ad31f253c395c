''' <summary>
''' Declares a class whose body holds no fields, properties or methods.
''' </summary>
Class frmAutoTuner

End Class
