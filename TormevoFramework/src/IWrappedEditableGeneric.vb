''' <summary>
''' A wrapper typed by T that can be edited.
''' </summary>
Public Interface IWrappedEditableGeneric(Of T)
    Inherits IWrappedGeneric(Of T), IEditable

End Interface
