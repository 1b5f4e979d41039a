Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Invoice Adjustment record, as the view models read it.
    ''' </summary>
    Public Class RebateInvoiceAdjustment
        Public Property RebateInvoiceID As Integer
        Public Property AdjustmentDate As Date
        Public Property Amount As Decimal
        Public Property Reason As String
    End Class
End Namespace
