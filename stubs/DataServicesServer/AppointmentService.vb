''' <summary>
''' Stand-in for the appointment service: users' calendar criteria kept in the store.
''' </summary>
Public Class AppointmentService
    Implements IAppointmentDataService

    Public Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer) Implements IAppointmentDataService.DeleteAppUserCalendarCriteriaByAppUserID
        CalendarCriteria.TryRemove(Tuple.Create(AppUserID, ClinicID), Nothing)
    End Sub

End Class
