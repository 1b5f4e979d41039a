Namespace Tormevo.Model

    ''' <summary>
    ''' The detail file of a read rebate invoice, as the batch process history shows it.
    ''' </summary>
    Public Class RebateInvoiceDetail

        ''' <summary>
        ''' Reads the rebate invoice detail file of that name into FileStream; False, with the
        ''' reason in ErrorDescription, when it can't be read.
        ''' </summary>
        Public Shared Function ReadRebateInvoiceDetailFile(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean
            Return DataServicesFactory.GetFinanceDataService().ReadRebateInvoiceDetailFile(FileName, FileStream, ErrorDescription)
        End Function

    End Class

End Namespace
