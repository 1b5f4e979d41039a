''' <summary>
''' Contract for converting list items to a target form and back.
''' </summary>
Public Interface IListItemConverter

    Function Convert(ByVal masterListItem As Object) As Object
    Function ConvertBack(ByVal targetListItem As Object) As Object

End Interface
