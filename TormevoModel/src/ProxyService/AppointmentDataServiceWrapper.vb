Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the appointment data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class AppointmentDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.IAppointmentDataService)
        Implements Model.IAppointmentDataService

        ''' <summary>
        ''' Takes no arguments, so the wrapper can be created with New and handed to any code that
        ''' expects an IAppointmentDataService. Every member below calls through the inherited
        ''' Service, so the base class must finish its setup in this constructor before any call is
        ''' made.
        ''' </summary>
        Public Sub New()
            ' Each instance passes the same fixed name to the base constructor, and no member of
            ' this class reads or changes it afterwards.
            MyBase.New("AppointmentService")
        End Sub

        ''' <summary>
        ''' As a Sub, this gives the caller no count or flag back. A failed delete can only show up
        ''' as an exception from the Service call. Both IDs are forwarded exactly as given.
        ''' </summary>
        Public Sub DeleteAppUserCalendarCriteriaByAppUserID(AppUserID As Integer, ClinicID As Integer) Implements Model.IAppointmentDataService.DeleteAppUserCalendarCriteriaByAppUserID
            Service.DeleteAppUserCalendarCriteriaByAppUserID(AppUserID, ClinicID)
        End Sub

        ''' <summary>
        ''' Sends the whole AppUser object rather than only its ID, together with the clinic. The
        ''' criteria object comes straight from the service, and the wrapper fills in no defaults
        ''' when the service finds none.
        ''' </summary>
        Public Function GetAppUserCalendarCriteria(AppUser As Model.AppUser, ClinicID As Integer) As Model.AppUserCalendarCriteria Implements Model.IAppointmentDataService.GetAppUserCalendarCriteria
            Return Service.GetAppUserCalendarCriteria(AppUser, ClinicID)
        End Function

        ''' <summary>
        ''' The Integer from the service is returned unchanged and is not written back onto
        ''' Criteria. A caller that needs the saved ID must take it from the return value.
        ''' </summary>
        Public Function SaveAppUserCalendarCriteriaInformation(Criteria As Model.AppUserCalendarCriteria) As Integer Implements Model.IAppointmentDataService.SaveAppUserCalendarCriteriaInformation
            Return Service.SaveAppUserCalendarCriteriaInformation(Criteria)
        End Function

        ''' <summary>
        ''' Takes the same criteria object as the save above. The Integer returned is whatever the
        ''' service reports; the wrapper passes it through without reading it.
        ''' </summary>
        Public Function DeleteAppUserCalendarCriteriaDetails(Criteria As Model.AppUserCalendarCriteria) As Integer Implements Model.IAppointmentDataService.DeleteAppUserCalendarCriteriaDetails
            Return Service.DeleteAppUserCalendarCriteriaDetails(Criteria)
        End Function

        ''' <summary>
        ''' The whole detail list goes to the service in one call, so there is one round trip per
        ''' list rather than one per detail. An empty list, or Nothing, is sent just as given.
        ''' </summary>
        Public Function SaveAppUserCalendarCriteriaDetail(Details As List(Of Model.AppUserCalendarCriteriaDetail)) As Integer Implements Model.IAppointmentDataService.SaveAppUserCalendarCriteriaDetail
            Return Service.SaveAppUserCalendarCriteriaDetail(Details)
        End Function

        ''' <summary>
        ''' Looks up a batch of IDs in a single call. The wrapper does not match the returned
        ''' appointments back to AppointmentIDs, so their order and completeness depend on the
        ''' service alone.
        ''' </summary>
        Public Function GetAppointmentsByIDs(AppointmentIDs As List(Of Integer)) As List(Of Model.Appointment) Implements Model.IAppointmentDataService.GetAppointmentsByIDs
            Return Service.GetAppointmentsByIDs(AppointmentIDs)
        End Function

        ''' <summary>
        ''' Returns the roles the service lists for the clinic, without sorting or filtering them.
        ''' </summary>
        Public Function GetGenericStaffRolesByClinicID(ClinicID As Integer) As List(Of Model.GenericStaffRole) Implements Model.IAppointmentDataService.GetGenericStaffRolesByClinicID
            Return Service.GetGenericStaffRolesByClinicID(ClinicID)
        End Function

        ''' <summary>
        ''' Returns ctApptType rows, the telehealth appointment type code table whose IDs
        ''' appointment types keep as ctApptTypeID.
        ''' </summary>
        Public Function GetTelehealthAppointmentTypes() As List(Of Model.ctApptType) Implements Model.IAppointmentDataService.GetTelehealthAppointmentTypes
            Return Service.GetTelehealthAppointmentTypes()
        End Function

        ''' <summary>
        ''' StaffEventID is the only key sent. The history list comes back unchanged.
        ''' </summary>
        Public Function GetVendorTrainingEventHistoryForEvent(StaffEventID As Integer) As List(Of Model.VendorTrainingEventHistory) Implements Model.IAppointmentDataService.GetVendorTrainingEventHistoryForEvent
            Return Service.GetVendorTrainingEventHistoryForEvent(StaffEventID)
        End Function

        ''' <summary>
        ''' Looks up a single record by ID. If the service finds no match, whatever it returns,
        ''' including Nothing, reaches the caller untouched.
        ''' </summary>
        Public Function GetWICStaffByID(ID As Integer) As Model.WICStaff Implements Model.IAppointmentDataService.GetWICStaffByID
            Return Service.GetWICStaffByID(ID)
        End Function

        ''' <summary>
        ''' Behaves like the staff lookup above. No check is made on the ID before it is sent, so
        ''' zero or a negative value goes to the service as is.
        ''' </summary>
        Public Function GetStaffEventByID(ID As Integer) As Model.StaffEvent Implements Model.IAppointmentDataService.GetStaffEventByID
            Return Service.GetStaffEventByID(ID)
        End Function

        ' Food-benefit and M-O operations
        Public Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of Model.TemplateApplied) Implements Model.IAppointmentDataService.GetTemplateApplieds
            ' The current clinic's ID is the only filter sent. The applied templates come back in
            ' the service's order.
            Return Service.GetTemplateApplieds(CurrentClinicID)
        End Function

        ''' <summary>
        ''' Forwards all eight arguments in their declared order. These include the template kind
        ''' and duration type from AppointmentModule, both the StartDate to EndDate range and an
        ''' explicit SelectedDates list, and IsPreview. The conflict list from the service is the
        ''' caller's whole answer; nothing is applied or checked here.
        ''' </summary>
        Public Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As Model.AppointmentModule.TemplateType, DurationType As Model.AppointmentModule.AppointmentTemplateDurationType, TemplateID As Integer, StartDate As Date, EndDate As Date, SelectedDates As List(Of Date), IsPreview As Boolean) As List(Of Model.MasterCalendarConflict) Implements Model.IAppointmentDataService.CheckIfWeCanApplyTemplateOnSelectedDates
            Return Service.CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID, TemplateType, DurationType, TemplateID, StartDate, EndDate, SelectedDates, IsPreview)
        End Function

        ''' <summary>
        ''' The result pairs each date with that date's clinic hours as a Tuple, so callers read
        ''' Item1 for the date and Item2 for its hours. The asset and slot variants below return the
        ''' same shape.
        ''' </summary>
        Public Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayClinicHour))) Implements Model.IAppointmentDataService.GetMasterCalendarDayClinicHoursForSelectedDates
            Return Service.GetMasterCalendarDayClinicHoursForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>
        ''' Looks up one topic by ID, with no caching. Each call is a fresh request to the service.
        ''' </summary>
        Public Function GetNutritionEducationTopicByID(ID As Integer) As Model.NutritionEducationTopic Implements Model.IAppointmentDataService.GetNutritionEducationTopicByID
            Return Service.GetNutritionEducationTopicByID(ID)
        End Function

        ''' <summary>
        ''' Returns IList rather than List, unlike most members here. Callers that need List-only
        ''' methods must convert the result first.
        ''' </summary>
        Public Function GetNutritionEducationTopics() As IList(Of Model.NutritionEducationTopic) Implements Model.IAppointmentDataService.GetNutritionEducationTopics
            Return Service.GetNutritionEducationTopics()
        End Function

        ''' <summary>
        ''' Sends the whole attendee list and returns the service's single Boolean for it. The
        ''' wrapper adds no retry and no per-attendee result.
        ''' </summary>
        Public Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As List(Of Model.NutritionEducationClassAttendee)) As Boolean Implements Model.IAppointmentDataService.SaveOrUpdateNutritionEducationClassAttendee
            Return Service.SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList)
        End Function

        ''' <summary>
        ''' ClassMode travels here as a raw Integer. UpdateNutritionEducationClassMode below takes
        ''' the AppointmentModule enum instead. Both return the class object the service sends back.
        ''' </summary>
        Public Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As Model.NutritionEducationClass Implements Model.IAppointmentDataService.UpdateNutritionEducationClass
            Return Service.UpdateNutritionEducationClass(ID, ClassMode)
        End Function

        ''' <summary>
        ''' The single ID is passed through, and the Boolean answer comes entirely from the service.
        ''' </summary>
        Public Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean Implements Model.IAppointmentDataService.IsNutritionEducationClassScheduledForFamily
            Return Service.IsNutritionEducationClassScheduledForFamily(ID)
        End Function

        ''' <summary>
        ''' Has the same Tuple shape as the clinic hours variant: each date is paired with its list
        ''' of assets.
        ''' </summary>
        Public Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayAsset))) Implements Model.IAppointmentDataService.GetMasterCalendarDayAssetsForSelectedDates
            Return Service.GetMasterCalendarDayAssetsForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>
        ''' Has the same per-date Tuple shape, here holding calendar slots. Dates missing from the
        ''' result are not added back by the wrapper.
        ''' </summary>
        Public Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of Model.MasterCalendarSlot))) Implements Model.IAppointmentDataService.GetMasterCalendarSlotsForSelectedDates
            Return Service.GetMasterCalendarSlotsForSelectedDates(ID, SelectedDates)
        End Function

        ''' <summary>
        ''' Looks up one contact by its ID and returns it unchanged.
        ''' </summary>
        Public Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As Model.NutritionEducationContact Implements Model.IAppointmentDataService.GetNutritionEducationContact
            Return Service.GetNutritionEducationContact(NutritionEducationContactID)
        End Function

        ''' <summary>
        ''' R is forwarded as an opaque string together with the individual IDs and the contact
        ''' date. Nothing in the wrapper reads or checks it.
        ''' </summary>
        Public Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As List(Of Integer), ContactDate As Date, R As String) As List(Of Model.NutritionEducationContact) Implements Model.IAppointmentDataService.GetNutritionEducationContactByIndividualAndDate
            Return Service.GetNutritionEducationContactByIndividualAndDate(IndividualListIds, ContactDate, R)
        End Function

        ''' <summary>
        ''' Takes no arguments and returns the full algorithm list the service holds.
        ''' </summary>
        Public Function GetAllNTEAlgorithms() As List(Of Model.NTEAlgorithm) Implements Model.IAppointmentDataService.GetAllNTEAlgorithms
            Return Service.GetAllNTEAlgorithms()
        End Function

        ''' <summary>
        ''' The detail object and ContactDetailID are sent separately. The wrapper does not copy the
        ''' ID onto the object, nor the returned Integer back onto it.
        ''' </summary>
        Public Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As Model.NutritionEducationContactDetail, ContactDetailID As Integer) As Integer Implements Model.IAppointmentDataService.SaveOrUpdateNutritionEducationContactDetail
            Return Service.SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail, ContactDetailID)
        End Function

        ''' <summary>
        ''' Returns the provider list as the service gives it, without sorting.
        ''' </summary>
        Public Function GetNutritionEducationProviders() As List(Of Model.NutritionalEducationProvider) Implements Model.IAppointmentDataService.GetNutritionEducationProviders
            Return Service.GetNutritionEducationProviders()
        End Function

        ' Appointments, clinic hours and calendar operations
        Public Function GetGenericStaffRoleByID(ID As Integer) As Model.GenericStaffRole Implements Model.IAppointmentDataService.GetGenericStaffRoleByID
            ' Does the same single-record pass-through as GetGenericStaffRolesByClinicID above,
            ' but keyed by role ID.
            Return Service.GetGenericStaffRoleByID(ID)
        End Function

        ''' <summary>
        ''' Fetches one appointment by ID. The batch form GetAppointmentsByIDs above avoids one
        ''' round trip per ID.
        ''' </summary>
        Public Function GetAppointmentByID(ID As Integer) As Model.Appointment Implements Model.IAppointmentDataService.GetAppointmentByID
            Return Service.GetAppointmentByID(ID)
        End Function

        ''' <summary>
        ''' The wrapper applies no date check of its own, so whatever StartDate, EndDate and
        ''' FamilyIDs the caller supplies go to the service unchanged.
        ''' </summary>
        Public Function FindFutureFamilyAppointments(StartDate As Date, EndDate As Date, FamilyIDs As List(Of Integer)) As List(Of Model.Appointment) Implements Model.IAppointmentDataService.FindFutureFamilyAppointments
            Return Service.FindFutureFamilyAppointments(StartDate, EndDate, FamilyIDs)
        End Function

        ''' <summary>
        ''' Takes the shared criteria base type, the same one used by the class and staff event
        ''' searches below.
        ''' </summary>
        Public Function ScheduledAppointmentSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.Appointment) Implements Model.IAppointmentDataService.ScheduledAppointmentSearch
            Return Service.ScheduledAppointmentSearch(Criteria)
        End Function

        ''' <summary>
        ''' Uses a criteria type separate from the scheduled search, although the result type is the
        ''' same list of appointments.
        ''' </summary>
        Public Function GetPastAppointments(Criteria As Model.PastAppointmentSearchCriteria) As List(Of Model.Appointment) Implements Model.IAppointmentDataService.GetPastAppointments
            Return Service.GetPastAppointments(Criteria)
        End Function

        ''' <summary>
        ''' MarkCalendarSlotsAsAvailable is passed straight through with the IDs and reason. As a
        ''' Sub, it reports nothing back, so callers learn of failure only by exception.
        ''' </summary>
        Public Sub CancelAppointments(AppointmentIDs As List(Of Integer), AppointmentCancelReasonID As Integer, MarkCalendarSlotsAsAvailable As Boolean) Implements Model.IAppointmentDataService.CancelAppointments
            Service.CancelAppointments(AppointmentIDs, AppointmentCancelReasonID, MarkCalendarSlotsAsAvailable)
        End Sub

        Public Function ScheduledNutritionEducationClassSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.NutritionEducationClass) Implements Model.IAppointmentDataService.ScheduledNutritionEducationClassSearch
            Return Service.ScheduledNutritionEducationClassSearch(Criteria)
        End Function

        ''' <summary>
        ''' Its criteria are separate from the scheduled class search. Both return lists of
        ''' NutritionEducationClass.
        ''' </summary>
        Public Function GetPastNutritionEducationClasses(Criteria As Model.PastNutritionEducationClassSearchCriteria) As List(Of Model.NutritionEducationClass) Implements Model.IAppointmentDataService.GetPastNutritionEducationClasses
            Return Service.GetPastNutritionEducationClasses(Criteria)
        End Function

        Public Function ScheduledStaffEventSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.StaffEvent) Implements Model.IAppointmentDataService.ScheduledStaffEventSearch
            Return Service.ScheduledStaffEventSearch(Criteria)
        End Function

        ''' <summary>
        ''' Unlike CancelAppointments, this returns the service's Boolean, so callers can test the
        ''' outcome without catching exceptions.
        ''' </summary>
        Public Function CancelStaffEvents(StaffEventIDs As List(Of Integer)) As Boolean Implements Model.IAppointmentDataService.CancelStaffEvents
            Return Service.CancelStaffEvents(StaffEventIDs)
        End Function

        ''' <summary>
        ''' LocationID always travels with a LocationContext value. The same pairing appears in
        ''' GetHolidaysByLocationID and GetAssetDateConflicts.
        ''' </summary>
        Public Function GetAllAssetsByLocationID(LocationID As Integer, Context As Model.LocationContext) As List(Of Model.Asset) Implements Model.IAppointmentDataService.GetAllAssetsByLocationID
            Return Service.GetAllAssetsByLocationID(LocationID, Context)
        End Function

        Public Function GetAppointmentTypesByClinicID(ClinicID As Integer) As List(Of Model.AppointmentType) Implements Model.IAppointmentDataService.GetAppointmentTypesByClinicID
            Return Service.GetAppointmentTypesByClinicID(ClinicID)
        End Function

        Public Function GetAppointmentTypeByID(ID As Integer) As Model.AppointmentType Implements Model.IAppointmentDataService.GetAppointmentTypeByID
            Return Service.GetAppointmentTypeByID(ID)
        End Function

        Public Function GetTimePreferences() As List(Of Model.TimePreference) Implements Model.IAppointmentDataService.GetTimePreferences
            Return Service.GetTimePreferences()
        End Function

        ''' <summary>
        ''' Looks up a single template by ID. Its time slots are fetched separately by
        ''' GetClinicHoursTemplateTimeSlots.
        ''' </summary>
        Public Function GetClinicHoursTemplateByID(ID As Integer) As Model.ClinicHoursTemplate Implements Model.IAppointmentDataService.GetClinicHoursTemplateByID
            Return Service.GetClinicHoursTemplateByID(ID)
        End Function

        Public Function GetClinicHoursTemplatesByClinicID(ClinicID As Integer) As List(Of Model.ClinicHoursTemplate) Implements Model.IAppointmentDataService.GetClinicHoursTemplatesByClinicID
            Return Service.GetClinicHoursTemplatesByClinicID(ClinicID)
        End Function

        Public Function GetClinicHoursTemplateTimeSlots(ClinicHoursTemplateID As Integer) As List(Of Model.ClinicHoursTemplateTimeSlot) Implements Model.IAppointmentDataService.GetClinicHoursTemplateTimeSlots
            Return Service.GetClinicHoursTemplateTimeSlots(ClinicHoursTemplateID)
        End Function

        ''' <summary>
        ''' Returns a list of Integers rather than one ID. The list is the service's answer for the
        ''' saved template and is passed on unread.
        ''' </summary>
        Public Function AddOrUpdateClinicHoursTemplate(Template As Model.ClinicHoursTemplate) As List(Of Integer) Implements Model.IAppointmentDataService.AddOrUpdateClinicHoursTemplate
            Return Service.AddOrUpdateClinicHoursTemplate(Template)
        End Function

        Public Function GetAssetTemplateByID(ID As Integer) As Model.AssetTemplate Implements Model.IAppointmentDataService.GetAssetTemplateByID
            Return Service.GetAssetTemplateByID(ID)
        End Function

        Public Function GetAssetTemplatesByClinicID(ClinicID As Integer) As List(Of Model.AssetTemplate) Implements Model.IAppointmentDataService.GetAssetTemplatesByClinicID
            Return Service.GetAssetTemplatesByClinicID(ClinicID)
        End Function

        Public Sub UpdateAppointmentCommentThreadID(AppointmentID As Integer, CommentThreadID As Integer) Implements Model.IAppointmentDataService.UpdateAppointmentCommentThreadID
            Service.UpdateAppointmentCommentThreadID(AppointmentID, CommentThreadID)
        End Sub

        ''' <summary>
        ''' Sends the list in one call and returns the service's Integer list.
        ''' AddOrUpdateAppointments below does the same but also carries two slot flags.
        ''' </summary>
        Public Function SaveAppointments(Appointments As List(Of Model.Appointment)) As List(Of Integer) Implements Model.IAppointmentDataService.SaveAppointments
            Return Service.SaveAppointments(Appointments)
        End Function

        Public Function GetNutritionEducationClass(ID As Integer) As Model.NutritionEducationClass Implements Model.IAppointmentDataService.GetNutritionEducationClass
            Return Service.GetNutritionEducationClass(ID)
        End Function

        Public Function SaveNutritionEducationClassAttendees(Attendees As List(Of Model.NutritionEducationClassAttendee)) As Boolean Implements Model.IAppointmentDataService.SaveNutritionEducationClassAttendees
            Return Service.SaveNutritionEducationClassAttendees(Attendees)
        End Function

        ''' <summary>
        ''' IndividualID is nullable, and Nothing is forwarded as Nothing. How the service reads the
        ''' family-only case is not decided here.
        ''' </summary>
        Public Function CancelNutritionEducationClassForFamily(FamilyID As Integer, IndividualID As Integer?, NutritionEducationClassID As Integer) As Boolean Implements Model.IAppointmentDataService.CancelNutritionEducationClassForFamily
            Return Service.CancelNutritionEducationClassForFamily(FamilyID, IndividualID, NutritionEducationClassID)
        End Function

        Public Function UpdateNutritionEducationClassMode(NutritionEducationClassID As Integer, Mode As Model.AppointmentModule.NutritionEducationClassMode) As Model.NutritionEducationClass Implements Model.IAppointmentDataService.UpdateNutritionEducationClassMode
            Return Service.UpdateNutritionEducationClassMode(NutritionEducationClassID, Mode)
        End Function

        Public Function GetClinicRoomsByClinicID(ClinicID As Integer) As List(Of Model.ClinicRoom) Implements Model.IAppointmentDataService.GetClinicRoomsByClinicID
            Return Service.GetClinicRoomsByClinicID(ClinicID)
        End Function

        Public Function GetClinicRoomByID(ID As Integer) As Model.ClinicRoom Implements Model.IAppointmentDataService.GetClinicRoomByID
            Return Service.GetClinicRoomByID(ID)
        End Function

        ''' <summary>
        ''' StartTime and EndTime go to the service with the clinic. The wrapper does not check that
        ''' they are in order.
        ''' </summary>
        Public Function GetClinicRoomsWithDetails(ClinicID As Integer, StartTime As Date, EndTime As Date) As List(Of Model.ClinicRoom) Implements Model.IAppointmentDataService.GetClinicRoomsWithDetails
            Return Service.GetClinicRoomsWithDetails(ClinicID, StartTime, EndTime)
        End Function

        ''' <summary>
        ''' Both slot flags are forwarded unchanged with the appointment list. The returned IDs are
        ''' not copied onto the appointments.
        ''' </summary>
        Public Function AddOrUpdateAppointments(Appointments As List(Of Model.Appointment), MarkCalendarSlotsAsAvailable As Boolean, MarkAssetSlotsAsAvailable As Boolean) As List(Of Integer) Implements Model.IAppointmentDataService.AddOrUpdateAppointments
            Return Service.AddOrUpdateAppointments(Appointments, MarkCalendarSlotsAsAvailable, MarkAssetSlotsAsAvailable)
        End Function

        Public Function GetNavPagesByAppointmentType(AppointmentTypeID As Integer) As List(Of Model.NavPagesByAppointmentType) Implements Model.IAppointmentDataService.GetNavPagesByAppointmentType
            Return Service.GetNavPagesByAppointmentType(AppointmentTypeID)
        End Function

        ''' <summary>
        ''' The whole NavPageIDs list for the appointment type is sent in one Sub call. No result
        ''' comes back.
        ''' </summary>
        Public Sub SaveNavPagesByAppointmentType(AppointmentTypeID As Integer, NavPageIDs As List(Of Integer)) Implements Model.IAppointmentDataService.SaveNavPagesByAppointmentType
            Service.SaveNavPagesByAppointmentType(AppointmentTypeID, NavPageIDs)
        End Sub

        ''' <summary>
        ''' Returns the service's Integer for the saved template. The wrapper does not set it on
        ''' Template.
        ''' </summary>
        Public Function SaveAssetTemplate(Template As Model.AssetTemplate) As Integer Implements Model.IAppointmentDataService.SaveAssetTemplate
            Return Service.SaveAssetTemplate(Template)
        End Function

        Public Function SaveAsset(Asset As Model.Asset) As Integer Implements Model.IAppointmentDataService.SaveAsset
            Return Service.SaveAsset(Asset)
        End Function

        ''' <summary>
        ''' Deletes by ID with no result returned. A missing asset only shows up if the service
        ''' throws.
        ''' </summary>
        Public Sub DeleteAsset(ID As Integer) Implements Model.IAppointmentDataService.DeleteAsset
            Service.DeleteAsset(ID)
        End Sub

        Public Function AddOrUpdateAppointmentSlotTemplate(Template As Model.AppointmentSlotTemplate) As Integer Implements Model.IAppointmentDataService.AddOrUpdateAppointmentSlotTemplate
            Return Service.AddOrUpdateAppointmentSlotTemplate(Template)
        End Function

        Public Function GetAppointmentSlotTemplateByID(ID As Integer) As Model.AppointmentSlotTemplate Implements Model.IAppointmentDataService.GetAppointmentSlotTemplateByID
            Return Service.GetAppointmentSlotTemplateByID(ID)
        End Function

        Public Function GetAppointmentSlotTemplatesByClinicID(ClinicID As Integer) As List(Of Model.AppointmentSlotTemplate) Implements Model.IAppointmentDataService.GetAppointmentSlotTemplatesByClinicID
            Return Service.GetAppointmentSlotTemplatesByClinicID(ClinicID)
        End Function

        Public Function GetHolidaysByLocationID(LocationID As Integer, Context As Model.LocationContext) As List(Of Model.Holiday) Implements Model.IAppointmentDataService.GetHolidaysByLocationID
            Return Service.GetHolidaysByLocationID(LocationID, Context)
        End Function

        Public Function GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID As Integer) As List(Of Model.AppointmentTemplateImport) Implements Model.IAppointmentDataService.GetAppointmentTemplateImportsByDestinationClinicID
            Return Service.GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID)
        End Function

        ''' <summary>
        ''' This search and the two training searches below each take their own criteria type but
        ''' share the StaffEvent result list.
        ''' </summary>
        Public Function StaffEventSearchByLocation(Criteria As Model.ScheduledStaffEventSearchCriteria) As List(Of Model.StaffEvent) Implements Model.IAppointmentDataService.StaffEventSearchByLocation
            Return Service.StaffEventSearchByLocation(Criteria)
        End Function

        Public Function VendorTrainingAppointmentSearch(Criteria As Model.ScheduledVendorTrainingEventSearchCriteria) As List(Of Model.StaffEvent) Implements Model.IAppointmentDataService.VendorTrainingAppointmentSearch
            Return Service.VendorTrainingAppointmentSearch(Criteria)
        End Function

        Public Function StaffTrainingAppointmentSearch(Criteria As Model.ScheduledStaffTrainingEventSearchCriteria) As List(Of Model.StaffEvent) Implements Model.IAppointmentDataService.StaffTrainingAppointmentSearch
            Return Service.StaffTrainingAppointmentSearch(Criteria)
        End Function

        Public Function GetFutureOpenVendorTrainingEvents(VendorIDs As List(Of Integer)) As List(Of Model.StaffEvent) Implements Model.IAppointmentDataService.GetFutureOpenVendorTrainingEvents
            Return Service.GetFutureOpenVendorTrainingEvents(VendorIDs)
        End Function

        Public Function SaveVendorTrainingEventHistory(History As Model.VendorTrainingEventHistory) As Integer Implements Model.IAppointmentDataService.SaveVendorTrainingEventHistory
            Return Service.SaveVendorTrainingEventHistory(History)
        End Function

        ''' <summary>
        ''' Returns search result rows rather than WICStaff objects. Each row comes from the service
        ''' unchanged.
        ''' </summary>
        Public Function GetAvailableWICStaffForStaffEvent(Criteria As Model.StaffEventWICStaffSearchCriteria) As List(Of Model.StaffEventWICStaffSearchResult) Implements Model.IAppointmentDataService.GetAvailableWICStaffForStaffEvent
            Return Service.GetAvailableWICStaffForStaffEvent(Criteria)
        End Function

        ''' <summary>
        ''' Returns MasterCalendarDay objects for the criteria. Any filtering of open slots is left
        ''' to the service.
        ''' </summary>
        Public Function SearchAppointmentsForAvailability(Criteria As Model.AppointmentAvailabilitySearchCriteria) As List(Of Model.MasterCalendarDay) Implements Model.IAppointmentDataService.SearchAppointmentsForAvailability
            Return Service.SearchAppointmentsForAvailability(Criteria)
        End Function

        Public Function SearchNutritionEducationClassAvailability(Criteria As Model.NutritionEducationClassSearchCriteria) As List(Of Model.NutritionEducationClass) Implements Model.IAppointmentDataService.SearchNutritionEducationClassAvailability
            Return Service.SearchNutritionEducationClassAvailability(Criteria)
        End Function

        Public Function GetClinicHoursOfOperation(ClinicID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.ClinicHoursOfOperation) Implements Model.IAppointmentDataService.GetClinicHoursOfOperation
            Return Service.GetClinicHoursOfOperation(ClinicID, StartDate, EndDate)
        End Function

        Public Function AddOrUpdateStaffEvent(StaffEvent As Model.StaffEvent) As Integer Implements Model.IAppointmentDataService.AddOrUpdateStaffEvent
            Return Service.AddOrUpdateStaffEvent(StaffEvent)
        End Function

        ''' <summary>
        ''' Fetches several slots by ID in a single call, in the same way GetAppointmentsByIDs does
        ''' for appointments.
        ''' </summary>
        Public Function GetMasterCalendarSlots(MasterCalendarSlotIDs As List(Of Integer)) As List(Of Model.MasterCalendarSlot) Implements Model.IAppointmentDataService.GetMasterCalendarSlots
            Return Service.GetMasterCalendarSlots(MasterCalendarSlotIDs)
        End Function

        Public Function AddOrUpdateMasterCalendarSlot(MasterCalendarSlot As Model.MasterCalendarSlot) As Integer Implements Model.IAppointmentDataService.AddOrUpdateMasterCalendarSlot
            Return Service.AddOrUpdateMasterCalendarSlot(MasterCalendarSlot)
        End Function

        Public Function GetFutureVendorTrainingEventsByVendorID(VendorID As Integer) As List(Of Model.VendorTrainingEventDisplay) Implements Model.IAppointmentDataService.GetFutureVendorTrainingEventsByVendorID
            Return Service.GetFutureVendorTrainingEventsByVendorID(VendorID)
        End Function

        ''' <summary>
        ''' Each result is a Tuple of an appointment purpose and two Integers. The wrapper gives the
        ''' Integers no names, so callers must read Item2 and Item3 as the service defines them.
        ''' </summary>
        Public Function GetAppointmentsCountByCustomDateRange(FromDate As Date, ToDate As Date, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of Model.LocalAgency.AppointmentPurposes, Integer, Integer)) Implements Model.IAppointmentDataService.GetAppointmentsCountByCustomDateRange
            Return Service.GetAppointmentsCountByCustomDateRange(FromDate, ToDate, ClinicIDs)
        End Function

        Public Function GetNavPagesByClinicRoom(ClinicRoomID As Integer) As List(Of Model.NavPagesByClinicRoom) Implements Model.IAppointmentDataService.GetNavPagesByClinicRoom
            Return Service.GetNavPagesByClinicRoom(ClinicRoomID)
        End Function

        ''' <summary>
        ''' Mirrors SaveNavPagesByAppointmentType, but keyed by clinic room.
        ''' </summary>
        Public Sub SaveNavPagesByClinicRoom(ClinicRoomID As Integer, NavPageIDs As List(Of Integer)) Implements Model.IAppointmentDataService.SaveNavPagesByClinicRoom
            Service.SaveNavPagesByClinicRoom(ClinicRoomID, NavPageIDs)
        End Sub

        ''' <summary>
        ''' CheckInTime comes from the caller rather than the clock, so the caller decides which
        ''' time is recorded. The appointment IDs and family travel with it in one call.
        ''' </summary>
        Public Sub CheckInAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), FamilyID As Integer, CheckInTime As Date) Implements Model.IAppointmentDataService.CheckInAppointments
            Service.CheckInAppointments(ClinicID, AppointmentIDs, FamilyID, CheckInTime)
        End Sub

        ''' <summary>
        ''' As with check-in, CheckOutTime is supplied by the caller. No check is made that it falls
        ''' after the check-in time.
        ''' </summary>
        Public Sub CheckOutAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), CheckOutTime As Date) Implements Model.IAppointmentDataService.CheckOutAppointments
            Service.CheckOutAppointments(ClinicID, AppointmentIDs, CheckOutTime)
        End Sub

        ''' <summary>
        ''' Takes one clinic and one Day and returns a single summary object, not a list.
        ''' </summary>
        Public Function GetClinicAppointmentSummary(ClinicID As Integer, Day As Date) As Model.ClinicAppointmentSummary Implements Model.IAppointmentDataService.GetClinicAppointmentSummary
            Return Service.GetClinicAppointmentSummary(ClinicID, Day)
        End Function

        Public Function GetUpcomingTelehealthAppointments(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthAppointment) Implements Model.IAppointmentDataService.GetUpcomingTelehealthAppointments
            Return Service.GetUpcomingTelehealthAppointments(ClinicIDs)
        End Function

        ''' <summary>
        ''' The Reschedule flag is forwarded as is and selects nothing inside the wrapper.
        ''' </summary>
        Public Function GetTelehealthAppointmentRequests(ClinicIDs As List(Of Integer), Reschedule As Boolean) As List(Of Model.TelehealthApptRequest) Implements Model.IAppointmentDataService.GetTelehealthAppointmentRequests
            Return Service.GetTelehealthAppointmentRequests(ClinicIDs, Reschedule)
        End Function

        Public Function GetTelehealthAppointmentCancellations(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthApptCancel) Implements Model.IAppointmentDataService.GetTelehealthAppointmentCancellations
            Return Service.GetTelehealthAppointmentCancellations(ClinicIDs)
        End Function

        ''' <summary>
        ''' The single appointment ID is the only argument. No status value is sent, and none comes
        ''' back.
        ''' </summary>
        Public Sub UpdateTelehealthAppointmentUpdateStatus(AppointmentID As Integer) Implements Model.IAppointmentDataService.UpdateTelehealthAppointmentUpdateStatus
            Service.UpdateTelehealthAppointmentUpdateStatus(AppointmentID)
        End Sub

        ''' <summary>
        ''' Each nullable filter that is Nothing is forwarded as Nothing. Any meaning of "no filter"
        ''' is left to the service.
        ''' </summary>
        Public Function GetFunctionalStatistics(FromDate As Date?, ToDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.FunctionalStatistics) Implements Model.IAppointmentDataService.GetFunctionalStatistics
            Return Service.GetFunctionalStatistics(FromDate, ToDate, LocalAgencyID, ClinicID)
        End Function

        ''' <summary>
        ''' Returns the service's Integer for the applied template. Conflicts are checked separately
        ''' by CheckIfWeCanApplyTemplateOnSelectedDates.
        ''' </summary>
        Public Function ApplyTemplateOnSelectedDates(Applied As Model.TemplateApplied) As Integer Implements Model.IAppointmentDataService.ApplyTemplateOnSelectedDates
            Return Service.ApplyTemplateOnSelectedDates(Applied)
        End Function

        Public Function GetNutritionEducationClassTemplatesByClinicID(ClinicID As Integer) As List(Of Model.NutritionEducationClassTemplate) Implements Model.IAppointmentDataService.GetNutritionEducationClassTemplatesByClinicID
            Return Service.GetNutritionEducationClassTemplatesByClinicID(ClinicID)
        End Function

        ''' <summary>
        ''' ExportType is a raw Integer, and WicStaffID may be Nothing. Both pass through unread.
        ''' </summary>
        Public Function GetAppointmentsForExport(ExportType As Integer, ClinicID As Integer, WicStaffID As Integer?, StartDate As Date, EndDate As Date) As List(Of Model.AppointmentICSExport) Implements Model.IAppointmentDataService.GetAppointmentsForExport
            Return Service.GetAppointmentsForExport(ExportType, ClinicID, WicStaffID, StartDate, EndDate)
        End Function

        ''' <summary>
        ''' WorkflowTiming.GetFamilyWorkFlowByAppointmentID calls this interface member through
        ''' DataServicesFactory. The timing list is returned in whatever order the service gives.
        ''' </summary>
        Public Function GetWorkflowTimingsByAppointmentID(AppointmentID As Integer) As List(Of Model.WorkflowTiming) Implements Model.IAppointmentDataService.GetWorkflowTimingsByAppointmentID
            Return Service.GetWorkflowTimingsByAppointmentID(AppointmentID)
        End Function

        ''' <summary>
        ''' WorkflowTiming.GetAllAppointmentTypes reaches this member. The summary by appointment
        ''' type looks names up in this list with FirstOrDefault, so an appointment type missing
        ''' here yields a row whose AppointmentTypeName is Nothing.
        ''' </summary>
        Public Function GetAllClinicsAppointmentTypes() As List(Of Model.AppointmentType) Implements Model.IAppointmentDataService.GetAllClinicsAppointmentTypes
            Return Service.GetAllClinicsAppointmentTypes()
        End Function

        ''' <summary>
        ''' This feeds WorkflowTiming.GetAppointmentsByClinicAgencyDate. The summaries there turn a
        ''' Nothing result into an empty list and skip empty lists before averaging, because Average
        ''' throws on an empty sequence. For example, two visits of 30 and 50 minutes give an
        ''' average of 40. The by-agency summary sends Nothing for ClinicID, and the by-type summary
        ''' sends Nothing for LocalAgencyID.
        ''' </summary>
        Public Function GetWorkFlowReportsByClinicAgencyDate(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.WorkFlowReport) Implements Model.IAppointmentDataService.GetWorkFlowReportsByClinicAgencyDate
            Return Service.GetWorkFlowReportsByClinicAgencyDate(SelectedDate, StartDate, EndDate, LocalAgencyID, ClinicID)
        End Function

        ''' <summary>
        ''' Returns an AppointmentTemplateImport object rather than an ID. Nothing is copied back
        ''' onto Import, so callers should use the returned object.
        ''' </summary>
        Public Function ImportAppointmentTemplates(Import As Model.AppointmentTemplateImport) As Model.AppointmentTemplateImport Implements Model.IAppointmentDataService.ImportAppointmentTemplates
            Return Service.ImportAppointmentTemplates(Import)
        End Function

        ''' <summary>
        ''' UseSameStaff and the appointment IDs are forwarded with the clinic and date. The single
        ''' result object comes from the service unchanged.
        ''' </summary>
        Public Function GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID As Integer, SelectedDate As Date, UseSameStaff As Boolean, AppointmentIDs As List(Of Integer)) As Model.RescheduleInMassResult Implements Model.IAppointmentDataService.GetFirstAvailabilityForRescheduleAppointmentsInMass
            Return Service.GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID, SelectedDate, UseSameStaff, AppointmentIDs)
        End Function

        Public Function SaveNutritionEducationTopic(Topic As Model.NutritionEducationTopic) As Integer Implements Model.IAppointmentDataService.SaveNutritionEducationTopic
            Return Service.SaveNutritionEducationTopic(Topic)
        End Function

        Public Function SaveNutritionEducationProvider(Provider As Model.NutritionalEducationProvider) As Integer Implements Model.IAppointmentDataService.SaveNutritionEducationProvider
            Return Service.SaveNutritionEducationProvider(Provider)
        End Function

        ''' <summary>
        ''' Saves the whole contact list in one call and returns the service's list of IDs. The
        ''' wrapper does not match those IDs back to the contacts.
        ''' </summary>
        Public Function SaveNutritionEducationContacts(Contacts As List(Of Model.NutritionEducationContact)) As List(Of Integer) Implements Model.IAppointmentDataService.SaveNutritionEducationContacts
            Return Service.SaveNutritionEducationContacts(Contacts)
        End Function

        ''' <summary>
        ''' Both dates are nullable and are forwarded as given. They travel with the same LocationID
        ''' and LocationContext pairing used by GetAllAssetsByLocationID.
        ''' </summary>
        Public Function GetAssetDateConflicts(LocationID As Integer, Context As Model.LocationContext, AssetID As Integer, StartDate As Date?, EndDate As Date?) As List(Of Model.AssetEndDateConflictDetails) Implements Model.IAppointmentDataService.GetAssetDateConflicts
            Return Service.GetAssetDateConflicts(LocationID, Context, AssetID, StartDate, EndDate)
        End Function

    End Class

End Namespace
