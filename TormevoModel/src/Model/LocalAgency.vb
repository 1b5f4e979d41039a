Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency record, as the view models read it.
    ''' </summary>
    Public Class LocalAgency
        Inherits ModelBase

        Public Property LocalAgencyName As String
        Public Property DisplayName As String
        Public Property StateAgencyID As Integer
        Public Property ContactPerson As String
        Public Property PhysicalAddress As Address
        Public Property Clinics As List(Of Clinic)
        Public Property MailingAddress As Address
        Public Property AlternateId As String
        Public Property Telephone As String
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

        ''' <summary>The NSA cost of each local agency for the month to date, the fiscal year's reporting month or (ShowForAllMonths) all its months: (local agency ID, month key, cost).</summary>
        Public Shared Function GetNSACostForLocalAgencies(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As List(Of Tuple(Of Integer, Integer, Decimal))
            Return DataServicesFactory.GetFinanceDataService().GetNSACostForLocalAgencies(CurrentMonthToDate, If(FiscalYear Is Nothing, 0, FiscalYear.ID), ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function

        ''' <summary>For the same period: the local agency's NSA cost per participant, the state agency's, and the local agency's total NSA cost.</summary>
        Public Shared Function GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, LocalAgencyID As Integer) As Tuple(Of Decimal, Decimal, Decimal)
            Return DataServicesFactory.GetFinanceDataService().GetNSACostByLocalAgencyReportingPeriod(CurrentMonthToDate, If(FiscalYear Is Nothing, 0, FiscalYear.ID), ReportingMonth, ShowForAllMonths, LocalAgencyID)
        End Function
    End Class
End Namespace
