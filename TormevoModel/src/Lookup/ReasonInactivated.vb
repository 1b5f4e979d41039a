Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Reason Inactivated lookup value, as the view models read it.
    ''' </summary>
    Public Class ReasonInactivated
        Inherits LookupBase
    End Class
End Namespace
