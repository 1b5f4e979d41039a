Namespace Tormevo.Model

    ''' <summary>
    ''' A clinic's amounts in a named caseload trial allocation of a fiscal year.
    ''' </summary>
    Public Class CaseloadTrialClinic
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property AllocationName As String
        Public Property Version As String
        Public Property ClinicID As Integer
        Public Property AllocationAmount As Decimal?
        Public Property CalculatedAllocationAmount As Decimal?
        Public Property CalculatedCaseloadAmount As Decimal?
        Public Property CaseloadAmount As Decimal
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property UnderThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?

        ''' <summary>The name of the trial allocation the row belongs to (AllocationName).</summary>
        Public Property TrialAllocationName As String
            Get
                Return AllocationName
            End Get
            Set(value As String)
                AllocationName = value
            End Set
        End Property

        ''' <summary>The caseload the named trial gives the state agency's clinics outside the local agency.</summary>
        Public Shared Function GetCaseloadAllocationExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetClinicCaseloadExcludingLocalAgency(LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        ''' <summary>Saves the trial rows; CommentThreadID is the allocation's comment thread (Nothing: none).</summary>
        Public Shared Sub SaveList(Caseloads As List(Of CaseloadTrialClinic), CommentThreadID As Integer?)
            DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialClinics(Caseloads, False)
        End Sub

        ''' <summary>Saves the trial rows and sets each local agency's trial caseload to the sum of its clinics'.</summary>
        Public Shared Sub SaveListAndLocalAgencyCaseload(Caseloads As List(Of CaseloadTrialClinic), CommentThreadID As Integer?)
            DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialClinics(Caseloads, True)
        End Sub

    End Class

End Namespace
