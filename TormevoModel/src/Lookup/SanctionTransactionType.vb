Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Sanction transaction (adjustment) type lookup value, as the view models read it (ID and Name).
    ''' </summary>
    Public Class SanctionTransactionType
        Inherits LookupBase
    End Class
End Namespace
