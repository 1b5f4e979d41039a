Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice Adjustment record, as the view models read it.
    ''' </summary>
    Public Class StateAgencyInvoiceAdjustment
        Public Property StateAgencyInvoiceID As Integer
        Public Property Amount As Decimal
        Public Property Reason As String
        Public Property AdjustmentDate As Date
    End Class
End Namespace
