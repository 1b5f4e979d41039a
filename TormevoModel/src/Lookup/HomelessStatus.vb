Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Homeless Status lookup value, as the view models read it.
    ''' </summary>
    Public Class HomelessStatus
        Inherits LookupBase
    End Class
End Namespace
