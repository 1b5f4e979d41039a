Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market card deactivation record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketCardDeactivation
        Inherits ModelBase

        Public Property CardHolderName As String
        Public Property CardIssuance As CardIssuance
        Public Property CardNumberAsReturnedByEBTSystem As String
        Public Property DeactivateReason As Lookup.DeactivateReason
        Public Property InventoryTransaction As Object

    End Class

End Namespace
