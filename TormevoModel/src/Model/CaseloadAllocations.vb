Namespace Tormevo.Model

    ' How many participants each state agency, local agency and clinic is allotted in a fiscal year,
    ' read and saved through the finance data service.

    Partial Public Class CaseloadStateAgency

        ''' <summary>The state agency's caseload for the year (its latest version); 0 when none was set.</summary>
        Public Shared Function GetCaseloadAssignmentValue(StateAgencyID As Integer, FiscalYearID As Integer) As Integer
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadStateAgencies(FiscalYearID).Where(Function(c) c.StateAgencyID = StateAgencyID).
                OrderByDescending(Function(c) c.Version).Select(Function(c) c.CaseloadAmount).FirstOrDefault())
        End Function

        Public Shared Function Save(Caseload As CaseloadStateAgency) As Integer
            Caseload.ID = DataServicesFactory.GetFinanceDataService().SaveCaseloadStateAgency(Caseload)
            Return Caseload.ID
        End Function

    End Class

    Partial Public Class CaseloadLocalAgency

        Public Shared Function GetCaseloadAssignment(LocalAgencyID As Integer, FiscalYearID As Integer) As Integer
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadLocalAgencies(FiscalYearID).Where(Function(c) c.LocalAgencyID = LocalAgencyID).Select(Function(c) c.CaseloadAmount).FirstOrDefault())
        End Function

        ''' <summary>
        ''' One allocation per local agency of the state agency (a new one where none was saved), with the prior
        ''' year's caseload; a trial's amounts replace the saved ones when a trial name is given.
        ''' </summary>
        Public Shared Function GetByStateAgencyIDWithPriorYearData(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadLocalAgency)
            Dim svc As IFinanceDataService = DataServicesFactory.GetFinanceDataService()
            Dim year As FiscalYear = FiscalYear.GetByID(FiscalYearID)
            Dim prior As FiscalYear = If(year Is Nothing, Nothing, FiscalYear.GetPriorFiscalYear(year.EndDate.Year, CType(year.YearTypeID, YearTypeEnum)))
            Dim current = svc.GetCaseloadLocalAgencies(FiscalYearID)
            Dim priors = If(prior Is Nothing, New List(Of CaseloadLocalAgency), svc.GetCaseloadLocalAgencies(prior.ID))
            Dim trial = If(String.IsNullOrEmpty(TrialAllocationName), New List(Of CaseloadTrialLocalAgency), svc.GetCaseloadTrialLocalAgency(FiscalYearID, TrialAllocationName))
            Dim result As New List(Of CaseloadLocalAgency)
            For Each agency In LocalAgency.GetLocalAgenciesByStateAgencyID(StateAgencyID)
                Dim caseload = If(current.FirstOrDefault(Function(c) c.LocalAgencyID = agency.ID), New CaseloadLocalAgency With {.LocalAgencyID = agency.ID, .FiscalYearID = FiscalYearID})
                caseload.LocalAgency = agency
                caseload.FiscalYear = year
                Dim trialCaseload = trial.FirstOrDefault(Function(t) t.LocalAgencyID = agency.ID)
                If trialCaseload IsNot Nothing Then caseload.CaseloadAmount = trialCaseload.CaseloadAmount
                caseload.PriorYearCaseload = priors.Where(Function(p) p.LocalAgencyID = agency.ID).Select(Function(p) p.CaseloadAmount.ToString()).FirstOrDefault()
                result.Add(caseload)
            Next
            Return result
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadLocalAgency))
            Dim ids = DataServicesFactory.GetFinanceDataService().SaveCaseloadLocalAgencies(Caseloads)
            For i As Integer = 0 To Caseloads.Count - 1
                Caseloads(i).ID = ids(i)
            Next
        End Sub

    End Class

    Partial Public Class CaseloadTrialLocalAgency

        Public Shared Function GetCaseloadAssignment(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Integer
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadTrialLocalAgency(FiscalYearID, TrialAllocationName).Where(Function(c) c.LocalAgencyID = LocalAgencyID).Select(Function(c) c.CaseloadAmount).FirstOrDefault())
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadTrialLocalAgency))
            Dim ids = DataServicesFactory.GetFinanceDataService().SaveCaseloadTrialLocalAgencies(Caseloads)
            For i As Integer = 0 To Caseloads.Count - 1
                Caseloads(i).ID = ids(i)
            Next
        End Sub

    End Class

    Partial Public Class CaseloadClinic

        ''' <summary>The clinics' allocations of the state agency's local agencies (see CaseloadLocalAgency).</summary>
        Public Shared Function GetByStateAgencyIDWithPriorYearData(StateAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)
            Return WithPriorYearData(LocalAgency.GetLocalAgenciesByStateAgencyID(StateAgencyID).SelectMany(Function(l) If(l.Clinics, New List(Of Clinic))), FiscalYearID, TrialAllocationName)
        End Function

        Public Shared Function GetByLocalAgencyIDWithPriorYearData(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)
            Dim agency As LocalAgency = LocalAgency.GetLocalAgency(LocalAgencyID)
            Return WithPriorYearData(If(agency?.Clinics, New List(Of Clinic)), FiscalYearID, TrialAllocationName)
        End Function

        Private Shared Function WithPriorYearData(Clinics As IEnumerable(Of Clinic), FiscalYearID As Integer, TrialAllocationName As String) As List(Of CaseloadClinic)
            Dim svc As IFinanceDataService = DataServicesFactory.GetFinanceDataService()
            Dim year As FiscalYear = FiscalYear.GetByID(FiscalYearID)
            Dim prior As FiscalYear = If(year Is Nothing, Nothing, FiscalYear.GetPriorFiscalYear(year.EndDate.Year, CType(year.YearTypeID, YearTypeEnum)))
            Dim current = svc.GetCaseloadClinics(FiscalYearID)
            Dim priors = If(prior Is Nothing, New List(Of CaseloadClinic), svc.GetCaseloadClinics(prior.ID))
            Dim trial = If(String.IsNullOrEmpty(TrialAllocationName), New List(Of CaseloadTrialClinic), svc.GetCaseloadTrialClinic(FiscalYearID, TrialAllocationName))
            Dim result As New List(Of CaseloadClinic)
            For Each site In Clinics
                Dim caseload = If(current.FirstOrDefault(Function(c) c.ClinicID = site.ID), New CaseloadClinic With {.ClinicID = site.ID, .FiscalYearID = FiscalYearID})
                caseload.Clinic = site
                caseload.FiscalYear = year
                Dim trialCaseload = trial.FirstOrDefault(Function(t) t.ClinicID = site.ID)
                If trialCaseload IsNot Nothing Then caseload.CaseloadAmount = trialCaseload.CaseloadAmount
                caseload.PriorYearCaseload = priors.Where(Function(p) p.ClinicID = site.ID).Select(Function(p) p.CaseloadAmount.ToString()).FirstOrDefault()
                result.Add(caseload)
            Next
            Return result
        End Function

        ''' <summary>What the clinics of the same state agency outside that local agency were allotted.</summary>
        Public Shared Function GetCaseloadAllocationExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer) As Integer
            Dim excludedIDs = OtherClinicIDs(LocalAgencyID)
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadClinics(FiscalYearID).Where(Function(c) excludedIDs.Contains(c.ClinicID)).Sum(Function(c) c.CaseloadAmount))
        End Function

        Friend Shared Function OtherClinicIDs(LocalAgencyID As Integer) As List(Of Integer)
            Dim agency As LocalAgency = LocalAgency.GetLocalAgency(LocalAgencyID)
            If agency Is Nothing Then Return New List(Of Integer)
            Return LocalAgency.GetLocalAgenciesByStateAgencyID(agency.StateAgencyID).Where(Function(l) l.ID <> LocalAgencyID).
                SelectMany(Function(l) If(l.Clinics, New List(Of Clinic))).Select(Function(c) c.ID).ToList()
        End Function

        Public Shared Sub SaveList(Caseloads As List(Of CaseloadClinic))
            Dim ids = DataServicesFactory.GetFinanceDataService().SaveCaseloadClinics(Caseloads)
            For i As Integer = 0 To Caseloads.Count - 1
                Caseloads(i).ID = ids(i)
            Next
        End Sub

        ''' <summary>Saves the clinics' allocations, then sets each of their local agencies' caseload to the sum of its clinics'.</summary>
        Public Shared Sub SaveListAndLocalAgencyCaseload(Caseloads As List(Of CaseloadClinic))
            SaveList(Caseloads)
            For Each yearID In Caseloads.Select(Function(c) c.FiscalYearID).Distinct().ToList()
                Dim clinicCaseloads = DataServicesFactory.GetFinanceDataService().GetCaseloadClinics(yearID)
                Dim agencyCaseloads = DataServicesFactory.GetFinanceDataService().GetCaseloadLocalAgencies(yearID)
                Dim changed As New List(Of CaseloadLocalAgency)
                For Each agency In LocalAgency.GetAllLocalAgencies().Where(Function(l) l.Clinics IsNot Nothing AndAlso l.Clinics.Any(Function(c) Caseloads.Any(Function(s) s.ClinicID = c.ID AndAlso s.FiscalYearID = yearID)))
                    Dim clinicIDs = agency.Clinics.Select(Function(c) c.ID).ToList()
                    Dim caseload = If(agencyCaseloads.FirstOrDefault(Function(a) a.LocalAgencyID = agency.ID), New CaseloadLocalAgency With {.LocalAgencyID = agency.ID, .FiscalYearID = yearID})
                    caseload.CaseloadAmount = clinicCaseloads.Where(Function(c) clinicIDs.Contains(c.ClinicID)).Sum(Function(c) c.CaseloadAmount)
                    changed.Add(caseload)
                Next
                If changed.Count > 0 Then CaseloadLocalAgency.SaveList(changed)
            Next
        End Sub

    End Class

    Partial Public Class CaseloadTrialClinic

        Public Shared Function GetCaseloadAllocationExcludingLocalAgency(LocalAgencyID As Integer, FiscalYearID As Integer, TrialAllocationName As String) As Integer
            Dim excludedIDs = CaseloadClinic.OtherClinicIDs(LocalAgencyID)
            Return CInt(DataServicesFactory.GetFinanceDataService().GetCaseloadTrialClinic(FiscalYearID, TrialAllocationName).Where(Function(c) excludedIDs.Contains(c.ClinicID)).Sum(Function(c) c.CaseloadAmount))
        End Function

    End Class

End Namespace
