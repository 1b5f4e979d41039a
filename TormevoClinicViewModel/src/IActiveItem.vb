''' <summary>
''' Exposes one read-only flag that tells whether the item is active.
''' </summary>
Public Interface IActiveItem
    ReadOnly Property IsActive() As Boolean
End Interface
