Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Print Label Type lookup value, as the view models read it.
    ''' </summary>
    Public Class PrintLabelType
        Inherits LookupBase
    End Class
End Namespace
