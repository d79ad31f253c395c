Imports DravaTix
Namespace Global.KC_Classes

End Namespace
