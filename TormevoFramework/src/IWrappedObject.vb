''' <summary>
''' An object that wraps another, reachable untyped through Item.
''' </summary>
Public Interface IWrappedObject

    Property Item As Object

End Interface
