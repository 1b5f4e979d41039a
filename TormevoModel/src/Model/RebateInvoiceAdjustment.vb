Namespace Tormevo.Model
    ''' <summary>
    ''' Rebate Invoice Adjustment record, as the view models read it.
    ''' </summary>
    Public Class RebateInvoiceAdjustment
        Inherits ModelBase

        Public Property RebateInvoiceID As Integer
        Public Property AdjustmentDate As Date
        Public Property Amount As Decimal
        Public Property Reason As String

        ''' <summary>The adjustment of that rebate invoice; Nothing when it has none.</summary>
        Public Shared Function GetRebateInvoiceAdjustmentByRebateInvoiceID(RebateInvoiceID As Integer) As RebateInvoiceAdjustment
            Return DataServicesFactory.GetFinanceDataService().GetRebateInvoiceAdjustments(RebateInvoiceID).FirstOrDefault()
        End Function

        ''' <summary>Stores the adjustment (a new one when ID is 0) and keeps the ID given.</summary>
        Public Shared Sub SaveRebateInvoiceAdjustment(Adjustment As RebateInvoiceAdjustment)
            Adjustment.ID = DataServicesFactory.GetFinanceDataService().SaveRebateInvoiceAdjustment(Adjustment)
        End Sub
    End Class
End Namespace
