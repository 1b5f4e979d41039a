Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the appointment data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class AppointmentDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IAppointmentDataService)
        Implements Model.IAppointmentDataService

        Public Sub New()
            MyBase.New("AppointmentService")
        End Sub

        Public Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer) Implements Model.IAppointmentDataService.DeleteAppUserCalendarCriteriaByAppUserID
            Service.DeleteAppUserCalendarCriteriaByAppUserID(AppUserID, ClinicID)
        End Sub

        Public Function GetAppUserCalendarCriteria(AppUser As Model.AppUser, ClinicID As Integer) As Model.AppUserCalendarCriteria Implements Model.IAppointmentDataService.GetAppUserCalendarCriteria
            Return Service.GetAppUserCalendarCriteria(AppUser, ClinicID)
        End Function

        Public Function SaveAppUserCalendarCriteriaInformation(Criteria As Model.AppUserCalendarCriteria) As Integer Implements Model.IAppointmentDataService.SaveAppUserCalendarCriteriaInformation
            Return Service.SaveAppUserCalendarCriteriaInformation(Criteria)
        End Function

        Public Function DeleteAppUserCalendarCriteriaDetails(Criteria As Model.AppUserCalendarCriteria) As Integer Implements Model.IAppointmentDataService.DeleteAppUserCalendarCriteriaDetails
            Return Service.DeleteAppUserCalendarCriteriaDetails(Criteria)
        End Function

        Public Function SaveAppUserCalendarCriteriaDetail(Details As List(Of Model.AppUserCalendarCriteriaDetail)) As Integer Implements Model.IAppointmentDataService.SaveAppUserCalendarCriteriaDetail
            Return Service.SaveAppUserCalendarCriteriaDetail(Details)
        End Function

        Public Function GetAppointmentsByIDs(AppointmentIDs As List(Of Integer)) As List(Of Model.Appointment) Implements Model.IAppointmentDataService.GetAppointmentsByIDs
            Return Service.GetAppointmentsByIDs(AppointmentIDs)
        End Function

        Public Function GetGenericStaffRolesByClinicID(ClinicID As Integer) As List(Of Model.GenericStaffRole) Implements Model.IAppointmentDataService.GetGenericStaffRolesByClinicID
            Return Service.GetGenericStaffRolesByClinicID(ClinicID)
        End Function

        Public Function GetTelehealthAppointmentTypes() As List(Of Model.ctApptType) Implements Model.IAppointmentDataService.GetTelehealthAppointmentTypes
            Return Service.GetTelehealthAppointmentTypes()
        End Function

        Public Function GetVendorTrainingEventHistoryForEvent(StaffEventID As Integer) As List(Of Model.VendorTrainingEventHistory) Implements Model.IAppointmentDataService.GetVendorTrainingEventHistoryForEvent
            Return Service.GetVendorTrainingEventHistoryForEvent(StaffEventID)
        End Function

        Public Function GetWICStaffByID(ID As Integer) As Model.WICStaff Implements Model.IAppointmentDataService.GetWICStaffByID
            Return Service.GetWICStaffByID(ID)
        End Function

        ' --- b8 ---
        Public Function GetStaffEventByID(ID As Integer) As Model.StaffEvent Implements Model.IAppointmentDataService.GetStaffEventByID
            Return Service.GetStaffEventByID(ID)
        End Function

        ' --- end b8 ---
    End Class

End Namespace
