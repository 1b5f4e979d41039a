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
        ' b6: food-benefit and M-O operations
        Public Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of Model.MasterCalendarDay) Implements Model.IAppointmentDataService.GetTemplateApplieds
            Return Service.GetTemplateApplieds(CurrentClinicID)
        End Function

        Public Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As Object) As Boolean Implements Model.IAppointmentDataService.CheckIfWeCanApplyTemplateOnSelectedDates
            Return Service.CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID, TemplateType)
        End Function

        Public Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayClinicHour))) Implements Model.IAppointmentDataService.GetMasterCalendarDayClinicHoursForSelectedDates
            Return Service.GetMasterCalendarDayClinicHoursForSelectedDates(ID, SelectedDates)
        End Function

        Public Function GetNutritionEducationTopicByID(ID As Integer) As Model.NutritionEducationTopic Implements Model.IAppointmentDataService.GetNutritionEducationTopicByID
            Return Service.GetNutritionEducationTopicByID(ID)
        End Function

        Public Function GetNutritionEducationTopics() As IList(Of Model.NutritionEducationTopic) Implements Model.IAppointmentDataService.GetNutritionEducationTopics
            Return Service.GetNutritionEducationTopics()
        End Function

        Public Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As Object) As Boolean Implements Model.IAppointmentDataService.SaveOrUpdateNutritionEducationClassAttendee
            Return Service.SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList)
        End Function

        Public Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As Model.NutritionEducationClass Implements Model.IAppointmentDataService.UpdateNutritionEducationClass
            Return Service.UpdateNutritionEducationClass(ID, ClassMode)
        End Function

        Public Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean Implements Model.IAppointmentDataService.IsNutritionEducationClassScheduledForFamily
            Return Service.IsNutritionEducationClassScheduledForFamily(ID)
        End Function

        Public Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayAsset))) Implements Model.IAppointmentDataService.GetMasterCalendarDayAssetsForSelectedDates
            Return Service.GetMasterCalendarDayAssetsForSelectedDates(ID, SelectedDates)
        End Function

        Public Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As Date) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarSlot))) Implements Model.IAppointmentDataService.GetMasterCalendarSlotsForSelectedDates
            Return Service.GetMasterCalendarSlotsForSelectedDates(ID, SelectedDates)
        End Function

        Public Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As Model.NutritionEducationContact Implements Model.IAppointmentDataService.GetNutritionEducationContact
            Return Service.GetNutritionEducationContact(NutritionEducationContactID)
        End Function

        Public Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As Object, ContactDate As Date, R As String) As Object Implements Model.IAppointmentDataService.GetNutritionEducationContactByIndividualAndDate
            Return Service.GetNutritionEducationContactByIndividualAndDate(IndividualListIds, ContactDate, R)
        End Function

        Public Function GetAllNTEAlgorithms() As List(Of Model.NTEAlgorithm) Implements Model.IAppointmentDataService.GetAllNTEAlgorithms
            Return Service.GetAllNTEAlgorithms()
        End Function

        Public Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As Object, ContactDetailID As Integer) As Integer Implements Model.IAppointmentDataService.SaveOrUpdateNutritionEducationContactDetail
            Return Service.SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail, ContactDetailID)
        End Function

        Public Function GetNutritionEducationProviders() As List(Of Model.NutritionalEducationProvider) Implements Model.IAppointmentDataService.GetNutritionEducationProviders
            Return Service.GetNutritionEducationProviders()
        End Function

    End Class

End Namespace
