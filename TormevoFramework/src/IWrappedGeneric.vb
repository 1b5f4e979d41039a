''' <summary>
''' Generic wrapped object contract with a step that initializes its item.
''' </summary>
Public Interface IWrappedGeneric(Of T)
    Inherits IWrappedObject

    Sub InitializeItem()

End Interface
