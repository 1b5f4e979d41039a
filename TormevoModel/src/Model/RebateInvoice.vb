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
        Public Property DateGenerated As Date
        Public Property PaidStatusIndicator As String
        Public Property IsMidMonthInvoice As Boolean
        Public Property StateAccountingPreTransactionID As Integer?
        ''' <summary>The accounting entry of the invoice; its TrackingData is the number the invoices are searched by.</summary>
        Public Property StateAccountingPreTransaction As StateAccountingPreTransaction

        Public Shared Function GetAllRebateInvoices() As List(Of RebateInvoice)
            Return DataServicesFactory.GetFinanceDataService().GetRebateInvoices()
        End Function

        ''' <summary>The last redemption date of the supplier's latest earlier invoice (EBT or paper alike as asked); Nothing when there is none.</summary>
        Public Shared Function GetLastInvoiceDateByLastRedemptionDate(FormulaSupplierID As Integer, LastRedemptionDate As Date, IsEBT As Boolean) As Date?
            Return (From ri In GetAllRebateInvoices()
                    Where ri.FormulaSupplierID = FormulaSupplierID AndAlso ri.IsEBT.GetValueOrDefault() = IsEBT AndAlso ri.LastRedemptionDate < LastRedemptionDate
                    Select CType(ri.LastRedemptionDate, Date?)).Max()
        End Function

        ''' <summary>The supplier's invoice with the latest last redemption date under that contract; Nothing when there is none.</summary>
        Public Shared Function GetLatestRebateInvoiceByFormulaSupplierID(FormulaSupplierID As Integer, ContractId As String, IsMidMonthInvoice As Boolean, IsEBT As Boolean) As RebateInvoice
            Return (From ri In GetAllRebateInvoices()
                    Where ri.FormulaSupplierID = FormulaSupplierID AndAlso String.Equals(ri.ContractId, ContractId, StringComparison.OrdinalIgnoreCase) AndAlso
                          ri.IsMidMonthInvoice = IsMidMonthInvoice AndAlso ri.IsEBT.GetValueOrDefault() = IsEBT
                    Order By ri.LastRedemptionDate Descending).FirstOrDefault()
        End Function
    End Class
End Namespace
