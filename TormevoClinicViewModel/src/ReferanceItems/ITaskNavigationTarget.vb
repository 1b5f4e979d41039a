Namespace ReferanceItems
    ''' <summary>
    ''' A screen a WIC task opens (its type's navigation page): it is given the task after it is
    ''' created.
    ''' </summary>
    Public Interface ITaskNavigationTarget
        Property Task As WICTask
    End Interface
End Namespace
