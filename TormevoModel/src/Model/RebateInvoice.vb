Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Invoice record, as the view models read it.
    ''' </summary>
    Public Class RebateInvoice
        Inherits ModelBase

        Public Property LastRedemptionDate As Date
        Public Property FileName As String
        Public Property FormulaSupplierID As Integer
        Public Property ContractId As String
        Public Property InvoiceNumber As String
        Public Property IsEBT As Boolean?
        Public Property FormulaSupplier As FormulaSupplier
        Public Property NetInvoiceAmount As Decimal
    End Class
End Namespace
