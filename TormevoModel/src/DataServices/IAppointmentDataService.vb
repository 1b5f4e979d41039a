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

        <OperationContract()>
        Function GetStaffEventByID(ID As Integer) As StaffEvent

        ' Food-benefit and M-O operations
        <OperationContract()>
        Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of TemplateApplied)

        <OperationContract()>
        Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As AppointmentModule.TemplateType, DurationType As AppointmentModule.AppointmentTemplateDurationType, TemplateID As Integer, StartDate As Date, EndDate As Date, SelectedDates As List(Of Date), IsPreview As Boolean) As List(Of MasterCalendarConflict)

        <OperationContract()>
        Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour)))

        <OperationContract()>
        Function GetNutritionEducationTopicByID(ID As Integer) As NutritionEducationTopic

        <OperationContract()>
        Function GetNutritionEducationTopics() As IList(Of NutritionEducationTopic)

        <OperationContract()>
        Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee)) As Boolean

        <OperationContract()>
        Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As NutritionEducationClass

        <OperationContract()>
        Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean

        <OperationContract()>
        Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset)))

        <OperationContract()>
        Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot)))

        <OperationContract()>
        Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As NutritionEducationContact

        <OperationContract()>
        Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As List(Of Integer), ContactDate As Date, R As String) As List(Of NutritionEducationContact)

        <OperationContract()>
        Function GetAllNTEAlgorithms() As List(Of NTEAlgorithm)

        <OperationContract()>
        Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As NutritionEducationContactDetail, ContactDetailID As Integer) As Integer

        <OperationContract()>
        Function GetNutritionEducationProviders() As List(Of NutritionalEducationProvider)

        ' Appointments, clinic hours and calendar operations
        ''' <summary>The generic staff role of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetGenericStaffRoleByID(ID As Integer) As GenericStaffRole

        <OperationContract()>
        Function GetAppointmentByID(ID As Integer) As Appointment

        ''' <summary>The families' appointments not cancelled, scheduled from StartDate to EndDate.</summary>
        <OperationContract()>
        Function FindFutureFamilyAppointments(StartDate As Date, EndDate As Date, FamilyIDs As List(Of Integer)) As List(Of Appointment)

        ''' <summary>The clinic's appointments not cancelled, scheduled from Criteria.StartDate to Criteria.EndDate.</summary>
        <OperationContract()>
        Function ScheduledAppointmentSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of Appointment)

        ''' <summary>Appointments from StartDate to EndDate of the clinic and family (0: any) with one of the statuses (none given: any).</summary>
        <OperationContract()>
        Function GetPastAppointments(Criteria As PastAppointmentSearchCriteria) As List(Of Appointment)

        ''' <summary>Marks the appointments cancelled.</summary>
        <OperationContract()>
        Sub CancelAppointments(AppointmentIDs As List(Of Integer), AppointmentCancelReasonID As Integer, MarkCalendarSlotsAsAvailable As Boolean)

        ''' <summary>The clinic's classes scheduled from Criteria.StartDate to Criteria.EndDate.</summary>
        <OperationContract()>
        Function ScheduledNutritionEducationClassSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of NutritionEducationClass)

        ''' <summary>Classes from StartDate to EndDate of the clinic (0: any) that the family (0: any) attended with one of the statuses (none given: any).</summary>
        <OperationContract()>
        Function GetPastNutritionEducationClasses(Criteria As PastNutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)

        ''' <summary>The clinic's staff events scheduled from Criteria.StartDate to Criteria.EndDate.</summary>
        <OperationContract()>
        Function ScheduledStaffEventSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent)

        ''' <summary>Cancels (drops) the staff events; False when one of them is not there.</summary>
        <OperationContract()>
        Function CancelStaffEvents(StaffEventIDs As List(Of Integer)) As Boolean

        ''' <summary>The assets of the clinic, local agency or state agency, as Context says.</summary>
        <OperationContract()>
        Function GetAllAssetsByLocationID(LocationID As Integer, Context As LocationContext) As List(Of Asset)

        <OperationContract()>
        Function GetAppointmentTypesByClinicID(ClinicID As Integer) As List(Of AppointmentType)

        <OperationContract()>
        Function GetAppointmentTypeByID(ID As Integer) As AppointmentType

        <OperationContract()>
        Function GetTimePreferences() As List(Of TimePreference)

        ''' <summary>The template with its time slots; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetClinicHoursTemplateByID(ID As Integer) As ClinicHoursTemplate

        ''' <summary>The clinic's clinic hours templates, without their time slots.</summary>
        <OperationContract()>
        Function GetClinicHoursTemplatesByClinicID(ClinicID As Integer) As List(Of ClinicHoursTemplate)

        <OperationContract()>
        Function GetClinicHoursTemplateTimeSlots(ClinicHoursTemplateID As Integer) As List(Of ClinicHoursTemplateTimeSlot)

        ''' <summary>Saves the template and its time slots (dropping its slots not in the list); returns the template's ID, then the slots' IDs in list order.</summary>
        <OperationContract()>
        Function AddOrUpdateClinicHoursTemplate(Template As ClinicHoursTemplate) As List(Of Integer)

        <OperationContract()>
        Function GetAssetTemplateByID(ID As Integer) As AssetTemplate

        <OperationContract()>
        Function GetAssetTemplatesByClinicID(ClinicID As Integer) As List(Of AssetTemplate)

        ''' <summary>Links the comment thread to the appointment.</summary>
        <OperationContract()>
        Sub UpdateAppointmentCommentThreadID(AppointmentID As Integer, CommentThreadID As Integer)

        ''' <summary>Saves the appointments; returns their IDs in list order.</summary>
        <OperationContract()>
        Function SaveAppointments(Appointments As List(Of Appointment)) As List(Of Integer)

        <OperationContract()>
        Function GetNutritionEducationClass(ID As Integer) As NutritionEducationClass

        ''' <summary>Adds or updates the attendees on their classes; False when one's class is not there.</summary>
        <OperationContract()>
        Function SaveNutritionEducationClassAttendees(Attendees As List(Of NutritionEducationClassAttendee)) As Boolean

        ''' <summary>Marks the family's (or the individual's) attendance cancelled, in that class or (ID 0) in every class from today on.</summary>
        <OperationContract()>
        Function CancelNutritionEducationClassForFamily(FamilyID As Integer, IndividualID As Integer?, NutritionEducationClassID As Integer) As Boolean

        ''' <summary>Sets where the class stands; returns the class, or Nothing when it is not there.</summary>
        <OperationContract()>
        Function UpdateNutritionEducationClassMode(NutritionEducationClassID As Integer, Mode As AppointmentModule.NutritionEducationClassMode) As NutritionEducationClass

        <OperationContract()>
        Function GetClinicRoomsByClinicID(ClinicID As Integer) As List(Of ClinicRoom)

        <OperationContract()>
        Function GetClinicRoomByID(ID As Integer) As ClinicRoom

        ''' <summary>The clinic's rooms, each with the appointments it holds from StartTime to EndTime.</summary>
        <OperationContract()>
        Function GetClinicRoomsWithDetails(ClinicID As Integer, StartTime As Date, EndTime As Date) As List(Of ClinicRoom)

        ''' <summary>Saves the appointments when none overlaps another booked appointment (or another of them) of the same staff member on the same day; else saves none and returns the IDs of those that overlap.</summary>
        <OperationContract()>
        Function AddOrUpdateAppointments(Appointments As List(Of Appointment), MarkCalendarSlotsAsAvailable As Boolean, MarkAssetSlotsAsAvailable As Boolean) As List(Of Integer)
        ''' <summary>Every navigation page, marked Selected when the appointment type uses it.</summary>
        <OperationContract()>
        Function GetNavPagesByAppointmentType(AppointmentTypeID As Integer) As List(Of NavPagesByAppointmentType)

        ''' <summary>Replaces the appointment type's navigation pages.</summary>
        <OperationContract()>
        Sub SaveNavPagesByAppointmentType(AppointmentTypeID As Integer, NavPageIDs As List(Of Integer))

        ''' <summary>Stores the asset template; returns its ID.</summary>
        <OperationContract()>
        Function SaveAssetTemplate(Template As AssetTemplate) As Integer

        ''' <summary>Stores the asset (room or equipment); returns its ID.</summary>
        <OperationContract()>
        Function SaveAsset(Asset As Asset) As Integer

        ''' <summary>Removes the asset.</summary>
        <OperationContract()>
        Sub DeleteAsset(ID As Integer)

        ''' <summary>Stores the appointment slot template with its time slots; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateAppointmentSlotTemplate(Template As AppointmentSlotTemplate) As Integer

        <OperationContract()>
        Function GetAppointmentSlotTemplateByID(ID As Integer) As AppointmentSlotTemplate

        <OperationContract()>
        Function GetAppointmentSlotTemplatesByClinicID(ClinicID As Integer) As List(Of AppointmentSlotTemplate)

        ''' <summary>The holidays kept for the clinic, local agency or state agency (by Context) of that ID.</summary>
        <OperationContract()>
        Function GetHolidaysByLocationID(LocationID As Integer, Context As LocationContext) As List(Of Holiday)

        ''' <summary>The template imports made into the destination clinic.</summary>
        <OperationContract()>
        Function GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID As Integer) As List(Of AppointmentTemplateImport)

        ''' <summary>The staff events in the range at the criteria's clinic (or local / state agency), matching its title when one is given.</summary>
        <OperationContract()>
        Function StaffEventSearchByLocation(Criteria As ScheduledStaffEventSearchCriteria) As List(Of StaffEvent)

        ''' <summary>The vendor training events from the start date (to the end date when given), with their registrations; with a VendorID only those the vendor is registered for.</summary>
        <OperationContract()>
        Function VendorTrainingAppointmentSearch(Criteria As ScheduledVendorTrainingEventSearchCriteria) As List(Of StaffEvent)

        ''' <summary>The staff training events in the range at the criteria's clinics, of its training type when given.</summary>
        <OperationContract()>
        Function StaffTrainingAppointmentSearch(Criteria As ScheduledStaffTrainingEventSearchCriteria) As List(Of StaffEvent)

        ''' <summary>The vendor training events from today on with seats left; given vendors, only their registrations are carried.</summary>
        <OperationContract()>
        Function GetFutureOpenVendorTrainingEvents(VendorIDs As List(Of Integer)) As List(Of StaffEvent)

        ''' <summary>Saves a vendor's training event registration; returns its ID.</summary>
        <OperationContract()>
        Function SaveVendorTrainingEventHistory(History As VendorTrainingEventHistory) As Integer

        ''' <summary>The active WIC staff at the criteria's clinics / local agencies (or all at state level) whose names match.</summary>
        <OperationContract()>
        Function GetAvailableWICStaffForStaffEvent(Criteria As StaffEventWICStaffSearchCriteria) As List(Of StaffEventWICStaffSearchResult)

        ''' <summary>The days with master calendar slots open for the availability criteria, each with those slots.</summary>
        <OperationContract()>
        Function SearchAppointmentsForAvailability(Criteria As AppointmentAvailabilitySearchCriteria) As List(Of MasterCalendarDay)

        ''' <summary>The open nutrition education classes with a seat left that the criteria ask for.</summary>
        <OperationContract()>
        Function SearchNutritionEducationClassAvailability(Criteria As NutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)

        ''' <summary>The clinic's hours kept for dates in the range.</summary>
        <OperationContract()>
        Function GetClinicHoursOfOperation(ClinicID As Integer, StartDate As Date, EndDate As Date) As List(Of ClinicHoursOfOperation)

        ''' <summary>Saves the staff event; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateStaffEvent(StaffEvent As StaffEvent) As Integer

        ''' <summary>The master calendar slots of those IDs.</summary>
        <OperationContract()>
        Function GetMasterCalendarSlots(MasterCalendarSlotIDs As List(Of Integer)) As List(Of MasterCalendarSlot)

        ''' <summary>Saves the master calendar slot; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateMasterCalendarSlot(MasterCalendarSlot As MasterCalendarSlot) As Integer

        ''' <summary>The vendor training events from today on that the vendor is registered for, in date order.</summary>
        <OperationContract()>
        Function GetFutureVendorTrainingEventsByVendorID(VendorID As Integer) As List(Of VendorTrainingEventDisplay)

        ''' <summary>The clinics' appointments scheduled from FromDate to ToDate, counted by purpose and clinic: (purpose, clinic ID, count).</summary>
        <OperationContract()>
        Function GetAppointmentsCountByCustomDateRange(FromDate As Date, ToDate As Date, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of LocalAgency.AppointmentPurposes, Integer, Integer))

        ''' <summary>Every navigation page, marked Selected when the clinic room has it and InUse when another room of its clinic has it.</summary>
        <OperationContract()>
        Function GetNavPagesByClinicRoom(ClinicRoomID As Integer) As List(Of NavPagesByClinicRoom)

        ''' <summary>Makes those pages, and only those, the clinic room's.</summary>
        <OperationContract()>
        Sub SaveNavPagesByClinicRoom(ClinicRoomID As Integer, NavPageIDs As List(Of Integer))

        ''' <summary>Records the family's check-in for the appointments at that time.</summary>
        <OperationContract()>
        Sub CheckInAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), FamilyID As Integer, CheckInTime As Date)

        ''' <summary>Records the check-out of the appointments at that time.</summary>
        <OperationContract()>
        Sub CheckOutAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), CheckOutTime As Date)

        ''' <summary>The clinic's appointments of the day: scheduled, checked in, in progress (checked in, not out) and completed (checked out).</summary>
        <OperationContract()>
        Function GetClinicAppointmentSummary(ClinicID As Integer, Day As Date) As ClinicAppointmentSummary

        ''' <summary>The telehealth appointments (made type 3, not cancelled) of the clinics scheduled from today on, with their appointments.</summary>
        <OperationContract()>
        Function GetUpcomingTelehealthAppointments(ClinicIDs As List(Of Integer)) As List(Of TelehealthAppointment)

        ''' <summary>The open telehealth appointment requests at the clinics: the reschedule requests or the requests for a new appointment.</summary>
        <OperationContract()>
        Function GetTelehealthAppointmentRequests(ClinicIDs As List(Of Integer), Reschedule As Boolean) As List(Of TelehealthApptRequest)

        ''' <summary>The telehealth appointments at the clinics that participants cancelled.</summary>
        <OperationContract()>
        Function GetTelehealthAppointmentCancellations(ClinicIDs As List(Of Integer)) As List(Of TelehealthApptCancel)

        ''' <summary>Marks the telehealth appointment's update as seen.</summary>
        <OperationContract()>
        Sub UpdateTelehealthAppointmentUpdateStatus(AppointmentID As Integer)

        ''' <summary>The functions performed from FromDate to ToDate (days included; open ends unbounded) at the clinic, or at every clinic of the local agency: count, total and average minutes.</summary>
        <OperationContract()>
        Function GetFunctionalStatistics(FromDate As Date?, ToDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of FunctionalStatistics)

        ''' <summary>Keeps an applied template in the clinic's apply history; returns its ID.</summary>
        <OperationContract()>
        Function ApplyTemplateOnSelectedDates(Applied As TemplateApplied) As Integer

        ''' <summary>The clinic's nutrition education class templates.</summary>
        <OperationContract()>
        Function GetNutritionEducationClassTemplatesByClinicID(ClinicID As Integer) As List(Of NutritionEducationClassTemplate)

        ''' <summary>The calendar entries of a clinic for the appointments export (kinds by bit: 1 appointments, 2 staff events, 4 nutrition education classes).</summary>
        <OperationContract()>
        Function GetAppointmentsForExport(ExportType As Integer, ClinicID As Integer, WicStaffID As Integer?, StartDate As Date, EndDate As Date) As List(Of AppointmentICSExport)

        ''' <summary>The workflow timings stored for an appointment, by start.</summary>
        <OperationContract()>
        Function GetWorkflowTimingsByAppointmentID(AppointmentID As Integer) As List(Of WorkflowTiming)

        ''' <summary>The appointment types of every clinic.</summary>
        <OperationContract()>
        Function GetAllClinicsAppointmentTypes() As List(Of AppointmentType)

        ''' <summary>The workflow report rows of a clinic's (or local agency's) appointments on a date or in a date range.</summary>
        <OperationContract()>
        Function GetWorkFlowReportsByClinicAgencyDate(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of WorkFlowReport)

        ''' <summary>Copies templates from one clinic to another and records the import.</summary>
        <OperationContract()>
        Function ImportAppointmentTemplates(Import As AppointmentTemplateImport) As AppointmentTemplateImport

        ''' <summary>The first available times after a date for appointments rescheduled in mass, with the notices per family.</summary>
        <OperationContract()>
        Function GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID As Integer, SelectedDate As Date, UseSameStaff As Boolean, AppointmentIDs As List(Of Integer)) As RescheduleInMassResult

        ''' <summary>Stores a nutrition education topic; returns its ID.</summary>
        <OperationContract()>
        Function SaveNutritionEducationTopic(Topic As NutritionEducationTopic) As Integer

        ''' <summary>Stores an online nutrition education provider; returns its ID.</summary>
        <OperationContract()>
        Function SaveNutritionEducationProvider(Provider As NutritionalEducationProvider) As Integer

        ''' <summary>Stores the nutrition education contacts (with their refusals); returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveNutritionEducationContacts(Contacts As List(Of NutritionEducationContact)) As List(Of Integer)

        ''' <summary>The appointments using the asset scheduled before StartDate or after EndDate (either may be Nothing); at the clinic LocationID when the context is a clinic.</summary>
        <OperationContract()>
        Function GetAssetDateConflicts(LocationID As Integer, Context As LocationContext, AssetID As Integer, StartDate As Date?, EndDate As Date?) As List(Of AssetEndDateConflictDetails)

    End Interface

End Namespace
