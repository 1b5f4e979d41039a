''' <summary>
''' Stand-in for the finance service: caseload trial allocation names and rows, state agency invoices
''' and FNS-798 report files kept in the store.
''' </summary>
Public Class FinanceService
    Implements IFinanceDataService

    Public Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean Implements IFinanceDataService.IsDuplicateCaseloadTrialAllocationName
        Dim names As List(Of String) = Nothing
        Return CaseloadTrialAllocationNames.TryGetValue(Tuple.Create(StateAgencyID, IsStateAgency, AgencyID), names) AndAlso
               names.Any(Function(n) String.Equals(n.Trim(), AllocationName.Trim(), StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte() Implements IFinanceDataService.GetFNS798Report
        Dim report As Byte() = Nothing
        Fns798Reports.TryGetValue(Tuple.Create(ParticipationMonthID, FileName), report)
        Return report
    End Function

    Public Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialLocalAgency) Implements IFinanceDataService.GetCaseloadTrialLocalAgency
        Return Table(Of CaseloadTrialLocalAgency).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.AllocationName, AllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialClinic) Implements IFinanceDataService.GetCaseloadTrialClinic
        Return Table(Of CaseloadTrialClinic).Where(Function(t) t.FiscalYearID = FiscalYearID AndAlso String.Equals(t.AllocationName, AllocationName, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetStateAgencyInvoiceTransactions() As List(Of StateAgencyInvoice) Implements IFinanceDataService.GetStateAgencyInvoiceTransactions
        Return Table(Of StateAgencyInvoice).All()
    End Function

    ' b6: food-benefit and M-O operations
    Public Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object Implements IFinanceDataService.GetMonthEndCloseByParticipationMonth
        Throw Lacks("MonthEndClose data behind GetMonthEndCloseByParticipationMonth")
    End Function

    Public Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of MonthEndClose) Implements IFinanceDataService.GetFoodBenefitDetails
        Throw Lacks("MonthEndClose data behind GetFoodBenefitDetails")
    End Function

    Public Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose Implements IFinanceDataService.GetLastClosedMonth
        Return Table(Of MonthEndClose).Find(CInt(GetStateAgencyID))
    End Function

    Public Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose) Implements IFinanceDataService.GetAllClosedMonths
        Throw Lacks("MonthEndClose data behind GetAllClosedMonths")
    End Function

    Public Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer) Implements IFinanceDataService.GetClosedParticipationMonthIDs
        Throw Lacks("MonthEndClose data behind GetClosedParticipationMonthIDs")
    End Function

    Public Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object Implements IFinanceDataService.GetPage
        Throw Lacks("MedicaidBillingDetail data behind GetPage")
    End Function

    Public Function GetRecordCount(Filter As Object) As Object Implements IFinanceDataService.GetRecordCount
        Throw Lacks("MedicaidBillingDetail data behind GetRecordCount")
    End Function

    Public Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of MedicaidBillingDetail) Implements IFinanceDataService.GetPreviews
        Throw Lacks("MedicaidBillingDetail data behind GetPreviews")
    End Function

    Public Function SaveStatuses(UpdatedDetails As Object) As Integer Implements IFinanceDataService.SaveStatuses
        Throw Lacks("MedicaidBillingDetail data behind SaveStatuses")
    End Function

    Public Function GetFileDates() As List(Of MedicaidBillingFile) Implements IFinanceDataService.GetFileDates
        Throw Lacks("MedicaidBillingFile data behind GetFileDates")
    End Function

    Public Function GetByID(ID As Integer) As MedicaidBillingFile Implements IFinanceDataService.GetByID
        Return Table(Of MedicaidBillingFile).Find(CInt(ID))
    End Function

    Public Function GetFiltered(Filter As Object) As Object Implements IFinanceDataService.GetFiltered
        Throw Lacks("MedicaidBillingFile data behind GetFiltered")
    End Function

    Public Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory) Implements IFinanceDataService.GetMonthlyTotalWICCategoriesInRange
        Return Table(Of MonthlyTotalWICCategory).Where(Function(t) t.StateAgencyID = StateAgencyID AndAlso t.MonthStartDate >= StartDate AndAlso t.MonthStartDate <= EndDate)
    End Function

End Class
