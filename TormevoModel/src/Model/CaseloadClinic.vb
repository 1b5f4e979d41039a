Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload clinic record, as the view models read it.
    ''' </summary>
    Public Class CaseloadClinic
        Inherits ModelBase

        Public Property CaseloadAmount As Decimal
        Public Property Clinic As Clinic
        Public Property ClinicID As Integer
        Public Property CurrentYearMonthlyCaseloadSeasonalCoefficient As List(Of Decimal)
        Public Property CurrentYearMonthlyParticipation As Object
        Public Property FiscalYear As FiscalYear
        Public Property FiscalYearID As Integer
        Public Property IsPublished As Boolean
        Public Property OverThresholdPercent As Decimal
        Public Property PriorYearCaseload As String
        Public Property PriorYearParticipation As String
        Public Property PublishReminderDate As Date?
        Public Property CalculatedCaseloadAmount As Decimal?

        ''' <summary>The caseload given to the state agency's clinics outside the local agency in the fiscal year.</summary>
        Public Shared Function GetCaseloadAllocationExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer) As Decimal
            Return DataServicesFactory.GetFinanceDataService().GetClinicCaseloadExcludingLocalAgency(LocalAgencyID, FiscalYearID, Nothing)
        End Function

        ''' <summary>A row per clinic of the state agency (from the named trial allocation when one is given), with last year's caseload and participation.</summary>
        Public Shared Function GetByStateAgencyIDWithPriorYearData(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadClinics(StateAgencyID, 0, FiscalYearID, TrialAllocationName)
        End Function

        Public Shared Function GetByLocalAgencyIDWithPriorYearData(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)
            Return DataServicesFactory.GetFinanceDataService().GetCaseloadClinics(0, LocalAgencyID, FiscalYearID, TrialAllocationName)
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadClinic))
            DataServicesFactory.GetFinanceDataService().SaveCaseloadClinics(Caseloads, False)
        End Sub

        ''' <summary>Saves the clinics' caseloads and sets each local agency's caseload to the sum of its clinics'.</summary>
        Public Shared Sub SaveListAndLocalAgencyCaseload(Caseloads As List(Of CaseloadClinic))
            DataServicesFactory.GetFinanceDataService().SaveCaseloadClinics(Caseloads, True)
        End Sub
        Public Property UnderThresholdPercent As Decimal
        Public Property Version As String

    End Class

End Namespace
