Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Race lookup value, as the view models read it.
    ''' </summary>
    Public Class Race
        Inherits LookupBase
    End Class
End Namespace
