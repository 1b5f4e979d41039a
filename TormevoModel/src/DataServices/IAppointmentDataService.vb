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
        ' b6: food-benefit and M-O operations
        <OperationContract()>
        Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of MasterCalendarDay)

        <OperationContract()>
        Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As Object) As Boolean

        <OperationContract()>
        Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour)))

        <OperationContract()>
        Function GetNutritionEducationTopicByID(ID As Integer) As NutritionEducationTopic

        <OperationContract()>
        Function GetNutritionEducationTopics() As IList(Of NutritionEducationTopic)

        <OperationContract()>
        Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As Object) As Boolean

        <OperationContract()>
        Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As NutritionEducationClass

        <OperationContract()>
        Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean

        <OperationContract()>
        Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset)))

        <OperationContract()>
        Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot)))

        <OperationContract()>
        Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As NutritionEducationContact

        <OperationContract()>
        Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As Object, ContactDate As Date, R As String) As Object

        <OperationContract()>
        Function GetAllNTEAlgorithms() As List(Of NTEAlgorithm)

        <OperationContract()>
        Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As Object, ContactDetailID As Integer) As Integer

        <OperationContract()>
        Function GetNutritionEducationProviders() As List(Of NutritionalEducationProvider)

    End Interface

End Namespace
