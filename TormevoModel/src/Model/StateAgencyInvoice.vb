Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice record, as the view models read it.
    ''' </summary>
    Public Class StateAgencyInvoice
        Inherits ModelBase

        Public Property LastRedemptionDate As Date
        Public Property IsPaid As Boolean?
        Public Property StateAccountingPreTransactionID As Integer
        Public Property IsEBT As Boolean?
        Public Property StateAgencyID As Integer

        ''' <summary>Stores the invoice and returns the ID it was stored under.</summary>
        Public Function SaveOrUpdateStateAgencyInvoice() As Integer
            Return DataServicesFactory.GetFinanceDataService().SaveStateAgencyInvoice(Me)
        End Function

        ''' <summary>The EBT (IsEBT True) or the check (False) invoice with the latest redemption date; Nothing when none was saved.</summary>
        Public Shared Function GetLastStateAgencyInvoiceTransaction(IsEBT As Boolean) As StateAgencyInvoice
            Return DataServicesFactory.GetFinanceDataService().GetLastStateAgencyInvoice(IsEBT)
        End Function
    End Class
End Namespace
