Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Sanction Status lookup value, as the view models read it.
    ''' </summary>
    Public Class SanctionStatus
        Inherits LookupBase
    End Class
End Namespace
