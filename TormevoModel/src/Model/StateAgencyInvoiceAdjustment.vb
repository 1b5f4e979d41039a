Namespace Tormevo.Model
    ''' <summary>
    ''' State Agency Invoice Adjustment record, as the view models read it.
    ''' </summary>
    Public Class StateAgencyInvoiceAdjustment
        Inherits ModelBase

        Public Property StateAgencyInvoiceID As Integer
        Public Property Amount As Decimal
        Public Property Reason As String
        Public Property AdjustmentDate As Date

        ''' <summary>Stores the adjustment (new when its ID is 0); it takes its ID.</summary>
        Public Sub SaveAdjustment()
            ID = DataServicesFactory.GetFinanceDataService().SaveStateAgencyInvoiceAdjustment(Me)
        End Sub

        ''' <summary>The sum of the adjustments made to the state agency invoice; 0 when there are none.</summary>
        Public Shared Function GetTotalAdjustmentAmount(StateAgencyInvoiceID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetStateAgencyInvoiceAdjustments(StateAgencyInvoiceID).Sum(Function(a) a.Amount)
        End Function
    End Class
End Namespace
