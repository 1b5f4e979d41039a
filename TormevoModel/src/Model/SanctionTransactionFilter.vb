Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Transaction Filter record, as the view models read it.
    ''' </summary>
    Public Class SanctionTransactionFilter
        ''' <summary>True lists every payment; False only the unclaimed ones.</summary>
        Public Property ViewAll As Boolean
        Public Property TransactionDate As Date?
    End Class
End Namespace
