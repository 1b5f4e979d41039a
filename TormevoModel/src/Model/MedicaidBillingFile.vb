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
        Public Shared Function GetFileDates() As Dictionary(Of Integer, Date)
            Return DataServicesFactory.GetFinanceDataService().GetFileDates()
        End Function

        Public Shared Function GetByID(ID As Integer) As MedicaidBillingFile
            Return DataServicesFactory.GetFinanceDataService().GetByID(ID)
        End Function

        Public Shared Function GetFiltered(Filter As MedicaidBillingFileFilter) As List(Of MedicaidBillingFile)
            Return DataServicesFactory.GetFinanceDataService().GetFiltered(Filter)
        End Function
        ''' <summary>The state agency that sent the file.</summary>
        Public Property StateAgencyID As Integer

        ''' <summary>The third-party billing party the file was sent to.</summary>
        Public Property ThirdPartyBillingPartyID As Integer


        ''' <summary>How far the file's rows are resolved (a ResolutionStatus value).</summary>
        Public Property ResolutionStatusID As Integer
    End Class
End Namespace
