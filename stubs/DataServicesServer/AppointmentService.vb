''' <summary>
''' Stand-in for the appointment service: appointments, staff, telehealth types, vendor training
''' registrations and users' calendar criteria kept in the store.
''' </summary>
Public Class AppointmentService
    Implements IAppointmentDataService

    Public Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer) Implements IAppointmentDataService.DeleteAppUserCalendarCriteriaByAppUserID
        CalendarCriteria.TryRemove(Tuple.Create(AppUserID, ClinicID), Nothing)
    End Sub

    Public Function GetAppUserCalendarCriteria(AppUser As AppUser, ClinicID As Integer) As AppUserCalendarCriteria Implements IAppointmentDataService.GetAppUserCalendarCriteria
        Dim criteria As AppUserCalendarCriteria = Nothing
        CalendarCriteria.TryGetValue(Tuple.Create(AppUser.ID, ClinicID), criteria)
        Return criteria
    End Function

    Public Function SaveAppUserCalendarCriteriaInformation(Criteria As AppUserCalendarCriteria) As Integer Implements IAppointmentDataService.SaveAppUserCalendarCriteriaInformation
        Throw Lacks("AppUserCalendarCriteria.ID, AppUserID and ClinicID")
    End Function

    Public Function DeleteAppUserCalendarCriteriaDetails(Criteria As AppUserCalendarCriteria) As Integer Implements IAppointmentDataService.DeleteAppUserCalendarCriteriaDetails
        Throw Lacks("AppUserCalendarCriteria.ID")
    End Function

    Public Function SaveAppUserCalendarCriteriaDetail(Details As List(Of AppUserCalendarCriteriaDetail)) As Integer Implements IAppointmentDataService.SaveAppUserCalendarCriteriaDetail
        Details.ForEach(Sub(d) Table(Of AppUserCalendarCriteriaDetail).Save(d))
        Return Details.Count
    End Function

    Public Function GetAppointmentsByIDs(AppointmentIDs As List(Of Integer)) As List(Of Appointment) Implements IAppointmentDataService.GetAppointmentsByIDs
        Return Table(Of Appointment).Where(Function(a) AppointmentIDs.Contains(a.ID))
    End Function

    Public Function GetGenericStaffRolesByClinicID(ClinicID As Integer) As List(Of GenericStaffRole) Implements IAppointmentDataService.GetGenericStaffRolesByClinicID
        Return Table(Of GenericStaffRole).Where(Function(r) ClinicID = -1 OrElse (r.Clinic IsNot Nothing AndAlso r.Clinic.ID = ClinicID))
    End Function

    Public Function GetTelehealthAppointmentTypes() As List(Of ctApptType) Implements IAppointmentDataService.GetTelehealthAppointmentTypes
        Return Table(Of ctApptType).All()
    End Function

    Public Function GetVendorTrainingEventHistoryForEvent(StaffEventID As Integer) As List(Of VendorTrainingEventHistory) Implements IAppointmentDataService.GetVendorTrainingEventHistoryForEvent
        Return Table(Of VendorTrainingEventHistory).Where(Function(h) h.StaffEventID = StaffEventID)
    End Function

    Public Function GetWICStaffByID(ID As Integer) As WICStaff Implements IAppointmentDataService.GetWICStaffByID
        Return Table(Of WICStaff).Find(ID)
    End Function

    ' --- b8 ---
    Public Function GetStaffEventByID(ID As Integer) As StaffEvent Implements IAppointmentDataService.GetStaffEventByID
        Return Table(Of StaffEvent).Find(ID)
    End Function

    ' --- end b8 ---
End Class
