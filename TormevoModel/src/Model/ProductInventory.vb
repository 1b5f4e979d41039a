Namespace Tormevo.Model
    ''' <summary>
    ''' Product Inventory record, as the view models read it.
    ''' </summary>
    Public Class ProductInventory
        Inherits ModelBase

        Public Property Warehouse As Warehouse
        Public Property Product As Product
        Public Property WarehouseID As Integer
        Public Property QuantityOnHand As Integer
        Public Property QuantityReserved As Integer
        Public Property ProductID As Integer
    End Class
End Namespace
