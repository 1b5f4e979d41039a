Namespace Tormevo.Model

    ''' <summary>
    ''' Appointments, staff and the users' calendar criteria.
    ''' </summary>
    <ServiceContract()>
    <ServiceKnownType(GetType(Woman))>
    Public Interface IAppointmentDataService

        ''' <summary>Deletes the calendar criteria (and their details) the user keeps for the clinic.</summary>
        <OperationContract()>
        Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer)

        ''' <summary>The calendar criteria the user keeps for the clinic; Nothing when there are none.</summary>
        <OperationContract()>
        Function GetAppUserCalendarCriteria(AppUser As AppUser, ClinicID As Integer) As AppUserCalendarCriteria

        ''' <summary>Saves the criteria (not their details); returns the stored record's ID.</summary>
        <OperationContract()>
        Function SaveAppUserCalendarCriteriaInformation(Criteria As AppUserCalendarCriteria) As Integer

        ''' <summary>Deletes the criteria's details; returns how many were deleted.</summary>
        <OperationContract()>
        Function DeleteAppUserCalendarCriteriaDetails(Criteria As AppUserCalendarCriteria) As Integer

        ''' <summary>Saves the details; returns how many were saved.</summary>
        <OperationContract()>
        Function SaveAppUserCalendarCriteriaDetail(Details As List(Of AppUserCalendarCriteriaDetail)) As Integer

        <OperationContract()>
        Function GetAppointmentsByIDs(AppointmentIDs As List(Of Integer)) As List(Of Appointment)

        ''' <summary>The generic staff roles of the clinic; ClinicID -1 answers those of every clinic.</summary>
        <OperationContract()>
        Function GetGenericStaffRolesByClinicID(ClinicID As Integer) As List(Of GenericStaffRole)

        <OperationContract()>
        Function GetTelehealthAppointmentTypes() As List(Of ctApptType)

        ''' <summary>The vendors' registrations and attendance of the training event (staff event).</summary>
        <OperationContract()>
        Function GetVendorTrainingEventHistoryForEvent(StaffEventID As Integer) As List(Of VendorTrainingEventHistory)

        <OperationContract()>
        Function GetWICStaffByID(ID As Integer) As WICStaff

        ' --- b8 ---
        <OperationContract()>
        Function GetStaffEventByID(ID As Integer) As StaffEvent

        ' --- end b8 ---
    End Interface

End Namespace
