Namespace Tormevo.Model
    ''' <summary>
    ''' Bank transfers of the state agency: when the money of rebate invoices comes in.
    ''' </summary>
    Public Class BankTransfer

        ''' <summary>The day of the month on which a rebate invoice's payment is expected to arrive.</summary>
        Public Shared ReadOnly Property CalculateEstimatedRebateInvoicePaymentDayOfMonth As Integer
            Get
                Return DataServicesFactory.GetFinanceDataService().GetEstimatedRebateInvoicePaymentDayOfMonth()
            End Get
        End Property

    End Class
End Namespace
