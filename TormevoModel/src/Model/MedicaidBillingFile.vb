Namespace Tormevo.Model
    ''' <summary>
    ''' Medicaid Billing File record, as the view models read it.
    ''' </summary>
    Public Class MedicaidBillingFile
        Inherits ModelBase

        Public Enum ResolutionStatus
            NotSet
            Sent
            Acknowledged
            PartiallyResolved
            Resolved
        End Enum
        Public Property Status As String
        Public Property FileDate As Date
        Public Property ReceiptStatusCode As String
        Public Property RecordStartDate As Date
        Public Property RecordEndDate As Date
        Public Property TotalRecords As Decimal
        Public Property ExceptionRecords As String
        Public Property HoldingRecords As String
        Public Property ResendRecords As String
        Public Property ReimbursementRequested As String
        Public Property ReimbursementUnresolved As String
        Public Property ReimbursementResolved As String
    End Class
End Namespace
