Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' WICTask Priority Level lookup value, as the view models read it.
    ''' </summary>
    Public Class WICTaskPriorityLevel
        Inherits LookupBase
    End Class
End Namespace
