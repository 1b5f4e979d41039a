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

        ''' <summary>The last redemption date of the invoice before this one (the day before this invoice's redemptions start); Nothing for the first.</summary>
        Public Property PreviousInvoiceDate As Date?

        ''' <summary>
        ''' The number of the next invoice of the month of that last redemption date: the month
        ''' (yyyyMM), a dash and the invoice's place among that month's invoices (two digits).
        ''' </summary>
        Public Shared Function GetNextRebateContractInvoiceNumber(LastRedemptionDate As Date) As String
            Dim _Month = LastRedemptionDate.ToString("yyyyMM")
            Dim _Count = GetAllRebateInvoices().Where(Function(ri) ri.InvoiceNumber IsNot Nothing AndAlso ri.InvoiceNumber.StartsWith(_Month & "-")).Count()
            Return String.Format("{0}-{1:00}", _Month, _Count + 1)
        End Function

        ''' <summary>
        ''' The supplier's mid-month invoices under that contract of the month of that last
        ''' redemption date, up to it, posted for that state agency.
        ''' </summary>
        Public Shared Function MidMonthRISForFormulaSupplier(StateAgencyID As Integer, LastRedemptionDate As Date, FormulaSupplierID As Integer, ContractId As String) As List(Of RebateInvoice)
            Return (From ri In GetAllRebateInvoices()
                    Where ri.IsMidMonthInvoice AndAlso ri.FormulaSupplierID = FormulaSupplierID AndAlso String.Equals(ri.ContractId, ContractId, StringComparison.OrdinalIgnoreCase) AndAlso
                          ri.LastRedemptionDate.Year = LastRedemptionDate.Year AndAlso ri.LastRedemptionDate.Month = LastRedemptionDate.Month AndAlso ri.LastRedemptionDate <= LastRedemptionDate AndAlso
                          (ri.StateAccountingPreTransaction Is Nothing OrElse ri.StateAccountingPreTransaction.StateAgencyID.GetValueOrDefault(StateAgencyID) = StateAgencyID)
                    Order By ri.LastRedemptionDate).ToList()
        End Function

        ''' <summary>
        ''' Stores the invoice (a new one when ID is 0), generated today for the redemptions after
        ''' LastInvoiceDate; returns it with its ID.
        ''' </summary>
        Public Shared Function SaveOrUpdateRebateInvoice(Invoice As RebateInvoice, LastInvoiceDate As Date?, IsEBT As Boolean) As RebateInvoice
            Invoice.PreviousInvoiceDate = LastInvoiceDate
            Invoice.IsEBT = IsEBT
            Invoice.DateGenerated = Date.Today
            Invoice.ID = DataServicesFactory.GetFinanceDataService().SaveRebateInvoice(Invoice)
            Return Invoice
        End Function
    End Class
End Namespace
