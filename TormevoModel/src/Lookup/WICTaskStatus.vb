Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' WICTask Status lookup value, as the view models read it.
    ''' </summary>
    Public Class WICTaskStatus
        Inherits LookupBase
    End Class
End Namespace
