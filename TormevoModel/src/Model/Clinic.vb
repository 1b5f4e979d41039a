Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic record, as the view models read it.
    ''' </summary>
    Public Class Clinic
        Inherits ModelBase

        ''' <summary>
        ''' The clinic the session works in; Nothing when working at agency level.
        ''' </summary>
        Public Shared Property Current As Clinic

        Public Property AlternateId As Integer
        Public Property AltitudeBloodWorkAdjustmentID As Integer?
        Public Property AppointmentTypes As List(Of AppointmentType)
        Public Property CheckedOutDate As Date?
        Public Property Checkoutable As Boolean
        Public Property ClinicName As String
        Public Property Configuration As ClinicConfiguration
        Public Property CurrentMailingAddress As Address
        Public Property CurrentPhysicalAddress As Address
        Public Property DefaultHoursOfOperation As List(Of ClinicDefaultHoursOfOperation)
        Public Property DisplayName As String
        Public Property EmailAddress As String
        Public Property FoodBenefitIssuanceAppointmentType As AppointmentType
        Public Property FTEAssingedWICStaff As List(Of WICStaff)
        Public Property IsCheckedOut As Boolean
        Public Property IsEBTEnabled As Boolean?
        Public Property IsInactive As Boolean
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer
        Public Property ReferralRadiusInMiles As String
        Public Property StartDate As Date?
        Public Property Telephone As Object
        Public Property WeekStartsOn As DayOfWeek
        Public Property WICStaffs As List(Of WICStaff)
        Public Property WorkingDays As List(Of DayOfWeek)

        ''' <summary>The clinic of that ID, from the common data service; Nothing when there is none.</summary>
        Public Shared Function GetClinic(ClinicID As Integer) As Clinic
            Return DataServicesFactory.GetCommonDataservice().GetClinic(ClinicID)
        End Function

        ''' <summary>Adds the clinic, or updates it when it has an ID; returns its ID.</summary>
        Public Function Save() As Integer
            ID = DataServicesFactory.GetCommonDataservice().SaveClinic(Me)
            Return ID
        End Function

        Public Shared Function GetClinicByID(ClinicID As Integer) As Clinic
            Return GetClinic(ClinicID)
        End Function

        ''' <summary>The clinic with its addresses, staff and appointment types.</summary>
        Public Shared Function GetClinicDetailsByID(ClinicID As Integer) As Clinic
            Return GetClinic(ClinicID)
        End Function

        Public Shared Function GetAllClinics(IncludeInactive As Boolean) As List(Of Clinic)
            Return DataServicesFactory.GetCommonDataservice().GetClinics().Where(Function(c) IncludeInactive OrElse Not c.IsInactive).ToList()
        End Function

        ''' <summary>Every clinic, active or not, read once per session.</summary>
        Public Shared Function GetClinicsFromCache() As List(Of Clinic)
            If s_Clinics Is Nothing Then s_Clinics = DataServicesFactory.GetCommonDataservice().GetClinics()
            Return s_Clinics
        End Function
        Private Shared s_Clinics As List(Of Clinic)

        Public Shared Function GetClinicsByLocalAgencyIDs(LocalAgencyIDs As IEnumerable(Of Integer)) As List(Of Clinic)
            Return DataServicesFactory.GetCommonDataservice().GetClinics().Where(Function(c) LocalAgencyIDs.Contains(c.LocalAgencyID)).ToList()
        End Function

        ''' <summary>
        ''' The clinics that match every criterion given (Nothing matches all). SecurableItem names the
        ''' screen asking; the screens check the user's access to it themselves.
        ''' </summary>
        Public Shared Function GetLocalAgencySearchClinicsByCriteria(ClinicName As String, ClinicID As Integer?, AlternateId As String, SecurableItem As Integer) As List(Of Clinic)
            Return DataServicesFactory.GetCommonDataservice().GetClinics().Where(Function(c) _
                (String.IsNullOrEmpty(ClinicName) OrElse (c.ClinicName IsNot Nothing AndAlso c.ClinicName.IndexOf(ClinicName, StringComparison.OrdinalIgnoreCase) >= 0)) AndAlso
                (Not ClinicID.HasValue OrElse c.ID = ClinicID.Value) AndAlso
                (String.IsNullOrEmpty(AlternateId) OrElse c.AlternateId.ToString() = AlternateId)).ToList()
        End Function

        Public Shared Function GetClinicBasicInfoByCriteria(ClinicName As String, ClinicID As Integer?, AlternateId As String, LocalAgencyID As Integer, SecurableItem As Integer) As List(Of ClinicSearch_Result)
            Return GetLocalAgencySearchClinicsByCriteria(ClinicName, ClinicID, AlternateId, SecurableItem) _
                .Where(Function(c) LocalAgencyID = 0 OrElse c.LocalAgencyID = LocalAgencyID) _
                .Select(Function(c) New ClinicSearch_Result With {
                    .ID = c.ID, .Number = c.ID, .AlternateId = c.AlternateId, .ClinicName = c.ClinicName,
                    .StreetAddress1 = c.CurrentPhysicalAddress?.StreetAddress1, .StreetAddress2 = c.CurrentPhysicalAddress?.StreetAddress2,
                    .City = c.CurrentPhysicalAddress?.City, .State = c.CurrentPhysicalAddress?.State?.Abbreviation, .ZipCode = c.CurrentPhysicalAddress?.ZipCode}).ToList()
        End Function

        Public Shared Function GetAllStateAgencies() As List(Of StateAgency)
            Return DataServicesFactory.GetCommonDataservice().GetStateAgencies()
        End Function

        Public Shared Function GetAllLocalAgencies() As List(Of LocalAgency)
            Return DataServicesFactory.GetCommonDataservice().GetLocalAgencies()
        End Function

        Public Shared Function GetAgenciesForState(StateAgencyID As Integer) As List(Of LocalAgency)
            Return GetAllLocalAgencies().Where(Function(a) a.StateAgencyID = StateAgencyID).ToList()
        End Function

        ''' <summary>The active users with a role in the clinic the session works in.</summary>
        Public Shared ReadOnly Property ActiveUsersInCurrentClinic As IList(Of AppUser)
            Get
                If Current Is Nothing Then Return New List(Of AppUser)
                Return DataServicesFactory.GetCommonDataservice().GetActiveAppUsersByClinicID(Current.ID)
            End Get
        End Property

        ''' <summary>
        ''' The clinic's alternate ID without the leading local agency alternate ID it is numbered
        ''' under (clinic 1203 of agency 12 gives "03").
        ''' </summary>
        Public Function GetClinicAlternateIDByTruncatingLocalAgencyAlternateID() As String
            Dim clinicID As String = AlternateId.ToString()
            Dim agencyID As String = If(LocalAgency IsNot Nothing, LocalAgency.AlternateId, Nothing)
            If Not String.IsNullOrEmpty(agencyID) AndAlso clinicID.Length > agencyID.Length AndAlso clinicID.StartsWith(agencyID) Then
                Return clinicID.Substring(agencyID.Length)
            End If
            Return clinicID
        End Function

        ''' <summary>Makes the user one of this clinic's WIC staff, or updates the staff record.</summary>
        Public Sub AddOrUpdateWICStaff(User As AppUser)
            Dim staff As WICStaff = If(WICStaffs?.FirstOrDefault(Function(s) s.Person IsNot Nothing AndAlso User.Person IsNot Nothing AndAlso s.Person.ID = User.Person.ID), New WICStaff())
            staff.Person = User.Person
            staff.Clinic = Me
            staff.IsActive = User.IsActive
            If User.Person IsNot Nothing Then
                staff.FirstName = User.Person.FirstName
                staff.LastName = User.Person.LastName
            End If
            staff = DataServicesFactory.GetCommonDataservice().SaveWICStaff(staff)
            If WICStaffs Is Nothing Then WICStaffs = New List(Of WICStaff)
            WICStaffs.RemoveAll(Function(s) s.ID = staff.ID)
            WICStaffs.Add(staff)
        End Sub

        ''' <summary>Removes the user from this clinic's WIC staff.</summary>
        Public Sub DeleteWICStaff(User As AppUser)
            If WICStaffs Is Nothing OrElse User.Person Is Nothing Then Return
            For Each staff In WICStaffs.Where(Function(s) s.Person IsNot Nothing AndAlso s.Person.ID = User.Person.ID).ToList()
                DataServicesFactory.GetCommonDataservice().DeleteWICStaff(staff.ID)
                WICStaffs.Remove(staff)
            Next
        End Sub

        ''' <summary>Sends the message through the server's mail relay; False when it could not be sent.</summary>
        Public Shared Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean
            Return DataServicesFactory.GetCommonDataservice().SendMail(Message)
        End Function

        ''' <summary>E-mails a participant communication with its attachments.</summary>
        Public Shared Function SendEmailCommunication(Body As String, ToAddress As String, FromAddress As String, Subject As String, Attachments As List(Of AttachmentsList)) As Boolean
            Using mail As New Net.Mail.MailMessage(FromAddress, ToAddress, Subject, Body)
                mail.IsBodyHtml = True
                For Each item In If(Attachments, New List(Of AttachmentsList))
                    mail.Attachments.Add(New Net.Mail.Attachment(New IO.MemoryStream(item.Content), item.Name))
                Next
                Return SendMail(New Tormevo.Framework.Network.SerializeableMailMessage(mail))
            End Using
        End Function

        ''' <summary>Texts a participant through the e-mail gateway of the phone's carrier (number@gateway).</summary>
        Public Shared Function SendTextCommunication(Body As String, PhoneNumber As String, FromAddress As String, Subject As String, SMSGateway As String) As Boolean
            Using mail As New Net.Mail.MailMessage(FromAddress, PhoneNumber & "@" & SMSGateway, Subject, Body)
                Return SendMail(New Tormevo.Framework.Network.SerializeableMailMessage(mail))
            End Using
        End Function

        ''' <summary>Hands the families on to the state agency's automated dialer to be phoned.</summary>
        Public Shared Sub AutodialProcess(StateAgencyID As Integer, FamilyIDs As List(Of Integer))
            DataServicesFactory.GetCommonDataservice().AutodialFamilies(StateAgencyID, FamilyIDs)
        End Sub

        ''' <summary>The lowest ID among the local agency's clinics; 0 when it has none.</summary>
        Public Shared Function GetFirstClinicIDByLocalAgencyFromCache(LocalAgencyID As Integer) As Integer
            Return GetClinicsFromCache().Where(Function(c) c.LocalAgencyID = LocalAgencyID).Select(Function(c) c.ID).DefaultIfEmpty(0).Min()
        End Function


        ''' <summary>
        ''' The fiscal year a caseload-to-staff report covers: the one chosen, else (month to date or
        ''' none chosen) the current federal fiscal year.
        ''' </summary>
        Friend Shared Function CaseloadReportingFiscalYear(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear) As FiscalYear
            If FiscalYear IsNot Nothing AndAlso Not CurrentMonthToDate Then Return FiscalYear
            Return Tormevo.Model.FiscalYear.GetCurrent(YearTypeEnum.FFY)
        End Function

        ''' <summary>The clinic's caseload allocation in the fiscal year (0 when it has none).</summary>
        Friend Shared Function ClinicCaseload(Clinic As Clinic, FiscalYear As FiscalYear) As Decimal
            If Clinic Is Nothing OrElse FiscalYear Is Nothing Then Return 0D
            Return CaseloadClinic.GetByLocalAgencyIDWithPriorYearData(Clinic.LocalAgencyID, FiscalYear.ID, Nothing).
                Where(Function(_C) _C.ClinicID = Clinic.ID).Sum(Function(_C) _C.CaseloadAmount)
        End Function

        ''' <summary>The full-time equivalents of the staff assignments, by role (an FTE that is not a number counts 0).</summary>
        Friend Shared Function StaffFTEByRole(Assignments As IEnumerable(Of AppUserAppRoleClinic)) As Dictionary(Of Integer, Decimal)
            Return Assignments.GroupBy(Function(_A) _A.AppRoleID).ToDictionary(Function(_G) _G.Key, Function(_G) _G.Sum(Function(_A) ParseFTE(_A.FTE)))
        End Function

        Private Shared Function ParseFTE(FTE As String) As Decimal
            Dim value As Decimal
            Return If(Decimal.TryParse(FTE, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, value), value, 0D)
        End Function

        ''' <summary>Caseload per staff FTE; Nothing when there is no staff time.</summary>
        Friend Shared Function CaseloadRatio(Caseload As Decimal, FTE As Decimal) As Decimal?
            If FTE <= 0D Then Return Nothing
            Return Math.Round(Caseload / FTE, 2)
        End Function

        ''' <summary>
        ''' Each clinic's caseload allocation in the reporting fiscal year per full-time equivalent of
        ''' all the staff holding roles at it (Nothing without staff time). Allocations are yearly, so
        ''' the reporting month and all-months choice select the same figure.
        ''' </summary>
        Public Shared Function GetCaseloadToTotalStaffRatioByReportingPeriodClinics(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of Integer, Decimal?))
            Dim year As FiscalYear = CaseloadReportingFiscalYear(CurrentMonthToDate, FiscalYear)
            Return ClinicIDs.Select(Function(_ID)
                                        Dim fte = StaffFTEByRole(AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(_ID)).Values.Sum()
                                        Return Tuple.Create(_ID, CaseloadRatio(ClinicCaseload(GetClinic(_ID), year), fte))
                                    End Function).ToList()
        End Function

        ''' <summary>
        ''' Each clinic's caseload allocation in the reporting fiscal year per full-time equivalent of
        ''' the staff in each role at it, by role ID.
        ''' </summary>
        Public Shared Function GetCaseloadToStaffRatioByReportingPeriodRoleClinics(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, ReportingMonth As Integer, ShowForAllMonths As Boolean, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of Integer, List(Of Tuple(Of Integer, Decimal?))))
            Dim year As FiscalYear = CaseloadReportingFiscalYear(CurrentMonthToDate, FiscalYear)
            Return ClinicIDs.Select(Function(_ID)
                                        Dim caseload As Decimal = ClinicCaseload(GetClinic(_ID), year)
                                        Dim byRole = StaffFTEByRole(AppUserAppRoleClinic.GetAppUserAppRoleClinicsByClinic(_ID))
                                        Return Tuple.Create(_ID, byRole.Select(Function(_R) Tuple.Create(_R.Key, CaseloadRatio(caseload, _R.Value))).ToList())
                                    End Function).ToList()
        End Function

        ''' <summary>
        ''' The food cost of each clinic of the clinic's local agency in the reporting period: the
        ''' current month to date, else the fiscal year (all of it, or one calendar month of it, 1 to
        ''' 12; 13 or 0 is the whole year). No fiscal year (and not month to date) gives no rows.
        ''' </summary>
        Public Shared Function GetLocalAgencyAllClinicsFoodCostByReportingPeriod(CurrentMonthToDate As Boolean, FiscalYear As FiscalYear, Month As Integer, ShowForAllMonths As Boolean, ClinicID As Integer) As List(Of FoodCostReport)
            Dim startDate, endDate As Date
            If CurrentMonthToDate Then
                endDate = TormevoDate.Today
                startDate = New Date(endDate.Year, endDate.Month, 1)
            ElseIf FiscalYear Is Nothing Then
                Return New List(Of FoodCostReport)
            ElseIf ShowForAllMonths OrElse Month < 1 OrElse Month > 12 Then
                startDate = FiscalYear.StartDate
                endDate = FiscalYear.EndDate
            Else
                Dim monthStart = New Date(FiscalYear.StartDate.Year, FiscalYear.StartDate.Month, 1)
                While monthStart.Month <> Month AndAlso monthStart <= FiscalYear.EndDate
                    monthStart = monthStart.AddMonths(1)
                End While
                startDate = monthStart
                endDate = monthStart.AddMonths(1).AddDays(-1)
            End If
            Dim agencyClinic = GetClinic(ClinicID)
            If agencyClinic Is Nothing Then Return New List(Of FoodCostReport)
            Return DataServicesFactory.GetFoodDataService().GetLocalAgencyClinicsFoodCost(agencyClinic.LocalAgencyID, startDate, endDate)
        End Function
    End Class

End Namespace
