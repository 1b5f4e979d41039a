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
    ' b6: food-benefit and M-O operations
    Public Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of MasterCalendarDay) Implements IAppointmentDataService.GetTemplateApplieds
        Throw Lacks("MasterCalendarDay data behind GetTemplateApplieds")
    End Function

    Public Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As Object) As Boolean Implements IAppointmentDataService.CheckIfWeCanApplyTemplateOnSelectedDates
        Throw Lacks("MasterCalendarDay data behind CheckIfWeCanApplyTemplateOnSelectedDates")
    End Function

    Public Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour))) Implements IAppointmentDataService.GetMasterCalendarDayClinicHoursForSelectedDates
        Throw Lacks("MasterCalendarDayClinicHour data behind GetMasterCalendarDayClinicHoursForSelectedDates")
    End Function

    Public Function GetNutritionEducationTopicByID(ID As Integer) As NutritionEducationTopic Implements IAppointmentDataService.GetNutritionEducationTopicByID
        Return Table(Of NutritionEducationTopic).Find(CInt(ID))
    End Function

    Public Function GetNutritionEducationTopics() As IList(Of NutritionEducationTopic) Implements IAppointmentDataService.GetNutritionEducationTopics
        Throw Lacks("NutritionEducationTopic data behind GetNutritionEducationTopics")
    End Function

    Public Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As Object) As Boolean Implements IAppointmentDataService.SaveOrUpdateNutritionEducationClassAttendee
        Throw Lacks("NutritionEducationClass data behind SaveOrUpdateNutritionEducationClassAttendee")
    End Function

    Public Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As NutritionEducationClass Implements IAppointmentDataService.UpdateNutritionEducationClass
        Throw Lacks("NutritionEducationClass data behind UpdateNutritionEducationClass")
    End Function

    Public Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean Implements IAppointmentDataService.IsNutritionEducationClassScheduledForFamily
        Throw Lacks("NutritionEducationClass data behind IsNutritionEducationClassScheduledForFamily")
    End Function

    Public Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset))) Implements IAppointmentDataService.GetMasterCalendarDayAssetsForSelectedDates
        Throw Lacks("MasterCalendarDayAsset data behind GetMasterCalendarDayAssetsForSelectedDates")
    End Function

    Public Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot))) Implements IAppointmentDataService.GetMasterCalendarSlotsForSelectedDates
        Throw Lacks("MasterCalendarSlot data behind GetMasterCalendarSlotsForSelectedDates")
    End Function

    Public Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As NutritionEducationContact Implements IAppointmentDataService.GetNutritionEducationContact
        Throw Lacks("NutritionEducationContact store (it is no ModelBase)")
    End Function

    Public Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As Object, ContactDate As Date, R As String) As Object Implements IAppointmentDataService.GetNutritionEducationContactByIndividualAndDate
        Throw Lacks("NutritionEducationContact data behind GetNutritionEducationContactByIndividualAndDate")
    End Function

    Public Function GetAllNTEAlgorithms() As List(Of NTEAlgorithm) Implements IAppointmentDataService.GetAllNTEAlgorithms
        Return Table(Of NTEAlgorithm).All()
    End Function

    Public Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As Object, ContactDetailID As Integer) As Integer Implements IAppointmentDataService.SaveOrUpdateNutritionEducationContactDetail
        Throw Lacks("NutritionEducationContactDetail data behind SaveOrUpdateNutritionEducationContactDetail")
    End Function

    Public Function GetNutritionEducationProviders() As List(Of NutritionalEducationProvider) Implements IAppointmentDataService.GetNutritionEducationProviders
        Throw Lacks("NutritionalEducationProvider data behind GetNutritionEducationProviders")
    End Function

End Class
