Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' EBT redemption transaction type lookup value, as the view models read it (ID and Name).
    ''' </summary>
    Public Class EBTRedemptionTransactionType
        Inherits LookupBase
    End Class
End Namespace
