Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Transaction record, as the view models read it.
    ''' </summary>
    Public Class InventoryTransaction
        Inherits ModelBase

        Public Property TransactionType As Lookup.TransactionType
        Public Property TransactionDatetime As Date?
        Public Property Item As Item
        Public Property ItemID As Integer
    End Class
End Namespace
