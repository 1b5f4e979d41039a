Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the finance data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class FinanceDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IFinanceDataService)
        Implements Model.IFinanceDataService

        Public Sub New()
            MyBase.New("FinanceService")
        End Sub

        Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements Model.IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
            Return Service.IsDuplicateCaseloadTrialAllocationName(StateAgencyID, AllocationName, IsStateAgency, AgencyID)
        End Function

        Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements Model.IFinanceDataService.GetFNS798Report
            Return Service.GetFNS798Report(ParticipationMonthID, FileName)
        End Function

        Public Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialLocalAgency) Implements Model.IFinanceDataService.GetCaseloadTrialLocalAgency
            Return Service.GetCaseloadTrialLocalAgency(FiscalYearID, AllocationName)
        End Function

        Public Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of Model.CaseloadTrialClinic) Implements Model.IFinanceDataService.GetCaseloadTrialClinic
            Return Service.GetCaseloadTrialClinic(FiscalYearID, AllocationName)
        End Function

        Public Function GetStateAgencyInvoiceTransactions() As List(Of Model.StateAgencyInvoice) Implements Model.IFinanceDataService.GetStateAgencyInvoiceTransactions
            Return Service.GetStateAgencyInvoiceTransactions()
        End Function

        ' b6: food-benefit and M-O operations
        Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object Implements Model.IFinanceDataService.GetMonthEndCloseByParticipationMonth
            Return Service.GetMonthEndCloseByParticipationMonth(ID, StateAgencyID)
        End Function

        Public Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of Model.MonthEndClose) Implements Model.IFinanceDataService.GetFoodBenefitDetails
            Return Service.GetFoodBenefitDetails(EnrollmentOrExtensions, Lostorbconvert, PurchaseCategoryList, Month, StateAgencyID)
        End Function

        Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As Model.MonthEndClose Implements Model.IFinanceDataService.GetLastClosedMonth
            Return Service.GetLastClosedMonth(GetStateAgencyID)
        End Function

        Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of Model.MonthEndClose) Implements Model.IFinanceDataService.GetAllClosedMonths
            Return Service.GetAllClosedMonths(GetStateAgencyID)
        End Function

        Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements Model.IFinanceDataService.GetClosedParticipationMonthIDs
            Return Service.GetClosedParticipationMonthIDs(StateAgencyID)
        End Function

        Public Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object Implements Model.IFinanceDataService.GetPage
            Return Service.GetPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetRecordCount(Filter As Object) As Object Implements Model.IFinanceDataService.GetRecordCount
            Return Service.GetRecordCount(Filter)
        End Function

        Public Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of Model.MedicaidBillingDetail) Implements Model.IFinanceDataService.GetPreviews
            Return Service.GetPreviews(PageSize, RecordCount, SortFields, Filter)
        End Function

        Public Function SaveStatuses(UpdatedDetails As Object) As Integer Implements Model.IFinanceDataService.SaveStatuses
            Return Service.SaveStatuses(UpdatedDetails)
        End Function

        Public Function GetFileDates() As List(Of Model.MedicaidBillingFile) Implements Model.IFinanceDataService.GetFileDates
            Return Service.GetFileDates()
        End Function

        Public Function GetByID(ID As Integer) As Model.MedicaidBillingFile Implements Model.IFinanceDataService.GetByID
            Return Service.GetByID(ID)
        End Function

        Public Function GetFiltered(Filter As Object) As Object Implements Model.IFinanceDataService.GetFiltered
            Return Service.GetFiltered(Filter)
        End Function

        Public Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.MonthlyTotalWICCategory) Implements Model.IFinanceDataService.GetMonthlyTotalWICCategoriesInRange
            Return Service.GetMonthlyTotalWICCategoriesInRange(StateAgencyID, StartDate, EndDate)
        End Function

    End Class

End Namespace
