''' <summary>
''' Editing semantics of a wrapper: begin, cancel or end an edit, with editing, pending-commit
''' and initialized flags.
''' </summary>
Public Interface IEditable

    Property IsEditing As Boolean
    Property IsCommitPending As Boolean
    ReadOnly Property IsInitialized As Boolean

    Sub SetAsInitialized()
    Sub BeginEdit()
    Sub CancelEdit()
    Sub EndEdit()

End Interface
