Namespace Tormevo.Model

    ''' <summary>
    ''' Caseload and fund allocations, invoices and the FNS-798 reports.
    ''' </summary>
    <ServiceContract()>
    Public Interface IFinanceDataService

        ''' <summary>True when the agency already has a caseload trial allocation of that name.</summary>
        <OperationContract()>
        Function IsDuplicateCaseloadTrialAllocationName(StateAgencyID As Integer, AllocationName As String, IsStateAgency As Boolean, AgencyID As Integer) As Boolean

        ''' <summary>The content of the FNS-798 report file of the participation month; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFNS798Report(ParticipationMonthID As Integer, FileName As String) As Byte()

        ''' <summary>The local agencies' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialLocalAgency(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialLocalAgency)

        ''' <summary>The clinics' rows of the named caseload trial allocation of the fiscal year.</summary>
        <OperationContract()>
        Function GetCaseloadTrialClinic(FiscalYearID As Integer, AllocationName As String) As List(Of CaseloadTrialClinic)

        <OperationContract()>
        Function GetStateAgencyInvoiceTransactions() As List(Of StateAgencyInvoice)

        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetMonthEndCloseByParticipationMonth(ID As Integer, StateAgencyID As Integer) As Object

        <OperationContract()>
        Function GetFoodBenefitDetails(EnrollmentOrExtensions As Object, Lostorbconvert As Object, PurchaseCategoryList As Object, Month As Object, StateAgencyID As Integer) As List(Of MonthEndClose)

        <OperationContract()>
        Function GetLastClosedMonth(GetStateAgencyID As Integer) As MonthEndClose

        <OperationContract()>
        Function GetAllClosedMonths(GetStateAgencyID As Integer) As List(Of MonthEndClose)

        <OperationContract()>
        Function GetClosedParticipationMonthIDs(StateAgencyID As Integer) As List(Of Integer)

        <OperationContract()>
        Function GetPage(StartRecord As Object, RecordCount As Object, SortFields As Object, Filter As Object) As Object

        <OperationContract()>
        Function GetRecordCount(Filter As Object) As Object

        <OperationContract()>
        Function GetPreviews(PageSize As Object, RecordCount As Object, SortFields As Object, Filter As Object) As List(Of MedicaidBillingDetail)

        <OperationContract()>
        Function SaveStatuses(UpdatedDetails As Object) As Integer

        <OperationContract()>
        Function GetFileDates() As List(Of MedicaidBillingFile)

        <OperationContract()>
        Function GetByID(ID As Integer) As MedicaidBillingFile

        <OperationContract()>
        Function GetFiltered(Filter As Object) As Object

        ''' <summary>The state agency's monthly WIC category totals of the months that start within the range.</summary>
        <OperationContract()>
        Function GetMonthlyTotalWICCategoriesInRange(StateAgencyID As Integer, StartDate As Date, EndDate As Date) As List(Of MonthlyTotalWICCategory)

    End Interface

End Namespace
