Namespace Tormevo.Model

    ''' <summary>
    ''' Appointments, staff and the users' calendar criteria.
    ''' </summary>
    <ServiceContract()>
    Public Interface IAppointmentDataService

        ''' <summary>Deletes the calendar criteria (and their details) the user keeps for the clinic.</summary>
        <OperationContract()>
        Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer)

    End Interface

End Namespace
