Option Strict On
Option Explicit On


Namespace My.Resources
    
End Namespace
