' Wrapped editable object contract adding editing, pending-commit and initialized flags.
Imports System.ComponentModel

Public Interface IWrappedEditable
    Inherits IWrappedObject
    Inherits IEditableObject

    Property IsEditing As Boolean
    Property IsCommitPending As Boolean
    ReadOnly Property IsInitialized As Boolean

End Interface
