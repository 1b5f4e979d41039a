Namespace Tormevo.Model

    ''' <summary>
    ''' What an inventory transaction moved: the item and how many units.
    ''' </summary>
    Public Class InventoryTransactionDetail
        Inherits ModelBase

        Public Property InventoryTransactionID As Integer
        Public Property ItemID As Integer
        ''' <summary>The units moved (always positive).</summary>
        Public Property Quantity As Integer

        ''' <summary>What that inventory transaction moved; Nothing when there is no such transaction.</summary>
        Public Shared Function GetInventoryTransactionDetailByInventoryTransactionID(InventoryTransactionID As Integer) As InventoryTransactionDetail
            Return DataServicesFactory.GetInventoryDataservice().GetInventoryTransactionDetail(InventoryTransactionID)
        End Function

    End Class

End Namespace
