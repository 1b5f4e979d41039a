Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice Setting record: the fees and check stock an invoice was calculated
    ''' with, kept beside the invoice.
    ''' </summary>
    Public Class StateAgencyInvoiceSetting
        Inherits ModelBase

        Public Property StateAgencyInvoiceID As Integer
        Public Property PerItemFeeChargedByNC As Decimal
        Public Property BankProcessingFeePerItem As Decimal
        Public Property CheckStock As Integer?
        Public Property CostPerBoxOfCheckStock As Decimal
        Public Property EBTFeePerMonth As Decimal
        Public Property CostPerEBTCard As Decimal

        ''' <summary>Stores the setting; a new one takes the ID it was stored under.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetFinanceDataService().SaveStateAgencyInvoiceSetting(Me)
        End Sub

        ''' <summary>Saves the settings; given an invoice, they are made that invoice's settings first.</summary>
        Public Sub Save(Invoice As StateAgencyInvoice)
            If Invoice IsNot Nothing Then StateAgencyInvoiceID = Invoice.ID
            Save()
        End Sub
    End Class
End Namespace
