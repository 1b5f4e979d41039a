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
        If criteria IsNot Nothing Then criteria.AppUserCalendarCriteriaDetails = Table(Of AppUserCalendarCriteriaDetail).Where(Function(d) d.AppUserCalendarCriteriaID = criteria.ID)
        Return criteria
    End Function

    Public Function SaveAppUserCalendarCriteriaInformation(Criteria As AppUserCalendarCriteria) As Integer Implements IAppointmentDataService.SaveAppUserCalendarCriteriaInformation
        Table(Of AppUserCalendarCriteria).Save(Criteria)
        CalendarCriteria(Tuple.Create(Criteria.AppUserID, Criteria.ClinicID)) = Criteria
        Return Criteria.ID
    End Function

    Public Function DeleteAppUserCalendarCriteriaDetails(Criteria As AppUserCalendarCriteria) As Integer Implements IAppointmentDataService.DeleteAppUserCalendarCriteriaDetails
        Dim details = Table(Of AppUserCalendarCriteriaDetail).Where(Function(d) d.AppUserCalendarCriteriaID = Criteria.ID)
        details.ForEach(Sub(d) Table(Of AppUserCalendarCriteriaDetail).Remove(d.ID))
        Return details.Count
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

    Public Function GetStaffEventByID(ID As Integer) As StaffEvent Implements IAppointmentDataService.GetStaffEventByID
        Return Table(Of StaffEvent).Find(ID)
    End Function

    ' --- end b8 ---
    ' Food-benefit and M-O operations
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
        Return Table(Of NutritionEducationTopic).All()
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
        Return Table(Of NutritionEducationContact).Find(NutritionEducationContactID)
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
        Return Table(Of NutritionalEducationProvider).All()
    End Function

    ' Appointments, clinic hours and calendar operations
    Public Function GetGenericStaffRoleByID(ID As Integer) As GenericStaffRole Implements IAppointmentDataService.GetGenericStaffRoleByID
        Return Table(Of GenericStaffRole).Find(ID)
    End Function

    Public Function GetAppointmentByID(ID As Integer) As Appointment Implements IAppointmentDataService.GetAppointmentByID
        Return Table(Of Appointment).Find(ID)
    End Function

    Public Function FindFutureFamilyAppointments(StartDate As Date, EndDate As Date, FamilyIDs As List(Of Integer)) As List(Of Appointment) Implements IAppointmentDataService.FindFutureFamilyAppointments
        Return Table(Of Appointment).Where(Function(a) Not a.IsCancelled AndAlso FamilyIDs.Contains(a.FamilyID) AndAlso a.ScheduledDate.Date >= StartDate.Date AndAlso a.ScheduledDate.Date <= EndDate.Date)
    End Function

    Public Function ScheduledAppointmentSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of Appointment) Implements IAppointmentDataService.ScheduledAppointmentSearch
        Return Table(Of Appointment).Where(Function(a) Not a.IsCancelled AndAlso a.ClinicID = Criteria.ClinicID AndAlso a.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso a.ScheduledDate.Date <= Criteria.EndDate.Date)
    End Function

    Public Function GetPastAppointments(Criteria As PastAppointmentSearchCriteria) As List(Of Appointment) Implements IAppointmentDataService.GetPastAppointments
        Return Table(Of Appointment).Where(Function(a) (Criteria.ClinicID = 0 OrElse a.ClinicID = Criteria.ClinicID) AndAlso (Criteria.FamilyID = 0 OrElse a.FamilyID = Criteria.FamilyID) AndAlso
                                               (Criteria.AppointmentStatusIDs Is Nothing OrElse Criteria.AppointmentStatusIDs.Count = 0 OrElse Criteria.AppointmentStatusIDs.Contains(a.AppointmentStatusID)) AndAlso
                                               a.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso a.ScheduledDate.Date <= Criteria.EndDate.Date)
    End Function

    Public Sub CancelAppointments(AppointmentIDs As List(Of Integer), AppointmentCancelReasonID As Integer, MarkCalendarSlotsAsAvailable As Boolean) Implements IAppointmentDataService.CancelAppointments
        For Each appointment In Table(Of Appointment).Where(Function(a) AppointmentIDs.Contains(a.ID))
            appointment.IsCancelled = True
        Next
    End Sub

    Public Function ScheduledNutritionEducationClassSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of NutritionEducationClass) Implements IAppointmentDataService.ScheduledNutritionEducationClassSearch
        Return Table(Of NutritionEducationClass).Where(Function(c) c.ClinicID = Criteria.ClinicID AndAlso c.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso c.ScheduledDate.Date <= Criteria.EndDate.Date)
    End Function

    Public Function GetPastNutritionEducationClasses(Criteria As PastNutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass) Implements IAppointmentDataService.GetPastNutritionEducationClasses
        Return Table(Of NutritionEducationClass).Where(Function(c) (Criteria.ClinicID = 0 OrElse c.ClinicID = Criteria.ClinicID) AndAlso
                                                           c.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso c.ScheduledDate.Date <= Criteria.EndDate.Date AndAlso
                                                           (Criteria.FamilyID = 0 OrElse (c.NutritionEducationClassAttendees IsNot Nothing AndAlso c.NutritionEducationClassAttendees.Any(Function(n) n.FamilyID = Criteria.FamilyID AndAlso
                                                               (Criteria.AppointmentStatusIDs Is Nothing OrElse Criteria.AppointmentStatusIDs.Count = 0 OrElse Criteria.AppointmentStatusIDs.Contains(n.ctNutritionEducationStatusID))))))
    End Function

    Public Function ScheduledStaffEventSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent) Implements IAppointmentDataService.ScheduledStaffEventSearch
        Return Table(Of StaffEvent).Where(Function(s) s.ClinicID = Criteria.ClinicID AndAlso s.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso s.ScheduledDate.Date <= Criteria.EndDate.Date)
    End Function

    Public Function CancelStaffEvents(StaffEventIDs As List(Of Integer)) As Boolean Implements IAppointmentDataService.CancelStaffEvents
        Return StaffEventIDs.Select(Function(id) Table(Of StaffEvent).Remove(id)).ToList().All(Function(removed) removed)
    End Function

    Public Function GetAllAssetsByLocationID(LocationID As Integer, Context As LocationContext) As List(Of Asset) Implements IAppointmentDataService.GetAllAssetsByLocationID
        Select Case Context
            Case LocationContext.Clinic, LocationContext.ClinicLevelContext
                Return Table(Of Asset).Where(Function(a) a.ClinicID = LocationID)
            Case LocationContext.Local, LocationContext.LocalAgency, LocationContext.LocalAgencyLevelContext
                Return Table(Of Asset).Where(Function(a) a.LocalAgencyID = LocationID)
            Case Else
                Return Table(Of Asset).Where(Function(a) a.StateAgencyID = LocationID)
        End Select
    End Function

    Public Function GetAppointmentTypesByClinicID(ClinicID As Integer) As List(Of AppointmentType) Implements IAppointmentDataService.GetAppointmentTypesByClinicID
        Return Table(Of AppointmentType).Where(Function(t) t.ClinicID = ClinicID)
    End Function

    Public Function GetAppointmentTypeByID(ID As Integer) As AppointmentType Implements IAppointmentDataService.GetAppointmentTypeByID
        Return Table(Of AppointmentType).Find(ID)
    End Function

    Public Function GetTimePreferences() As List(Of TimePreference) Implements IAppointmentDataService.GetTimePreferences
        Return Table(Of TimePreference).All()
    End Function

    Public Function GetClinicHoursTemplateByID(ID As Integer) As ClinicHoursTemplate Implements IAppointmentDataService.GetClinicHoursTemplateByID
        Dim template As ClinicHoursTemplate = Table(Of ClinicHoursTemplate).Find(ID)
        If template IsNot Nothing Then template.ClinicHoursTemplateTimeSlots = GetClinicHoursTemplateTimeSlots(ID)
        Return template
    End Function

    Public Function GetClinicHoursTemplatesByClinicID(ClinicID As Integer) As List(Of ClinicHoursTemplate) Implements IAppointmentDataService.GetClinicHoursTemplatesByClinicID
        Return Table(Of ClinicHoursTemplate).Where(Function(t) t.Clinic IsNot Nothing AndAlso t.Clinic.ID = ClinicID)
    End Function

    Public Function GetClinicHoursTemplateTimeSlots(ClinicHoursTemplateID As Integer) As List(Of ClinicHoursTemplateTimeSlot) Implements IAppointmentDataService.GetClinicHoursTemplateTimeSlots
        Return Table(Of ClinicHoursTemplateTimeSlot).Where(Function(s) s.ClinicHoursTemplateID = ClinicHoursTemplateID)
    End Function

    Public Function AddOrUpdateClinicHoursTemplate(Template As ClinicHoursTemplate) As List(Of Integer) Implements IAppointmentDataService.AddOrUpdateClinicHoursTemplate
        Dim slots As List(Of ClinicHoursTemplateTimeSlot) = If(Template.ClinicHoursTemplateTimeSlots, New List(Of ClinicHoursTemplateTimeSlot)())
        Template.ClinicHoursTemplateTimeSlots = Nothing
        Dim ids As New List(Of Integer) From {Table(Of ClinicHoursTemplate).Save(Template)}
        For Each slot In slots
            slot.ClinicHoursTemplateID = Template.ID
            ids.Add(Table(Of ClinicHoursTemplateTimeSlot).Save(slot))
        Next
        For Each stale In GetClinicHoursTemplateTimeSlots(Template.ID).Where(Function(s) Not ids.Skip(1).Contains(s.ID))
            Table(Of ClinicHoursTemplateTimeSlot).Remove(stale.ID)
        Next
        Return ids
    End Function

    Public Function GetAssetTemplateByID(ID As Integer) As AssetTemplate Implements IAppointmentDataService.GetAssetTemplateByID
        Return Table(Of AssetTemplate).Find(ID)
    End Function

    Public Function GetAssetTemplatesByClinicID(ClinicID As Integer) As List(Of AssetTemplate) Implements IAppointmentDataService.GetAssetTemplatesByClinicID
        Return Table(Of AssetTemplate).Where(Function(t) t.ClinicID = ClinicID)
    End Function

    Public Sub UpdateAppointmentCommentThreadID(AppointmentID As Integer, CommentThreadID As Integer) Implements IAppointmentDataService.UpdateAppointmentCommentThreadID
        Dim appointment As Appointment = Table(Of Appointment).Find(AppointmentID)
        If appointment IsNot Nothing Then appointment.CommentThreadID = CommentThreadID
    End Sub

    Public Function SaveAppointments(Appointments As List(Of Appointment)) As List(Of Integer) Implements IAppointmentDataService.SaveAppointments
        Return Appointments.Select(Function(a) Table(Of Appointment).Save(a)).ToList()
    End Function

    Public Function GetNutritionEducationClass(ID As Integer) As NutritionEducationClass Implements IAppointmentDataService.GetNutritionEducationClass
        Return Table(Of NutritionEducationClass).Find(ID)
    End Function

    Public Function SaveNutritionEducationClassAttendees(Attendees As List(Of NutritionEducationClassAttendee)) As Boolean Implements IAppointmentDataService.SaveNutritionEducationClassAttendees
        For Each attendee In Attendees
            Dim cls As NutritionEducationClass = Table(Of NutritionEducationClass).Find(attendee.NutritionEducationClassID)
            If cls Is Nothing Then Return False
            If cls.NutritionEducationClassAttendees Is Nothing Then cls.NutritionEducationClassAttendees = New List(Of NutritionEducationClassAttendee)()
            Table(Of NutritionEducationClassAttendee).Save(attendee)
            cls.NutritionEducationClassAttendees.RemoveAll(Function(a) a.ID = attendee.ID)
            cls.NutritionEducationClassAttendees.Add(attendee)
        Next
        Return True
    End Function

    Public Function CancelNutritionEducationClassForFamily(FamilyID As Integer, IndividualID As Integer?, NutritionEducationClassID As Integer) As Boolean Implements IAppointmentDataService.CancelNutritionEducationClassForFamily
        For Each cls In Table(Of NutritionEducationClass).Where(Function(c) If(NutritionEducationClassID = 0, c.ScheduledDate.Date >= Date.Today, c.ID = NutritionEducationClassID) AndAlso c.NutritionEducationClassAttendees IsNot Nothing)
            For Each attendee In cls.NutritionEducationClassAttendees.Where(Function(a) a.FamilyID = FamilyID AndAlso (Not IndividualID.HasValue OrElse a.IndividualID = IndividualID.Value))
                attendee.ctNutritionEducationStatusID = AppointmentModule.NutritionEducationClassAttendeeStatus.CancelledAttendee
            Next
        Next
        Return True
    End Function

    Public Function UpdateNutritionEducationClassMode(NutritionEducationClassID As Integer, Mode As AppointmentModule.NutritionEducationClassMode) As NutritionEducationClass Implements IAppointmentDataService.UpdateNutritionEducationClassMode
        Dim cls As NutritionEducationClass = Table(Of NutritionEducationClass).Find(NutritionEducationClassID)
        If cls IsNot Nothing Then cls.ctNutritionEducationClassModeID = Mode
        Return cls
    End Function

    Public Function GetClinicRoomsByClinicID(ClinicID As Integer) As List(Of ClinicRoom) Implements IAppointmentDataService.GetClinicRoomsByClinicID
        Return Table(Of ClinicRoom).Where(Function(r) r.ClinicID = ClinicID)
    End Function

    Public Function GetClinicRoomByID(ID As Integer) As ClinicRoom Implements IAppointmentDataService.GetClinicRoomByID
        Return Table(Of ClinicRoom).Find(ID)
    End Function

    Public Function GetClinicRoomsWithDetails(ClinicID As Integer, StartTime As Date, EndTime As Date) As List(Of ClinicRoom) Implements IAppointmentDataService.GetClinicRoomsWithDetails
        Return Table(Of ClinicRoom).Where(Function(r) r.ClinicID = ClinicID).
            Select(Function(r) New ClinicRoom With {.ID = r.ID, .ClinicID = r.ClinicID, .ClinicRoomName = r.ClinicRoomName,
                       .ClinicRoomDetails = If(r.ClinicRoomDetails, New List(Of ClinicRoom.ClinicRoomDetail)()).Where(Function(d) d.AppointmentTime >= StartTime AndAlso d.AppointmentTime <= EndTime).ToList()}).ToList()
    End Function

    Public Function AddOrUpdateAppointments(Appointments As List(Of Appointment), MarkCalendarSlotsAsAvailable As Boolean, MarkAssetSlotsAsAvailable As Boolean) As List(Of Integer) Implements IAppointmentDataService.AddOrUpdateAppointments
        Dim conflicts As New List(Of Integer)
        For Each appointment In Appointments
            Dim candidate As Appointment = appointment
            Dim overlaps As Boolean = Table(Of Appointment).Where(Function(a) a.ID <> candidate.ID AndAlso Not a.IsCancelled AndAlso a.ClinicID = candidate.ClinicID AndAlso
                                                                       a.ScheduledDate.Date = candidate.ScheduledDate.Date AndAlso candidate.WICStaffID.HasValue AndAlso Nullable.Equals(a.WICStaffID, candidate.WICStaffID) AndAlso
                                                                       a.ScheduledStartTime < candidate.ScheduledEndTime AndAlso candidate.ScheduledStartTime < a.ScheduledEndTime).Any()
            If overlaps Then conflicts.Add(candidate.ID) Else Table(Of Appointment).Save(candidate)
        Next
        Return conflicts
    End Function

    Public Function GetNavPagesByAppointmentType(AppointmentTypeID As Integer) As List(Of NavPagesByAppointmentType) Implements IAppointmentDataService.GetNavPagesByAppointmentType
        Dim used = Table(Of NavPagesByAppointmentType).Where(Function(l) l.AppointmentTypeID = AppointmentTypeID).Select(Function(l) l.NavPageID).ToList()
        Return Table(Of NavPage).All().Select(Function(p) New NavPagesByAppointmentType With {
            .AppointmentTypeID = AppointmentTypeID, .NavPageID = p.ID, .NavPageName = p.LinkText, .Selected = used.Contains(p.ID)}).ToList()
    End Function

    Public Sub SaveNavPagesByAppointmentType(AppointmentTypeID As Integer, NavPageIDs As List(Of Integer)) Implements IAppointmentDataService.SaveNavPagesByAppointmentType
        For Each link In Table(Of NavPagesByAppointmentType).Where(Function(l) l.AppointmentTypeID = AppointmentTypeID)
            Table(Of NavPagesByAppointmentType).Remove(link.ID)
        Next
        For Each navPageID In NavPageIDs
            Table(Of NavPagesByAppointmentType).Save(New NavPagesByAppointmentType With {.AppointmentTypeID = AppointmentTypeID, .NavPageID = navPageID, .Selected = True})
        Next
    End Sub

    Public Function SaveAssetTemplate(Template As AssetTemplate) As Integer Implements IAppointmentDataService.SaveAssetTemplate
        Return Table(Of AssetTemplate).Save(Template)
    End Function

    Public Function SaveAsset(Asset As Asset) As Integer Implements IAppointmentDataService.SaveAsset
        Return Table(Of Asset).Save(Asset)
    End Function

    Public Function AddOrUpdateAppointmentSlotTemplate(Template As AppointmentSlotTemplate) As Integer Implements IAppointmentDataService.AddOrUpdateAppointmentSlotTemplate
        Return Table(Of AppointmentSlotTemplate).Save(Template)
    End Function

    Public Function GetAppointmentSlotTemplateByID(ID As Integer) As AppointmentSlotTemplate Implements IAppointmentDataService.GetAppointmentSlotTemplateByID
        Return Table(Of AppointmentSlotTemplate).Find(ID)
    End Function

    Public Function GetAppointmentSlotTemplatesByClinicID(ClinicID As Integer) As List(Of AppointmentSlotTemplate) Implements IAppointmentDataService.GetAppointmentSlotTemplatesByClinicID
        Return Table(Of AppointmentSlotTemplate).Where(Function(t) t.Clinic IsNot Nothing AndAlso t.Clinic.ID = ClinicID)
    End Function

    Public Function GetHolidaysByLocationID(LocationID As Integer, Context As LocationContext) As List(Of Holiday) Implements IAppointmentDataService.GetHolidaysByLocationID
        Select Case Context
            Case LocationContext.Clinic, LocationContext.ClinicLevelContext
                Return Holidays.Where(Function(h) h.ClinicID = LocationID).OrderBy(Function(h) h.HolidayDate).ToList()
            Case LocationContext.Local, LocationContext.LocalAgency, LocationContext.LocalAgencyLevelContext
                Return Holidays.Where(Function(h) h.LocalAgencyID = LocationID).OrderBy(Function(h) h.HolidayDate).ToList()
            Case Else
                Return Holidays.Where(Function(h) h.StateAgencyID = LocationID).OrderBy(Function(h) h.HolidayDate).ToList()
        End Select
    End Function

    Public Function GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID As Integer) As List(Of AppointmentTemplateImport) Implements IAppointmentDataService.GetAppointmentTemplateImportsByDestinationClinicID
        Return Table(Of AppointmentTemplateImport).Where(Function(t) t.DestinationClinic IsNot Nothing AndAlso t.DestinationClinic.ID = DestinationClinicID)
    End Function

    ''' <summary>Stores a nutrition education topic; returns its ID.</summary>
    Public Function SaveNutritionEducationTopic(Topic As NutritionEducationTopic) As Integer Implements IAppointmentDataService.SaveNutritionEducationTopic
        Return Table(Of NutritionEducationTopic).Save(Topic)
    End Function

    ''' <summary>Stores an online nutrition education provider; returns its ID.</summary>
    Public Function SaveNutritionEducationProvider(Provider As NutritionalEducationProvider) As Integer Implements IAppointmentDataService.SaveNutritionEducationProvider
        Return Table(Of NutritionalEducationProvider).Save(Provider)
    End Function

    ''' <summary>Stores the nutrition education contacts (with their refusals); returns their IDs in order.</summary>
    Public Function SaveNutritionEducationContacts(Contacts As List(Of NutritionEducationContact)) As List(Of Integer) Implements IAppointmentDataService.SaveNutritionEducationContacts
        Return Contacts.Select(Function(c) Table(Of NutritionEducationContact).Save(c)).ToList()
    End Function

    Public Function GetWorkflowTimingsByAppointmentID(AppointmentID As Integer) As List(Of WorkflowTiming) Implements IAppointmentDataService.GetWorkflowTimingsByAppointmentID
        Return Table(Of WorkflowTiming).Where(Function(w) w.AppointmentID = AppointmentID).OrderBy(Function(w) w.NavPageStartDateTime).ToList()
    End Function

    Public Function GetAllClinicsAppointmentTypes() As List(Of AppointmentType) Implements IAppointmentDataService.GetAllClinicsAppointmentTypes
        Return Table(Of AppointmentType).All()
    End Function

    ''' <summary>
    ''' The stored appointments of the clinic (or of the local agency's clinics) on the date or in
    ''' the range that have workflow timings: check-in is the first start, check-out the last end,
    ''' service the seconds inside the functions and wait the rest.
    ''' </summary>
    Public Function GetWorkFlowReportsByClinicAgencyDate(SelectedDate As Date?, StartDate As Date?, EndDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of WorkFlowReport) Implements IAppointmentDataService.GetWorkFlowReportsByClinicAgencyDate
        Dim first As Date = If(SelectedDate, If(StartDate, Date.MinValue)).Date
        Dim last As Date = If(SelectedDate, If(EndDate, Date.MaxValue.Date)).Date
        Dim clinicIDs As List(Of Integer)
        If ClinicID.HasValue Then
            clinicIDs = New List(Of Integer) From {ClinicID.Value}
        Else
            clinicIDs = Table(Of Clinic).Where(Function(c) Not LocalAgencyID.HasValue OrElse c.LocalAgencyID = LocalAgencyID.Value).Select(Function(c) c.ID).ToList()
        End If
        Dim rows As New List(Of WorkFlowReport)
        For Each a In Table(Of Appointment).Where(Function(x) clinicIDs.Contains(x.ClinicID) AndAlso x.ScheduledDate.Date >= first AndAlso x.ScheduledDate.Date <= last)
            Dim timings = GetWorkflowTimingsByAppointmentID(a.ID)
            If timings.Count = 0 Then Continue For
            Dim checkIn = timings.Min(Function(w) w.NavPageStartDateTime)
            Dim checkOut = timings.Max(Function(w) w.NavPageEndDateTime)
            Dim service = CLng(timings.Sum(Function(w) (w.NavPageEndDateTime - w.NavPageStartDateTime).TotalSeconds))
            Dim person = If(a.Individual, Table(Of Individual).Find(a.IndividualID))
            rows.Add(New WorkFlowReport With {.AppointmentID = a.ID, .AppointmentTypeID = a.AppointmentTypeID,
                     .IndividualName = If(person Is Nothing, Nothing, person.FullName),
                     .FamilyName = If(person Is Nothing, Nothing, person.LastName),
                     .StartTime = checkIn, .CheckInDateTime = checkIn, .CheckOutDateTime = checkOut,
                     .TotalServiceTime = service, .TotalWaitTime = Math.Max(0L, CLng((checkOut - checkIn).TotalSeconds) - service)})
        Next
        Return rows
    End Function

End Class
