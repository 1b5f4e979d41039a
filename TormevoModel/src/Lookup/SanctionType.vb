Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Sanction Type lookup value, as the view models read it.
    ''' </summary>
    Public Class SanctionType
        Inherits LookupBase
    End Class
End Namespace
