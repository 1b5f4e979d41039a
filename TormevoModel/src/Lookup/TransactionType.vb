Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Transaction Type lookup value, as the view models read it.
    ''' </summary>
    Public Class TransactionType
        Inherits LookupBase
    End Class
End Namespace
