''' <summary>
''' List contract over T: indexed access, add, remove, clear and enumeration.
''' </summary>
Public Interface IWeakList(Of T)
    Inherits IEnumerable(Of T)

    Function Item(ByVal Index As Integer) As T
    Function AsEnumerable() As IEnumerable(Of T)
    Sub Add(ByVal Item As T)
    Sub Remove(ByVal Item As T)
    Sub Clear()

End Interface
