Imports AudioEngine
Imports BriteRel

Namespace UndoState

End Namespace
