Namespace Tormevo.Model
    ''' <summary>
    ''' Inventory Audit Invoice record, as the view models read it.
    ''' </summary>
    Public Class InventoryAuditInvoice
        Inherits ModelBase

        Public Property CommentThreadID As Integer?
        Public Property DateReceived As Date
        Public Property FormulaSupplierID As Integer
        Public Property GrocerySupplierID As Integer
        Public Property InventoryAuditDetailID As Integer
        Public Property QuantityReceived As Integer
        Public Property WholeSalerName As String
        ''' <summary>A copy of the invoice sharing its referenced records (suppliers, comments).</summary>
        Public Function ShallowCopy(Of T As InventoryAuditInvoice)() As T
            Return DirectCast(MemberwiseClone(), T)
        End Function

        Public Property Date2 As Date?

        Public Property Date1 As Date?
    End Class
End Namespace
