Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Audit Detail record, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditDetail
        Inherits ModelBase

        ''' <summary>
        ''' FoodSubcategory and UPC below are object-typed companions of FoodSubCategoryID and
        ''' UPCID, but nothing in this class keeps each pair in step, so setting one side leaves the
        ''' other as it was.
        ''' </summary>
        Public Property FoodSubCategoryID As Integer
        Public Property FoodSubcategory As FoodSubcategory
        Public Property InventoryAuditID As Integer
        ''' <summary>
        ''' These are the invoices for this detail, and each InventoryAuditInvoice points back to it
        ''' through its InventoryAuditDetailID; no list is allocated here, so the property is
        ''' Nothing until it is assigned.
        ''' </summary>
        Public Property InventoryAuditInvoices As List(Of InventoryAuditInvoice)
        Public Property InvoiceQuantity As Integer
        Public Property InvoicedPrice As Decimal
        Public Property InvoicedTotal As Decimal
        Public Property IsOverRedeemed As Boolean
        Public Property NetAmount As Decimal
        Public Property NetPrice As Decimal
        Public Property OverRedeemedAmount As Decimal
        Public Property OverRedeemedPrice As Decimal
        Public Property Price1 As Decimal
        Public Property Price2 As Decimal
        Public Property PriceFactor As Decimal
        Public Property RedeemedPrice As Decimal
        Public Property RedeemedTotal As Decimal
        Public Property ShelfQuantity1 As Integer
        Public Property ShelfQuantity2 As Integer
        Public Property StorageQuantity1 As Integer
        Public Property StorageQuantity2 As Integer
        Public Property TotalPrice1 As Decimal
        Public Property TotalPrice2 As Decimal
        ''' <summary>
        ''' TotalQuantity1 and TotalQuantity2 are Decimal while the shelf and storage counts are
        ''' Integer, and the class does not compute or check a total against those counts.
        ''' </summary>
        Public Property TotalQuantity1 As Decimal
        Public Property TotalQuantity2 As Decimal
        Public Property UPC As UPC
        Public Property UPCID As Integer
        Public Property UnRedeemedFICount1 As Integer
        Public Property UnRedeemedFICount2 As Integer
    End Class
End Namespace
