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

    End Class

End Namespace
