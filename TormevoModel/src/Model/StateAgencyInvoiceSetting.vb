Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice Setting record, as the view models read it.
    ''' </summary>
    Public Class StateAgencyInvoiceSetting
        Public Property StateAgencyInvoiceID As Integer
        Public Property PerItemFeeChargedByNC As String
        Public Property BankProcessingFeePerItem As String
        Public Property CostPerBoxOfCheckStock As String
        Public Property EBTFeePerMonth As Integer
        Public Property CostPerEBTCard As String
    End Class
End Namespace
