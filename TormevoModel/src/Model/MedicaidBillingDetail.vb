Namespace Tormevo.Model
    ''' <summary>
    ''' Medicaid Billing Detail record, as the view models read it.
    ''' </summary>
    Public Class MedicaidBillingDetail
        Inherits ModelBase

        Public Property Status As String
        Public Property OriginalStatus As String
        Public Property ctMedicaidBillingDetailStatusID As Integer
        Public Property IndividualID As Integer
        Public Property ParticipationMonth As ParticipationMonth
        Public Property BilledDate As Date
        Public Property RedemptionDate As Date
        Public Property Procedure As String
        Public Property Icd9 As String
        Public Property IndividualName As String
        Public Property QuantityIssued As Integer
        Public Property QuantityRedeemed As Integer
        Public Property RedemptionAmount As Decimal
        Public Property MedicaidCode As String
        Public Property RequestedAmount As Decimal
        Public Property PaidAmount As Decimal
        Public Property MedicaidResponseCode As String
        ''' <summary>The rows of the page: RecordCount rows from StartRecord of those the filter finds, in the sort fields' order.</summary>
        Public Shared Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As List(Of MedicaidBillingDetail)
            Return DataServicesFactory.GetFinanceDataService().GetPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        ''' <summary>How many rows the filter finds.</summary>
        Public Shared Function GetRecordCount(Filter As MedicaidBillingDetailFilter) As Integer
            Return DataServicesFactory.GetFinanceDataService().GetRecordCount(Filter)
        End Function

        ''' <summary>For each page (from 1), the names of its first and last rows.</summary>
        Public Shared Function GetPreviews(PageSize As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As MedicaidBillingDetailFilter) As Dictionary(Of Integer, String)
            Return DataServicesFactory.GetFinanceDataService().GetPreviews(PageSize, RecordCount, SortFields, Filter)
        End Function

        Public Shared Function SaveStatuses(UpdatedDetails As Dictionary(Of Integer, Lookup.MedicaidBillingDetailStatus.Status)) As Integer
            Return DataServicesFactory.GetFinanceDataService().SaveStatuses(UpdatedDetails)
        End Function

        ''' <summary>The billing file the row was sent in.</summary>
        Public Property MedicaidBillingFileID As Integer
        ''' <summary>The party billed.</summary>
        Public Property ThirdPartyBillingPartyID As Integer
        ''' <summary>The state agency billing.</summary>
        Public Property StateAgencyID As Integer
    End Class
End Namespace
