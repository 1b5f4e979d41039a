Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency record, as the view models read it.
    ''' </summary>
    Public Class LocalAgency
        Inherits ModelBase

        Public Property LocalAgencyName As String
        Public Property DisplayName As String
        Public Property StateAgencyID As Integer
        Public Property ContactPerson As LocalAgencyContactPerson
        Public Property PhysicalAddress As LocalAgencyAddress
        Public Property Clinics As List(Of Clinic)
        Public Property MailingAddress As LocalAgencyAddress
        Public Property AlternateId As String
        Public Property Telephone As LocalAgencyTelephone
        Public Property StateAgency As StateAgency
        Public Property EmailAddress As String
        Public Property IsCorporate As Boolean
        Public Property FinanceBillingCode As String
        Public Property RegionID As Integer
        Public Property OrganizationTypeID As Integer

        ''' <summary>What an appointment count of GetAppointmentsCountByCustomDateRange counts.</summary>
        Public Enum AppointmentPurposes
            Appointment
            CancelNoShow
            Medical
        End Enum

        ''' <summary>Every local agency, as the state agencies hold them.</summary>
        Public Shared Function GetAllLocalAgencies() As List(Of LocalAgency)
            Return DataServicesFactory.GetCommonDataservice().GetStateAgencies().SelectMany(Function(s) If(s.LocalAgencies, New List(Of LocalAgency))).ToList()
        End Function

        Public Shared Function GetLocalAgency(ID As Integer) As LocalAgency
            Return GetAllLocalAgencies().FirstOrDefault(Function(l) l.ID = ID)
        End Function

        Public Shared Function GetLocalAgencyByName(Name As String) As LocalAgency
            Return GetAllLocalAgencies().FirstOrDefault(Function(l) String.Equals(l.LocalAgencyName, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The alternate ID padded on the left with zeros, as the program site on checks and food instruments shows it.</summary>
        Public Function GetAlternateIDByPadLeftZero() As String
            Return If(AlternateId, String.Empty).PadLeft(3, "0"c)
        End Function

        Public Shared Function GetLocalAgenciesByStateAgencyID(StateAgencyID As Integer) As List(Of LocalAgency)
            Return GetAllLocalAgencies().Where(Function(l) l.StateAgencyID = StateAgencyID).ToList()
        End Function

        ''' <summary>The agencies matching every criterion given: name (part, any case), ID, alternate ID; a region or organization type of 0 matches any. FeatureID: the AppFeature the search runs under (every agency here is visible to it).</summary>
        Public Shared Function GetLocalAgenciesByCriteria(LocalAgencyName As String, LocalAgencyID As Integer?, AlternateId As String, RegionID As Integer, OrganizationTypeID As Integer, FeatureID As Integer) As List(Of LocalAgency)
            Return GetAllLocalAgencies().Where(Function(l) (String.IsNullOrEmpty(LocalAgencyName) OrElse If(l.LocalAgencyName, "").IndexOf(LocalAgencyName, StringComparison.OrdinalIgnoreCase) >= 0) AndAlso
                                                   (Not LocalAgencyID.HasValue OrElse l.ID = LocalAgencyID.Value) AndAlso
                                                   (String.IsNullOrEmpty(AlternateId) OrElse String.Equals(l.AlternateId, AlternateId, StringComparison.OrdinalIgnoreCase)) AndAlso
                                                   (RegionID = 0 OrElse l.RegionID = RegionID) AndAlso
                                                   (OrganizationTypeID = 0 OrElse l.OrganizationTypeID = OrganizationTypeID)).ToList()
        End Function

        ''' <summary>
        ''' The local agency's caseload-to-staff figures for the reporting fiscal year: Item1 the
        ''' caseload allocated to its clinics, Item2 the state agency's ratio and Item3 the local
        ''' agency's (caseload per full-time equivalent of the staff holding roles at their clinics),
        ''' Item4 the local agency's ratio per role name.
        ''' </summary>
        Public Shared Function GetLocalAgenyCaseloadToStaffRatioByReportingPeriod(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Integer?, Decimal?, Decimal?, List(Of Tuple(Of String, Decimal?)))
            Dim year As FiscalYear = Clinic.CaseloadReportingFiscalYear(CurrentMonthToDate, FiscalYear)
            Dim agency As LocalAgency = GetLocalAgency(LocalAgencyID)
            Dim stateAgencyID As Integer = If(agency Is Nothing, 0, agency.StateAgencyID)
            Dim stateClinics As List(Of CaseloadClinic) = If(year Is Nothing, New List(Of CaseloadClinic), CaseloadClinic.GetByStateAgencyIDWithPriorYearData(stateAgencyID, year.ID, Nothing))
            Dim agencyClinicIDs As List(Of Integer) = stateClinics.Where(Function(_C) _C.Clinic IsNot Nothing AndAlso _C.Clinic.LocalAgencyID = LocalAgencyID).Select(Function(_C) _C.ClinicID).ToList()
            Dim agencyCaseload As Decimal = stateClinics.Where(Function(_C) agencyClinicIDs.Contains(_C.ClinicID)).Sum(Function(_C) _C.CaseloadAmount)
            Dim agencyStaff = agencyClinicIDs.SelectMany(Function(_ID) AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(_ID)).ToList()
            Dim stateStaff = stateClinics.Select(Function(_C) _C.ClinicID).Distinct().SelectMany(Function(_ID) AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(_ID)).ToList()
            Dim roleNames As Dictionary(Of Integer, String) = AppRole.GetAllAppRoles().ToDictionary(Function(_R) _R.ID, Function(_R) _R.Name)
            Dim byRole = Clinic.StaffFTEByRole(agencyStaff).
                Select(Function(_R) Tuple.Create(If(roleNames.ContainsKey(_R.Key), roleNames(_R.Key), _R.Key.ToString()), Clinic.CaseloadRatio(agencyCaseload, _R.Value))).ToList()
            Return Tuple.Create(CType(CInt(agencyCaseload), Integer?),
                                Clinic.CaseloadRatio(stateClinics.Sum(Function(_C) _C.CaseloadAmount), Clinic.StaffFTEByRole(stateStaff).Values.Sum()),
                                Clinic.CaseloadRatio(agencyCaseload, Clinic.StaffFTEByRole(agencyStaff).Values.Sum()),
                                byRole)
        End Function

        ''' <summary>
        ''' The appointments of the clinics scheduled from FromDate to ToDate (days included), counted
        ''' by clinic and purpose: (purpose, clinic ID, count).
        ''' </summary>
        Public Shared Function GetAppointmentsCountByCustomDateRange(FromDate As Date, ToDate As Date, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of AppointmentPurposes, Integer, Integer))
            Return DataServicesFactory.GetAppointmentDataService().GetAppointmentsCountByCustomDateRange(FromDate, ToDate, ClinicIDs)
        End Function


        ''' <summary>The NSA cost of each local agency for the month to date, the fiscal year's reporting month or (ShowForAllMonths) all its months: (local agency ID, month key, cost).</summary>
        Public Shared Function GetNSACostForLocalAgencies(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As List(Of Tuple(Of Integer, Integer, Decimal))
            Return DataServicesFactory.GetFinanceDataService().GetNSACostForLocalAgencies(CurrentMonthToDate, If(FiscalYear Is Nothing, 0, FiscalYear.ID), ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function

        ''' <summary>For the same period: the local agency's NSA cost per participant, the state agency's, and the local agency's total NSA cost.</summary>
        Public Shared Function GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Decimal, Decimal, Decimal)
            Return DataServicesFactory.GetFinanceDataService().GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate, If(FiscalYear Is Nothing, 0, FiscalYear.ID), ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function
    End Class

    ''' <summary>An address of a local agency (its physical or mailing address).</summary>
    Public Class LocalAgencyAddress
        Public Property AddressID As Integer
        Public Property Address As Address
    End Class

    ''' <summary>The main telephone of a local agency.</summary>
    Public Class LocalAgencyTelephone
        Public Property PhoneID As Integer
        Public Property Phone As Phone
    End Class
End Namespace
