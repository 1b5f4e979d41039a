Namespace Tormevo.Model
    ''' <summary>
    ''' State Accounting Unallocated Transaction record, as the view models read it.
    ''' </summary>
    Public Class StateAccountingUnallocatedTransaction
        Public Property TransactionAmount As Decimal

        ''' <summary>The transactions of the category in the fiscal year that are not allocated yet.</summary>
        Public Shared Function GetUnallocatedTransactionsByFiscalYear(Category As StateAccountingPreTransaction.AccountingPreTransactionCategory, FiscalYear As FiscalYear) As List(Of StateAccountingUnallocatedTransaction)
            Return DataServicesFactory.GetFinanceDataService().GetUnallocatedTransactionsByFiscalYear(CInt(Category), FiscalYear.ID)
        End Function
    End Class
End Namespace
