Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Transaction Filter record, as the view models read it.
    ''' </summary>
    Public Class SanctionTransactionFilter
    End Class
End Namespace
