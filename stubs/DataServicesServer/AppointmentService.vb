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
        Return LinkedAppointments(Function(a) AppointmentIDs.Contains(a.ID))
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

    ' Food-benefit and M-O operations
    Public Function GetTemplateApplieds(CurrentClinicID As Integer) As List(Of TemplateApplied) Implements IAppointmentDataService.GetTemplateApplieds
        Return Table(Of TemplateApplied).Where(Function(t) t.ClinicID = CurrentClinicID)
    End Function

    Public Function CheckIfWeCanApplyTemplateOnSelectedDates(CurrentClinicID As Integer, TemplateType As AppointmentModule.TemplateType, DurationType As AppointmentModule.AppointmentTemplateDurationType, TemplateID As Integer, StartDate As Date, EndDate As Date, SelectedDates As List(Of Date), IsPreview As Boolean) As List(Of MasterCalendarConflict) Implements IAppointmentDataService.CheckIfWeCanApplyTemplateOnSelectedDates
        Dim conflicts As New List(Of MasterCalendarConflict)
        For Each selectedDate As Date In If(SelectedDates, New List(Of Date)())
            Dim calendarDate As Date = selectedDate.Date
            Dim appointments = LinkedAppointments(Function(a) Not a.IsCancelled AndAlso a.ClinicID = CurrentClinicID AndAlso a.ScheduledDate.Date = calendarDate)
            Dim classes = Table(Of NutritionEducationClass).Where(Function(c) c.ClinicID = CurrentClinicID AndAlso c.ScheduledDate.Date = calendarDate AndAlso
                                                                    c.ctNutritionEducationClassModeID <> AppointmentModule.NutritionEducationClassMode.Canceled)
            conflicts.Add(New MasterCalendarConflict With {.CalendarDate = calendarDate,
                          .Appointments = appointments, .AppointmentsCount = appointments.Count,
                          .Classes = classes, .ClassesCount = classes.Count,
                          .HasConflicts = appointments.Count > 0 OrElse classes.Count > 0})
        Next
        Return conflicts
    End Function

    Public Function GetMasterCalendarDayClinicHoursForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayClinicHour))) Implements IAppointmentDataService.GetMasterCalendarDayClinicHoursForSelectedDates
        ' For each selected date, the rows of the clinic's calendar day of that date (none when it has no day).
        Return SelectedDates.Select(Function(d)
                                        Dim dayIDs = Table(Of MasterCalendarDay).Where(Function(m) m.ClinicID = ID AndAlso m.ScheduledDate.Date = d.Date).Select(Function(m) m.ID).ToList()
                                        Return Tuple.Create(d, Table(Of MasterCalendarDayClinicHour).Where(Function(r) dayIDs.Contains(r.MasterCalendarDayID)))
                                    End Function).ToList()
    End Function

    Public Function GetNutritionEducationTopicByID(ID As Integer) As NutritionEducationTopic Implements IAppointmentDataService.GetNutritionEducationTopicByID
        Return Table(Of NutritionEducationTopic).Find(ID)
    End Function

    Public Function GetNutritionEducationTopics() As IList(Of NutritionEducationTopic) Implements IAppointmentDataService.GetNutritionEducationTopics
        Return Table(Of NutritionEducationTopic).All()
    End Function

    Public Function SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee)) As Boolean Implements IAppointmentDataService.SaveOrUpdateNutritionEducationClassAttendee
        For Each attendee In NutritionEducationClassAttendeeList
            Table(Of NutritionEducationClassAttendee).Save(attendee)
        Next
        Return True
    End Function

    Public Function UpdateNutritionEducationClass(ID As Integer, ClassMode As Integer) As NutritionEducationClass Implements IAppointmentDataService.UpdateNutritionEducationClass
        Dim nutritionClass As NutritionEducationClass = Table(Of NutritionEducationClass).Find(ID)
        If nutritionClass Is Nothing Then Return Nothing
        nutritionClass.ctNutritionEducationClassModeID = ClassMode
        Table(Of NutritionEducationClass).Save(nutritionClass)
        Return nutritionClass
    End Function

    Public Function IsNutritionEducationClassScheduledForFamily(ID As Integer) As Boolean Implements IAppointmentDataService.IsNutritionEducationClassScheduledForFamily
        ' A member of the family (ID) is an attendee of a class that is still to come.
        Dim classIDs = Table(Of NutritionEducationClassAttendee).Where(Function(a) a.FamilyID = ID).Select(Function(a) a.NutritionEducationClassID).ToList()
        Return Table(Of NutritionEducationClass).Where(Function(c) classIDs.Contains(c.ID) AndAlso c.ScheduledDate.Date >= Date.Today).Any()
    End Function

    Public Function GetMasterCalendarDayAssetsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarDayAsset))) Implements IAppointmentDataService.GetMasterCalendarDayAssetsForSelectedDates
        ' For each selected date, the rows of the clinic's calendar day of that date (none when it has no day).
        Return SelectedDates.Select(Function(d)
                                        Dim dayIDs = Table(Of MasterCalendarDay).Where(Function(m) m.ClinicID = ID AndAlso m.ScheduledDate.Date = d.Date).Select(Function(m) m.ID).ToList()
                                        Return Tuple.Create(d, Table(Of MasterCalendarDayAsset).Where(Function(r) dayIDs.Contains(r.MasterCalendarDayID)))
                                    End Function).ToList()
    End Function

    Public Function GetMasterCalendarSlotsForSelectedDates(ID As Integer, SelectedDates As List(Of Date)) As List(Of Tuple(Of Date, List(Of MasterCalendarSlot))) Implements IAppointmentDataService.GetMasterCalendarSlotsForSelectedDates
        ' For each selected date, the clinic's slots of its calendar day of that date, in start-time order.
        Return SelectedDates.Select(Function(d) Tuple.Create(d.Date, Table(Of MasterCalendarSlot).Where(Function(s) s.MasterCalendarDay IsNot Nothing AndAlso s.MasterCalendarDay.ClinicID = ID AndAlso
                                                                                                          s.MasterCalendarDay.ScheduledDate.Date = d.Date).
                                                                      OrderBy(Function(s) s.StartTime).ToList())).ToList()
    End Function

    Public Function GetNutritionEducationContact(NutritionEducationContactID As Integer) As NutritionEducationContact Implements IAppointmentDataService.GetNutritionEducationContact
        Return Table(Of NutritionEducationContact).Find(NutritionEducationContactID)
    End Function

    Public Function GetNutritionEducationContactByIndividualAndDate(IndividualListIds As List(Of Integer), ContactDate As Date, R As String) As List(Of NutritionEducationContact) Implements IAppointmentDataService.GetNutritionEducationContactByIndividualAndDate
        ' The individuals' contacts of that day; R ("R") asks for those holding refusals or class details (the refusal page's
        ' "already refused or took a class today" checks).
        Return Table(Of NutritionEducationContact).Where(Function(c) IndividualListIds.Contains(c.IndividualID) AndAlso c.ContactDate.Date = ContactDate.Date AndAlso
            (R <> "R" OrElse (c.NutritionEducationContactRefusals IsNot Nothing AndAlso c.NutritionEducationContactRefusals.Count > 0) OrElse
             (c.NutritionEducationContactDetails IsNot Nothing AndAlso c.NutritionEducationContactDetails.Count > 0)))
    End Function

    Public Function GetAllNTEAlgorithms() As List(Of NTEAlgorithm) Implements IAppointmentDataService.GetAllNTEAlgorithms
        Return Table(Of NTEAlgorithm).All()
    End Function

    Public Function SaveOrUpdateNutritionEducationContactDetail(ObjNutritionEducationContactDetail As NutritionEducationContactDetail, ContactDetailID As Integer) As Integer Implements IAppointmentDataService.SaveOrUpdateNutritionEducationContactDetail
        ' ContactDetailID, when not 0, is the detail being updated.
        If ContactDetailID <> 0 Then ObjNutritionEducationContactDetail.ID = ContactDetailID
        Return Table(Of NutritionEducationContactDetail).Save(ObjNutritionEducationContactDetail)
    End Function

    Public Function GetNutritionEducationProviders() As List(Of NutritionalEducationProvider) Implements IAppointmentDataService.GetNutritionEducationProviders
        Return Table(Of NutritionalEducationProvider).All()
    End Function

    ' Appointments, clinic hours and calendar operations
    Public Function GetGenericStaffRoleByID(ID As Integer) As GenericStaffRole Implements IAppointmentDataService.GetGenericStaffRoleByID
        Return Table(Of GenericStaffRole).Find(ID)
    End Function

    Public Function GetAppointmentByID(ID As Integer) As Appointment Implements IAppointmentDataService.GetAppointmentByID
        Return LinkAppointment(Table(Of Appointment).Find(ID))
    End Function

    Public Function FindFutureFamilyAppointments(StartDate As Date, EndDate As Date, FamilyIDs As List(Of Integer)) As List(Of Appointment) Implements IAppointmentDataService.FindFutureFamilyAppointments
        Return LinkedAppointments(Function(a) Not a.IsCancelled AndAlso FamilyIDs.Contains(a.FamilyID) AndAlso a.ScheduledDate.Date >= StartDate.Date AndAlso a.ScheduledDate.Date <= EndDate.Date)
    End Function

    Public Function ScheduledAppointmentSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of Appointment) Implements IAppointmentDataService.ScheduledAppointmentSearch
        Return LinkedAppointments(Function(a) Not a.IsCancelled AndAlso a.ClinicID = Criteria.ClinicID AndAlso a.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso a.ScheduledDate.Date <= Criteria.EndDate.Date)
    End Function

    Public Function GetPastAppointments(Criteria As PastAppointmentSearchCriteria) As List(Of Appointment) Implements IAppointmentDataService.GetPastAppointments
        Return LinkedAppointments(Function(a) (Criteria.ClinicID = 0 OrElse a.ClinicID = Criteria.ClinicID) AndAlso (Criteria.FamilyID = 0 OrElse a.FamilyID = Criteria.FamilyID) AndAlso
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
        Return Table(Of StaffEvent).Where(Function(s) s.ClinicID.GetValueOrDefault() = Criteria.ClinicID AndAlso s.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso s.ScheduledDate.Date <= Criteria.EndDate.Date)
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
        ' All or none: the batch is saved only when none of its appointments overlaps a booked one or another of the batch;
        ' each that does is answered with -1, which the screens read as a concurrency conflict.
        Dim conflicts As New List(Of Integer)
        Dim booked As List(Of Appointment) = Table(Of Appointment).Where(Function(a) Not a.IsCancelled)
        For Each appointment In Appointments
            Dim candidate As Appointment = appointment
            Dim overlaps As Boolean = booked.Any(Function(a) Not ReferenceEquals(a, candidate) AndAlso (a.ID = 0 OrElse a.ID <> candidate.ID) AndAlso a.ClinicID = candidate.ClinicID AndAlso
                                                     a.ScheduledDate.Date = candidate.ScheduledDate.Date AndAlso candidate.WICStaffID.HasValue AndAlso Nullable.Equals(a.WICStaffID, candidate.WICStaffID) AndAlso
                                                     a.ScheduledStartTime < candidate.ScheduledEndTime AndAlso candidate.ScheduledStartTime < a.ScheduledEndTime)
            If overlaps Then
                conflicts.Add(-1)
            ElseIf Not candidate.IsCancelled Then
                booked.Add(candidate)
            End If
        Next
        If conflicts.Count = 0 Then Appointments.ForEach(Sub(a) Table(Of Appointment).Save(a))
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

    Public Sub DeleteAsset(ID As Integer) Implements IAppointmentDataService.DeleteAsset
        Table(Of Asset).Remove(ID)
    End Sub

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
                Return Holidays.Where(Function(h) h.ClinicID.GetValueOrDefault() = LocationID).OrderBy(Function(h) h.HolidayDate).ToList()
            Case LocationContext.Local, LocationContext.LocalAgency, LocationContext.LocalAgencyLevelContext
                Return Holidays.Where(Function(h) h.LocalAgencyID.GetValueOrDefault() = LocationID).OrderBy(Function(h) h.HolidayDate).ToList()
            Case Else
                ' The state's own holidays: rows of no clinic and no local agency.
                Return Holidays.Where(Function(h) h.StateAgencyID = LocationID AndAlso Not h.ClinicID.HasValue AndAlso Not h.LocalAgencyID.HasValue).OrderBy(Function(h) h.HolidayDate).ToList()
        End Select
    End Function

    Public Function GetAppointmentTemplateImportsByDestinationClinicID(DestinationClinicID As Integer) As List(Of AppointmentTemplateImport) Implements IAppointmentDataService.GetAppointmentTemplateImportsByDestinationClinicID
        Return Table(Of AppointmentTemplateImport).Where(Function(t) t.DestinationClinic IsNot Nothing AndAlso t.DestinationClinic.ID = DestinationClinicID)
    End Function

    Public Function StaffEventSearchByLocation(Criteria As ScheduledStaffEventSearchCriteria) As List(Of StaffEvent) Implements IAppointmentDataService.StaffEventSearchByLocation
        Return Table(Of StaffEvent).Where(Function(s) s.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso s.ScheduledDate.Date <= Criteria.EndDate.Date AndAlso
                                              If(Criteria.ClinicID > 0, Nullable.Equals(s.ClinicID, Criteria.ClinicID),
                                                 If(Criteria.LocalAgencyID.HasValue, Nullable.Equals(s.LocalAgencyID, Criteria.LocalAgencyID),
                                                    Not Criteria.StateAgencyID.HasValue OrElse Nullable.Equals(s.StateAgencyID, Criteria.StateAgencyID))) AndAlso
                                              (String.IsNullOrEmpty(Criteria.Title) OrElse
                                               If(Criteria.IsTitleExact, String.Equals(s.Title, Criteria.Title, StringComparison.OrdinalIgnoreCase),
                                                  s.Title IsNot Nothing AndAlso s.Title.IndexOf(Criteria.Title, StringComparison.OrdinalIgnoreCase) >= 0)))
    End Function

    Public Function VendorTrainingAppointmentSearch(Criteria As ScheduledVendorTrainingEventSearchCriteria) As List(Of StaffEvent) Implements IAppointmentDataService.VendorTrainingAppointmentSearch
        Dim events = Table(Of StaffEvent).Where(Function(s) s.ctTrainingEventTypeID.HasValue AndAlso s.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso
                                                    (Criteria.EndDate = Date.MinValue OrElse s.ScheduledDate.Date <= Criteria.EndDate.Date) AndAlso
                                                    (Criteria.ClinicID = 0 OrElse Nullable.Equals(s.ClinicID, Criteria.ClinicID)) AndAlso
                                                    (Not Criteria.LocalAgencyID.HasValue OrElse Nullable.Equals(s.LocalAgencyID, Criteria.LocalAgencyID)) AndAlso
                                                    (Not Criteria.StateAgencyID.HasValue OrElse Nullable.Equals(s.StateAgencyID, Criteria.StateAgencyID)) AndAlso
                                                    (Not Criteria.TrainingTypeID.HasValue OrElse Nullable.Equals(s.ctTrainingEventTypeID, Criteria.TrainingTypeID)))
        events.ForEach(Sub(s) s.VendorTrainingEventHistories = GetVendorTrainingEventHistoryForEvent(s.ID))
        Return events.Where(Function(s) Not Criteria.VendorID.HasValue OrElse s.VendorTrainingEventHistories.Any(Function(h) h.VendorID = Criteria.VendorID.Value)).ToList()
    End Function

    Public Function StaffTrainingAppointmentSearch(Criteria As ScheduledStaffTrainingEventSearchCriteria) As List(Of StaffEvent) Implements IAppointmentDataService.StaffTrainingAppointmentSearch
        Return Table(Of StaffEvent).Where(Function(s) s.StaffTrainingTypeID > 0 AndAlso s.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso s.ScheduledDate.Date <= Criteria.EndDate.Date AndAlso
                                              (Criteria.ClinicIDs Is Nothing OrElse Criteria.ClinicIDs.Count = 0 OrElse (s.ClinicID.HasValue AndAlso Criteria.ClinicIDs.Contains(s.ClinicID.Value))) AndAlso
                                              (Not Criteria.StaffTrainingTypeID.HasValue OrElse s.StaffTrainingTypeID = Criteria.StaffTrainingTypeID.Value))
    End Function

    Public Function GetFutureOpenVendorTrainingEvents(VendorIDs As List(Of Integer)) As List(Of StaffEvent) Implements IAppointmentDataService.GetFutureOpenVendorTrainingEvents
        Dim events = Table(Of StaffEvent).Where(Function(s) s.ctTrainingEventTypeID.HasValue AndAlso s.ScheduledDate.Date >= Date.Today AndAlso
                                                    GetVendorTrainingEventHistoryForEvent(s.ID).Where(Function(h) h.Registered).Count() < s.Capacity + s.OverbookingCapacity)
        events.ForEach(Sub(s) s.VendorTrainingEventHistories = GetVendorTrainingEventHistoryForEvent(s.ID).Where(Function(h) VendorIDs Is Nothing OrElse VendorIDs.Count = 0 OrElse VendorIDs.Contains(h.VendorID)).ToList())
        Return events
    End Function

    Public Function SaveVendorTrainingEventHistory(History As VendorTrainingEventHistory) As Integer Implements IAppointmentDataService.SaveVendorTrainingEventHistory
        Return Table(Of VendorTrainingEventHistory).Save(History)
    End Function

    Public Function GetAvailableWICStaffForStaffEvent(Criteria As StaffEventWICStaffSearchCriteria) As List(Of StaffEventWICStaffSearchResult) Implements IAppointmentDataService.GetAvailableWICStaffForStaffEvent
        Dim matches = Function(value As String, wanted As String, exact As Boolean) String.IsNullOrEmpty(wanted) OrElse
            If(exact, String.Equals(value, wanted, StringComparison.OrdinalIgnoreCase), If(value, "").StartsWith(wanted, StringComparison.OrdinalIgnoreCase))
        Return Table(Of WICStaff).Where(Function(s) s.IsActive AndAlso matches(s.FirstName, Criteria.StaffFirstName, Criteria.IsFirstNameExact) AndAlso
                                            matches(s.LastName, Criteria.StaffLastName, Criteria.IsLastNameExact) AndAlso
                                            (If(Criteria.LocationContext = LocationContext.Clinic, s.Clinic IsNot Nothing AndAlso If(Criteria.ClinicIDs, New List(Of Integer)).Contains(s.Clinic.ID),
                                                If(Criteria.LocationContext = LocationContext.LocalAgency, s.Clinic IsNot Nothing AndAlso If(Criteria.LocalAgencyIDs, New List(Of Integer)).Contains(s.Clinic.LocalAgencyID), True)))).
            Select(Function(s) New StaffEventWICStaffSearchResult With {.WICStaff = s}).ToList()
    End Function

    Public Function SearchAppointmentsForAvailability(Criteria As AppointmentAvailabilitySearchCriteria) As List(Of MasterCalendarDay) Implements IAppointmentDataService.SearchAppointmentsForAvailability
        Dim typeIDs = If(Criteria.AppointmentTypeSearchFilters, New List(Of AppointmentTypeSearchFilter)).Select(Function(f) f.AppointmentTypeID).ToList()
        Dim slots = Table(Of MasterCalendarSlot).Where(Function(s) s.MasterCalendarDay IsNot Nothing AndAlso s.MasterCalendarDay.ClinicID = Criteria.ClinicID AndAlso
            (Not Criteria.StartDate.HasValue OrElse s.MasterCalendarDay.ScheduledDate.Date >= Criteria.StartDate.Value.Date) AndAlso
            (Not Criteria.EndDate.HasValue OrElse s.MasterCalendarDay.ScheduledDate.Date <= Criteria.EndDate.Value.Date) AndAlso
            (Criteria.SelectedDays Is Nothing OrElse Criteria.SelectedDays.Count = 0 OrElse Criteria.SelectedDays.Contains(CInt(s.MasterCalendarDay.ScheduledDate.DayOfWeek))) AndAlso
            (Criteria.IncludeOverbookingSlots OrElse Not s.IsOverbooking) AndAlso
            (Criteria.WICStaffID = 0 OrElse Nullable.Equals(s.WICStaffID, Criteria.WICStaffID)) AndAlso
            (Criteria.GenericStaffID = 0 OrElse Nullable.Equals(s.GenericStaffRoleID, Criteria.GenericStaffID)) AndAlso
            (Criteria.LanguageSpokenID = 0 OrElse (s.Languages IsNot Nothing AndAlso s.Languages.Any(Function(l) l.lkLanguageSpokenID = Criteria.LanguageSpokenID))) AndAlso
            (typeIDs.Count = 0 OrElse (s.AppointmentTypes IsNot Nothing AndAlso s.AppointmentTypes.Any(Function(t) typeIDs.Contains(t.AppointmentTypeID)))) AndAlso
            (s.AvailabilityBits Is Nothing OrElse s.AvailabilityBits.Any(Function(b) b = 0)))
        Return slots.GroupBy(Function(s) s.MasterCalendarDay.ScheduledDate.Date).OrderBy(Function(g) g.Key).
            Select(Function(g) New MasterCalendarDay With {.ClinicID = Criteria.ClinicID, .ScheduledDate = g.Key, .MasterCalendarSlots = g.ToList(),
                                                          .Appointments = g.SelectMany(Function(s) If(s.Appointments, New List(Of Appointment))).Select(AddressOf LinkAppointment).ToList()}).ToList()
    End Function

    Public Function SearchNutritionEducationClassAvailability(Criteria As NutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass) Implements IAppointmentDataService.SearchNutritionEducationClassAvailability
        ' Class modes: 1 opened, 2 partially conducted, 3 complete, 4 cancelled; attendee status 6 is postponed/cancelled.
        Return Table(Of NutritionEducationClass).Where(Function(c) c.ClinicID = Criteria.ClinicID AndAlso c.IsActive AndAlso
            c.ScheduledDate.Date >= Criteria.StartDate.Date AndAlso (Criteria.EndDate = Date.MinValue OrElse c.ScheduledDate.Date <= Criteria.EndDate.Date) AndAlso
            c.ctNutritionEducationClassModeID <> AppointmentModule.NutritionEducationClassMode.Canceled AndAlso Not (Criteria.NotFetchClosedClass AndAlso c.ctNutritionEducationClassModeID = AppointmentModule.NutritionEducationClassMode.Complete) AndAlso
            (Criteria.SelectedDays Is Nothing OrElse Criteria.SelectedDays.Count = 0 OrElse Criteria.SelectedDays.Contains(CInt(c.ScheduledDate.DayOfWeek))) AndAlso
            (Criteria.EducationTopicIDs Is Nothing OrElse Criteria.EducationTopicIDs.Count = 0 OrElse Criteria.EducationTopicIDs.Contains(c.TopicID)) AndAlso
            (Not Criteria.WICStaffID.HasValue OrElse Criteria.WICStaffID.Value = 0 OrElse Nullable.Equals(c.WICStaffID, Criteria.WICStaffID)) AndAlso
            If(c.NutritionEducationClassAttendees, New List(Of NutritionEducationClassAttendee)).Where(Function(a) a.ctNutritionEducationStatusID <> AppointmentModule.NutritionEducationStatus.PostponedCancelled).Count() <
                If(Criteria.IncludeOverbookingSlots, Math.Max(c.MaximumCapacity, c.Capacity), c.Capacity)).
            OrderBy(Function(c) c.ScheduledDate).ThenBy(Function(c) c.ScheduledStartTime).ToList()
    End Function

    Public Function GetClinicHoursOfOperation(ClinicID As Integer, StartDate As Date, EndDate As Date) As List(Of ClinicHoursOfOperation) Implements IAppointmentDataService.GetClinicHoursOfOperation
        Return Table(Of ClinicHoursOfOperation).Where(Function(h) h.ClinicID = ClinicID AndAlso h.CalendarDate.Date >= StartDate.Date AndAlso h.CalendarDate.Date <= EndDate.Date)
    End Function

    Public Function AddOrUpdateStaffEvent(StaffEvent As StaffEvent) As Integer Implements IAppointmentDataService.AddOrUpdateStaffEvent
        Return Table(Of StaffEvent).Save(StaffEvent)
    End Function

    Public Function GetMasterCalendarSlots(MasterCalendarSlotIDs As List(Of Integer)) As List(Of MasterCalendarSlot) Implements IAppointmentDataService.GetMasterCalendarSlots
        Return Table(Of MasterCalendarSlot).Where(Function(s) MasterCalendarSlotIDs.Contains(s.ID))
    End Function

    Public Function AddOrUpdateMasterCalendarSlot(MasterCalendarSlot As MasterCalendarSlot) As Integer Implements IAppointmentDataService.AddOrUpdateMasterCalendarSlot
        Return Table(Of MasterCalendarSlot).Save(MasterCalendarSlot)
    End Function

    Public Function GetFutureVendorTrainingEventsByVendorID(VendorID As Integer) As List(Of VendorTrainingEventDisplay) Implements IAppointmentDataService.GetFutureVendorTrainingEventsByVendorID
        Dim histories = Table(Of VendorTrainingEventHistory).Where(Function(h) h.VendorID = VendorID AndAlso h.Registered)
        Return (From h In histories
                Let e = Table(Of StaffEvent).Find(h.StaffEventID)
                Where e IsNot Nothing AndAlso e.ScheduledDate.Date >= Date.Today
                Order By e.ScheduledDate, e.ScheduledStartTime
                Select New VendorTrainingEventDisplay With {.ID = e.ID, .Title = e.Title, .Description = e.Description, .LocationText = e.LocationText,
                                                           .ScheduledDate = e.ScheduledDate, .ScheduledStartTime = e.ScheduledStartTime,
                                                           .ScheduledEndTime = e.ScheduledEndTime, .Attended = h.Attended}).ToList()
    End Function

    ''' <summary>
    ''' Cancelled and no-show appointments (status 4 and 5) count as CancelNoShow, appointments of a
    ''' type named as medical as Medical, the rest as Appointment.
    ''' </summary>
    Public Function GetAppointmentsCountByCustomDateRange(FromDate As Date, ToDate As Date, ClinicIDs As List(Of Integer)) As List(Of Tuple(Of LocalAgency.AppointmentPurposes, Integer, Integer)) Implements IAppointmentDataService.GetAppointmentsCountByCustomDateRange
        Dim purposeOf = Function(a As Appointment) As LocalAgency.AppointmentPurposes
                            If a.IsCancelled OrElse a.AppointmentStatusID = 4 OrElse a.AppointmentStatusID = 5 Then Return LocalAgency.AppointmentPurposes.CancelNoShow
                            Dim typeName = If(a.AppointmentType?.Name, Table(Of AppointmentType).Find(a.AppointmentTypeID)?.Name)
                            If typeName IsNot Nothing AndAlso typeName.IndexOf("Medical", StringComparison.OrdinalIgnoreCase) >= 0 Then Return LocalAgency.AppointmentPurposes.Medical
                            Return LocalAgency.AppointmentPurposes.Appointment
                        End Function
        Return Table(Of Appointment).Where(Function(a) ClinicIDs.Contains(a.ClinicID) AndAlso a.ScheduledDate.Date >= FromDate.Date AndAlso a.ScheduledDate.Date <= ToDate.Date).
            GroupBy(Function(a) Tuple.Create(purposeOf(a), a.ClinicID)).
            Select(Function(g) Tuple.Create(g.Key.Item1, g.Key.Item2, g.Count())).ToList()
    End Function

    Public Function GetNavPagesByClinicRoom(ClinicRoomID As Integer) As List(Of NavPagesByClinicRoom) Implements IAppointmentDataService.GetNavPagesByClinicRoom
        Dim room = Table(Of ClinicRoom).Find(ClinicRoomID)
        Dim otherRoomIDs = If(room Is Nothing, New List(Of Integer), Table(Of ClinicRoom).Where(Function(r) r.ClinicID = room.ClinicID AndAlso r.ID <> ClinicRoomID).Select(Function(r) r.ID).ToList())
        Dim links = Table(Of NavPagesByClinicRoom).All()
        Dim used = links.Where(Function(l) l.ClinicRoomID = ClinicRoomID).Select(Function(l) l.NavPageID).ToList()
        Dim usedElsewhere = links.Where(Function(l) otherRoomIDs.Contains(l.ClinicRoomID)).Select(Function(l) l.NavPageID).ToList()
        Return Table(Of NavPage).All().Select(Function(p) New NavPagesByClinicRoom With {
            .ClinicRoomID = ClinicRoomID, .NavPageID = p.ID, .NavPageName = p.LinkText, .Selected = used.Contains(p.ID), .InUse = usedElsewhere.Contains(p.ID)}).ToList()
    End Function

    Public Sub SaveNavPagesByClinicRoom(ClinicRoomID As Integer, NavPageIDs As List(Of Integer)) Implements IAppointmentDataService.SaveNavPagesByClinicRoom
        For Each link In Table(Of NavPagesByClinicRoom).Where(Function(l) l.ClinicRoomID = ClinicRoomID)
            Table(Of NavPagesByClinicRoom).Remove(link.ID)
        Next
        For Each navPageID In NavPageIDs
            Table(Of NavPagesByClinicRoom).Save(New NavPagesByClinicRoom With {.ClinicRoomID = ClinicRoomID, .NavPageID = navPageID, .Selected = True})
        Next
    End Sub

    Public Sub CheckInAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), FamilyID As Integer, CheckInTime As Date) Implements IAppointmentDataService.CheckInAppointments
        For Each appointmentID In AppointmentIDs
            Dim id = appointmentID
            Dim timing = If(Table(Of AppointmentTiming).Where(Function(t) t.AppointmentID = id).FirstOrDefault(), New AppointmentTiming With {.AppointmentID = id})
            timing.ClinicID = ClinicID
            timing.FamilyID = FamilyID
            timing.CheckInTime = CheckInTime
            timing.CheckOutTime = Nothing
            Table(Of AppointmentTiming).Save(timing)
            For Each detail In Table(Of ClinicRoom).Where(Function(r) r.ClinicID = ClinicID AndAlso r.ClinicRoomDetails IsNot Nothing).SelectMany(Function(r) r.ClinicRoomDetails).Where(Function(d) d.AppointmentID = id)
                detail.CheckInTime = CheckInTime
            Next
        Next
    End Sub

    Public Sub CheckOutAppointments(ClinicID As Integer, AppointmentIDs As List(Of Integer), CheckOutTime As Date) Implements IAppointmentDataService.CheckOutAppointments
        For Each timing In Table(Of AppointmentTiming).Where(Function(t) AppointmentIDs.Contains(t.AppointmentID))
            timing.CheckOutTime = CheckOutTime
        Next
    End Sub

    Public Function GetClinicAppointmentSummary(ClinicID As Integer, Day As Date) As ClinicAppointmentSummary Implements IAppointmentDataService.GetClinicAppointmentSummary
        Dim appointmentIDs = Table(Of Appointment).Where(Function(a) a.ClinicID = ClinicID AndAlso Not a.IsCancelled AndAlso a.ScheduledDate.Date = Day.Date).Select(Function(a) a.ID).ToList()
        Dim timings = Table(Of AppointmentTiming).Where(Function(t) appointmentIDs.Contains(t.AppointmentID) AndAlso t.CheckInTime.HasValue)
        Return New ClinicAppointmentSummary With {.ClinicID = ClinicID, .ClinicName = Table(Of Clinic).Find(ClinicID)?.ClinicName,
            .Appointments = appointmentIDs.Count, .CheckedIn = timings.Count,
            .InProgress = timings.Where(Function(t) Not t.CheckOutTime.HasValue).Count(), .Completed = timings.Where(Function(t) t.CheckOutTime.HasValue).Count()}
    End Function

    Public Function GetUpcomingTelehealthAppointments(ClinicIDs As List(Of Integer)) As List(Of TelehealthAppointment) Implements IAppointmentDataService.GetUpcomingTelehealthAppointments
        Dim kept = Table(Of TelehealthAppointment).All()
        Return LinkedAppointments(Function(a) ClinicIDs.Contains(a.ClinicID) AndAlso a.AppointmentMadeTypeID = 3 AndAlso Not a.IsCancelled AndAlso a.ScheduledDate.Date >= Date.Today).
            OrderBy(Function(a) a.ScheduledDate).ThenBy(Function(a) a.ScheduledStartTime).
            Select(Function(a) New TelehealthAppointment With {.ID = If(kept.FirstOrDefault(Function(t) t.AppointmentID = a.ID)?.ID, 0), .AppointmentID = a.ID, .Appointment = a,
                       .HasUpdate = If(kept.FirstOrDefault(Function(t) t.AppointmentID = a.ID)?.HasUpdate, False)}).ToList()
    End Function

    Public Function GetTelehealthAppointmentRequests(ClinicIDs As List(Of Integer), Reschedule As Boolean) As List(Of TelehealthApptRequest) Implements IAppointmentDataService.GetTelehealthAppointmentRequests
        Return Table(Of TelehealthApptRequest).Where(Function(r) ClinicIDs.Contains(r.ClinicID) AndAlso r.IsReschedule = Reschedule AndAlso Not r.IsCompleted).OrderBy(Function(r) r.RequestDate).ToList()
    End Function

    Public Function GetTelehealthAppointmentCancellations(ClinicIDs As List(Of Integer)) As List(Of TelehealthApptCancel) Implements IAppointmentDataService.GetTelehealthAppointmentCancellations
        Return Table(Of TelehealthApptCancel).Where(Function(c) ClinicIDs.Contains(c.ClinicID)).OrderBy(Function(c) c.CancelDate).ToList()
    End Function

    Public Sub UpdateTelehealthAppointmentUpdateStatus(AppointmentID As Integer) Implements IAppointmentDataService.UpdateTelehealthAppointmentUpdateStatus
        Dim telehealth = If(Table(Of TelehealthAppointment).Where(Function(t) t.AppointmentID = AppointmentID).FirstOrDefault(), New TelehealthAppointment With {.AppointmentID = AppointmentID})
        telehealth.HasUpdate = False
        Table(Of TelehealthAppointment).Save(telehealth)
    End Sub

    Public Function GetFunctionalStatistics(FromDate As Date?, ToDate As Date?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of FunctionalStatistics) Implements IAppointmentDataService.GetFunctionalStatistics
        Dim timings = Table(Of FunctionTiming).Where(Function(t) (Not FromDate.HasValue OrElse t.StartTime.Date >= FromDate.Value.Date) AndAlso (Not ToDate.HasValue OrElse t.StartTime.Date <= ToDate.Value.Date) AndAlso
                                                     If(ClinicID.GetValueOrDefault() > 0, t.ClinicID = ClinicID.Value, Not LocalAgencyID.HasValue OrElse t.LocalAgencyID = LocalAgencyID.Value))
        Return timings.GroupBy(Function(t) t.FunctionName).OrderBy(Function(g) g.Key).
            Select(Function(g) New FunctionalStatistics With {.FunctionName = g.Key, .FunctionFrequency = g.Count().ToString(),
                       .AggregateTime = CInt(g.Sum(Function(t) (t.EndTime - t.StartTime).TotalMinutes)),
                       .AverageFunctionTime = g.Average(Function(t) (t.EndTime - t.StartTime).TotalMinutes)}).ToList()
    End Function

    ''' <summary>
    ''' Keeps the applied template in the clinic's history; an appointment slot template (type 2) also
    ''' puts its slots on the clinic's calendar on each applied date (a week template those of the
    ''' date's weekday), one calendar slot per concurrent place, every quarter hour free.
    ''' </summary>
    Public Function ApplyTemplateOnSelectedDates(Applied As TemplateApplied) As Integer Implements IAppointmentDataService.ApplyTemplateOnSelectedDates
        Applied.AppliedDateTime = Date.Now
        Dim template = If(Applied.TemplateTypeID = 2, Table(Of AppointmentSlotTemplate).Find(Applied.TemplateID), Nothing)
        If template IsNot Nothing Then
            For Each appliedDate In If(Applied.TemplateAppliedDates, New List(Of TemplateAppliedDate))
                Dim dayDate As Date = appliedDate.AppliedDate.Date
                Dim day = Table(Of MasterCalendarDay).Where(Function(d) d.ClinicID = Applied.ClinicID AndAlso d.ScheduledDate.Date = dayDate).FirstOrDefault()
                If day Is Nothing Then
                    day = New MasterCalendarDay With {.ClinicID = Applied.ClinicID, .ScheduledDate = dayDate}
                    Table(Of MasterCalendarDay).Save(day)
                End If
                For Each slot In If(template.TimeSlots, New List(Of AppointmentSlotTemplateTimeSlot)).Where(Function(s) s.StartTime.HasValue AndAlso s.EndTime.HasValue AndAlso
                                                                                                        (template.AppointmentTemplateDurationTypeID <> AppointmentModule.AppointmentTemplateDurationType.Week OrElse s.DayOfWeek = CInt(dayDate.DayOfWeek)))
                    For place = 1 To Math.Max(1, slot.NumberOfConcurrencySlots.GetValueOrDefault(1))
                        Table(Of MasterCalendarSlot).Save(New MasterCalendarSlot With {
                            .MasterCalendarDay = day, .MasterCalendarDayID = day.ID, .StartTime = slot.StartTime.Value, .EndTime = slot.EndTime.Value, .IsOverbooking = slot.IsOverbookingSlot,
                            .WICStaffID = template.WICStaffID, .GenericStaffRoleID = template.GenericStaffRoleID, .CanHandleHighRisk = template.CanHandleHighRisk, .CanBeBookedOnline = slot.CanBeBookedOnline,
                            .IntervalMinutes = MasterCalendarSlot.BitMinutes, .AvailabilityBits = New Byte(CInt(Math.Ceiling((slot.EndTime.Value - slot.StartTime.Value).TotalMinutes / MasterCalendarSlot.BitMinutes)) - 1) {},
                            .AppointmentTypes = If(slot.AppointmentTypes, New List(Of AppointmentSlotTemplateTimeSlotAppointmentType)).Select(Function(t) New MasterCalendarSlotAppointmentType With {.AppointmentTypeID = t.AppointmentTypeID, .AppointmentType = t.AppointmentType}).ToList(),
                            .Languages = If(slot.Languages, New List(Of AppointmentSlotTemplateTimeSlotLanguage)).Select(Function(l) New MasterCalendarSlotLanguage With {.lkLanguageSpokenID = l.lkLanguageSpokenID}).ToList(),
                            .Appointments = New List(Of Appointment)})
                    Next
                Next
            Next
        End If
        Return Table(Of TemplateApplied).Save(Applied)
    End Function

    Public Function GetNutritionEducationClassTemplatesByClinicID(ClinicID As Integer) As List(Of NutritionEducationClassTemplate) Implements IAppointmentDataService.GetNutritionEducationClassTemplatesByClinicID
        Return Table(Of NutritionEducationClassTemplate).Where(Function(t) t.ClinicID = ClinicID)
    End Function

    ''' <summary>
    ''' The clinic's stored appointments (not cancelled), staff events and nutrition education
    ''' classes between the dates, as calendar entries of the kinds asked by bit, of one staff
    ''' member when given.
    ''' </summary>
    Public Function GetAppointmentsForExport(ExportType As Integer, ClinicID As Integer, WicStaffID As Integer?, StartDate As Date, EndDate As Date) As List(Of AppointmentICSExport) Implements IAppointmentDataService.GetAppointmentsForExport
        Dim clinic = Table(Of Clinic).Find(ClinicID)
        Dim location As String = If(clinic Is Nothing, Nothing, clinic.ClinicName)
        Dim staffName = Function(ID As Integer?) As String
                            If Not ID.HasValue Then Return Nothing
                            Dim staff = Table(Of WICStaff).Find(ID.Value)
                            Return If(staff Is Nothing, Nothing, staff.Name)
                        End Function
        Dim inRange = Function(Day As Date) Day.Date >= StartDate.Date AndAlso Day.Date <= EndDate.Date
        Dim entries As New List(Of AppointmentICSExport)

        If (ExportType And 1) <> 0 Then
            For Each a In Table(Of Appointment).Where(Function(x) x.ClinicID = ClinicID AndAlso Not x.IsCancelled AndAlso inRange(x.ScheduledDate) AndAlso
                                                           (Not WicStaffID.HasValue OrElse x.WICStaffID.GetValueOrDefault = WicStaffID.Value))
                Dim person = If(a.Individual, Table(Of Individual).Find(a.IndividualID))
                Dim type = If(a.AppointmentType, Table(Of AppointmentType).Find(a.AppointmentTypeID))
                entries.Add(New AppointmentICSExport With {.ID = a.ID, .ExportTypeID = 1, .ScheduledDate = a.ScheduledDate,
                            .ScheduledStartTime = a.ScheduledStartTime, .ScheduledEndTime = a.ScheduledEndTime,
                            .Title = If(type Is Nothing, Nothing, type.Name), .Location = location, .OrganizerName = staffName(a.WICStaffID),
                            .AttendeeNames = If(person Is Nothing, New List(Of String), New List(Of String) From {person.FullName})})
            Next
        End If

        If (ExportType And 2) <> 0 Then
            For Each e In Table(Of StaffEvent).Where(Function(x) x.ClinicID.GetValueOrDefault() = ClinicID AndAlso inRange(x.ScheduledDate) AndAlso
                                                          (Not WicStaffID.HasValue OrElse (x.StaffEventStaffs IsNot Nothing AndAlso x.StaffEventStaffs.Any(Function(s) s.WICStaffID = WicStaffID.Value))))
                entries.Add(New AppointmentICSExport With {.ID = e.ID, .ExportTypeID = 2, .ScheduledDate = e.ScheduledDate,
                            .ScheduledStartTime = e.ScheduledStartTime, .ScheduledEndTime = e.ScheduledEndTime,
                            .Title = e.Title, .Location = If(e.LocationText, location),
                            .AttendeeNames = If(e.StaffEventStaffs, New List(Of StaffEventStaff)).Select(Function(s) staffName(s.WICStaffID)).Where(Function(n) n IsNot Nothing).ToList()})
            Next
        End If

        If (ExportType And 4) <> 0 Then
            For Each c In Table(Of NutritionEducationClass).Where(Function(x) x.ClinicID = ClinicID AndAlso inRange(x.ScheduledDate) AndAlso
                                                                       (Not WicStaffID.HasValue OrElse x.WICStaffID.GetValueOrDefault = WicStaffID.Value))
                entries.Add(New AppointmentICSExport With {.ID = c.ID, .ExportTypeID = 4, .ScheduledDate = c.ScheduledDate,
                            .ScheduledStartTime = c.ScheduledStartTime, .ScheduledEndTime = c.ScheduledEndTime,
                            .Title = If(c.NutritionEducationTopic Is Nothing, Nothing, c.NutritionEducationTopic.Subject), .Location = location,
                            .OrganizerName = staffName(c.WICStaffID), .AttendeeNames = New List(Of String)})
            Next
        End If

        Return entries.OrderBy(Function(x) x.ScheduledDate).ThenBy(Function(x) x.ScheduledStartTime).ToList()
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

    ''' <summary>
    ''' Copies the listed stored templates to the destination clinic as new templates: clinic
    ''' hours (1, 2, 10, 17), asset (7, 8, 16), appointment slot (3-6, 11, 12, 19, 20) and
    ''' nutrition education class (9, 13, 18) templates. Appointment types with no destination type
    ''' are first created there as copies of the source type under the given name; the slot
    ''' templates' types are then mapped by the listed types, system-defined ones by name. The
    ''' import is kept and returned with the copies' IDs.
    ''' </summary>
    Public Function ImportAppointmentTemplates(Import As AppointmentTemplateImport) As AppointmentTemplateImport Implements IAppointmentDataService.ImportAppointmentTemplates
        If Import.SourceClinic Is Nothing OrElse Import.DestinationClinic Is Nothing Then Throw New FaultException("The source and destination clinics are required.")
        Dim source = If(Table(Of Clinic).Find(Import.SourceClinic.ID), Import.SourceClinic)
        Dim destination = If(Table(Of Clinic).Find(Import.DestinationClinic.ID), Import.DestinationClinic)

        Dim typeMap As New Dictionary(Of Integer, Integer)
        For Each mapping In If(Import.AppointmentTemplateImportAppointmentTypes, New List(Of AppointmentTemplateImportAppointmentType))
            If Not mapping.DestinationAppointmentTypeID.HasValue Then
                Dim sourceType = Table(Of AppointmentType).Find(mapping.SourceAppointmentTypeID)
                If sourceType Is Nothing Then Throw New FaultException("Unknown appointment type " & mapping.SourceAppointmentTypeID & ".")
                Dim newType = CopyOf(sourceType)
                newType.ID = 0
                newType.ClinicID = destination.ID
                If Not String.IsNullOrEmpty(mapping.AppointmentTypeName) Then newType.Name = mapping.AppointmentTypeName
                mapping.DestinationAppointmentTypeID = Table(Of AppointmentType).Save(newType)
            End If
            typeMap(mapping.SourceAppointmentTypeID) = mapping.DestinationAppointmentTypeID.Value
        Next
        Dim destinationTypes = Table(Of AppointmentType).Where(Function(t) t.ClinicID = destination.ID)
        Dim mapType = Function(Type As AppointmentType) As AppointmentType
                          If Type Is Nothing Then Return Nothing
                          If typeMap.ContainsKey(Type.ID) Then Return Table(Of AppointmentType).Find(typeMap(Type.ID))
                          Return destinationTypes.FirstOrDefault(Function(t) t.IsSystemDefined = Type.IsSystemDefined AndAlso String.Equals(t.Name, Type.Name, StringComparison.OrdinalIgnoreCase))
                      End Function

        For Each entry In If(Import.AppointmentTemplateImportTemplates, New List(Of AppointmentTemplateImportTemplate))
            Select Case entry.TemplateTypeID
                Case 1, 2, 10, 17
                    Dim copy = CopyOf(Table(Of ClinicHoursTemplate).Find(entry.SourceTemplateID))
                    copy.ID = 0
                    copy.Clinic = destination
                    For Each slot In If(copy.ClinicHoursTemplateTimeSlots, New List(Of ClinicHoursTemplateTimeSlot))
                        slot.ID = 0
                    Next
                    entry.DestinationTemplateID = Table(Of ClinicHoursTemplate).Save(copy)
                Case 7, 8, 16
                    Dim copy = CopyOf(Table(Of AssetTemplate).Find(entry.SourceTemplateID))
                    copy.ID = 0
                    copy.ClinicID = destination.ID
                    For Each slot In If(copy.TimeSlots, New List(Of AssetTemplateTimeSlot))
                        slot.ID = 0
                    Next
                    entry.DestinationTemplateID = Table(Of AssetTemplate).Save(copy)
                Case 3, 4, 5, 6, 11, 12, 19, 20
                    Dim copy = CopyOf(Table(Of AppointmentSlotTemplate).Find(entry.SourceTemplateID))
                    copy.ID = 0
                    copy.Clinic = destination
                    For Each slot In If(copy.TimeSlots, New List(Of AppointmentSlotTemplateTimeSlot))
                        slot.ID = 0
                        slot.AppointmentSlotTemplate = copy
                        For Each link In If(slot.AppointmentTypes, New List(Of AppointmentSlotTemplateTimeSlotAppointmentType))
                            link.ID = 0
                            link.TimeSlot = slot
                            Dim mapped = mapType(link.AppointmentType)
                            If mapped Is Nothing Then Throw New FaultException("Appointment type " & If(link.AppointmentType Is Nothing, "?", link.AppointmentType.Name) & " has no match in the destination clinic.")
                            link.AppointmentType = mapped
                        Next
                        For Each language In If(slot.Languages, New List(Of AppointmentSlotTemplateTimeSlotLanguage))
                            language.ID = 0
                            language.TimeSlot = slot
                        Next
                    Next
                    entry.DestinationTemplateID = Table(Of AppointmentSlotTemplate).Save(copy)
                Case 9, 13, 18
                    Dim copy = CopyOf(Table(Of NutritionEducationClassTemplate).Find(entry.SourceTemplateID))
                    copy.ID = 0
                    copy.ClinicID = destination.ID
                    entry.DestinationTemplateID = Table(Of NutritionEducationClassTemplate).Save(copy)
                Case Else
                    Throw New FaultException("Templates of kind " & entry.TemplateTypeID & " are not imported.")
            End Select
        Next

        Import.ID = 0
        Import.SourceClinic = source
        Import.DestinationClinic = destination
        Import.CreatedDate = Date.Now
        Import.LastModifiedDate = Import.CreatedDate
        Table(Of AppointmentTemplateImport).Save(Import)
        Return Import
    End Function

    ''' <summary>A separate copy of a stored record (its lists too), by a serialization round trip.</summary>
    Private Shared Function CopyOf(Of T)(Record As T) As T
        If Record Is Nothing Then Throw New FaultException("The " & GetType(T).Name & " to import is not stored.")
        Dim serializer As New Runtime.Serialization.DataContractSerializer(GetType(T))
        Using stream As New IO.MemoryStream()
            serializer.WriteObject(stream, Record)
            stream.Position = 0
            Return CType(serializer.ReadObject(stream), T)
        End Using
    End Function

    ''' <summary>
    ''' Each stored appointment (in the order asked) gets the first time after SelectedDate on the
    ''' dates an appointment slot template (apply type 2) was applied to the clinic: a regular time
    ''' slot of the template for that day offering the appointment type (of the template's staff
    ''' being the appointment's when UseSameStaff), at the first start, in steps of the
    ''' appointment's length, where the appointments already there (stored ones and those placed
    ''' before in this search) leave one of the slot's concurrent places. The new appointment is a
    ''' copy not saved. The notices list each family's participants with the old and new times.
    ''' </summary>
    Public Function GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID As Integer, SelectedDate As Date, UseSameStaff As Boolean, AppointmentIDs As List(Of Integer)) As RescheduleInMassResult Implements IAppointmentDataService.GetFirstAvailabilityForRescheduleAppointmentsInMass
        Dim applied = Table(Of TemplateApplied).Where(Function(t) t.ClinicID = ClinicID AndAlso t.TemplateTypeID = 2).
            SelectMany(Function(t) If(t.TemplateAppliedDates, New List(Of TemplateAppliedDate)).Where(Function(d) d.AppliedDate.Date > SelectedDate.Date).
                Select(Function(d) Tuple.Create(d.AppliedDate.Date, Table(Of AppointmentSlotTemplate).Find(t.TemplateID)))).
            Where(Function(x) x.Item2 IsNot Nothing).OrderBy(Function(x) x.Item1).ToList()
        Dim placed As New List(Of Appointment)
        Dim result As New RescheduleInMassResult With {.Appointments = New List(Of Appointment), .RescheduledAppointments = New List(Of Appointment), .PrintFields = New List(Of RescheduleAppointmentPrintField)}

        For Each id In If(AppointmentIDs, New List(Of Integer))
            Dim original = LinkAppointment(Table(Of Appointment).Find(id))
            If original Is Nothing Then Continue For
            Dim length As TimeSpan = original.ScheduledEndTime - original.ScheduledStartTime
            Dim found As Appointment = Nothing
            For Each appliedDay In applied
                Dim template = appliedDay.Item2
                If UseSameStaff AndAlso Not Nullable.Equals(template.WICStaffID, original.WICStaffID) Then Continue For
                Dim dayDate As Date = appliedDay.Item1
                Dim slots = If(template.TimeSlots, New List(Of AppointmentSlotTemplateTimeSlot)).
                    Where(Function(s) Not s.IsOverbookingSlot AndAlso s.StartTime.HasValue AndAlso s.EndTime.HasValue AndAlso
                                      (template.AppointmentTemplateDurationTypeID <> AppointmentModule.AppointmentTemplateDurationType.Week OrElse s.DayOfWeek = CInt(dayDate.DayOfWeek)) AndAlso
                                      s.AppointmentTypes IsNot Nothing AndAlso s.AppointmentTypes.Any(Function(l) l.AppointmentTypeID = original.AppointmentTypeID)).
                    OrderBy(Function(s) s.StartTime.Value)
                Dim there = Table(Of Appointment).Where(Function(a) Not a.IsCancelled AndAlso a.ClinicID = ClinicID AndAlso a.ScheduledDate.Date = dayDate).
                    Concat(placed.Where(Function(a) a.ScheduledDate.Date = dayDate)).ToList()
                For Each slot In slots
                    Dim places As Integer = Math.Max(1, slot.NumberOfConcurrencySlots.GetValueOrDefault(1))
                    Dim start As TimeSpan = slot.StartTime.Value
                    While length > TimeSpan.Zero AndAlso start + length <= slot.EndTime.Value
                        Dim candidateStart = start
                        Dim overlapping = there.Where(Function(a) a.ScheduledStartTime < candidateStart + length AndAlso candidateStart < a.ScheduledEndTime).Count()
                        If overlapping < places Then
                            found = CopyOf(original)
                            found.ID = 0
                            found.ScheduledDate = dayDate
                            found.StartDate = dayDate
                            found.EndDate = dayDate
                            found.ScheduledStartTime = candidateStart
                            found.ScheduledEndTime = candidateStart + length
                            If template.WICStaffID.HasValue Then found.WICStaffID = template.WICStaffID
                            If template.GenericStaffRoleID.HasValue Then found.GenericStaffRoleID = template.GenericStaffRoleID
                            Exit While
                        End If
                        start += length
                    End While
                    If found IsNot Nothing Then Exit For
                Next
                If found IsNot Nothing Then Exit For
            Next
            If found IsNot Nothing Then placed.Add(found)
            result.Appointments.Add(original)
            result.RescheduledAppointments.Add(found)
        Next

        For Each family In result.Appointments.Select(Function(a, i) Tuple.Create(a, result.RescheduledAppointments(i))).GroupBy(Function(p) p.Item1.FamilyID)
            Dim stored = Table(Of Family).Find(family.Key)
            Dim guardian = If(stored Is Nothing, Nothing, Table(Of ParentGuardianCareTaker).Find(stored.ParentGuardian1ID))
            Dim field As New RescheduleAppointmentPrintField With {
                .FamilyID = family.Key,
                .ParentGuardianName = If(guardian Is Nothing, Nothing, (guardian.FirstName & " " & guardian.LastName).Trim()),
                .PreferredMethodOfContact = If(stored Is Nothing, Nothing, stored.PreferredMethodOfContact),
                .ListofPhones = If(stored Is Nothing OrElse stored.Telephones Is Nothing, New List(Of Phone), stored.Telephones),
                .EmailAddress = If(stored Is Nothing, Nothing, stored.EmailAddress)}
            For Each pair In family
                Dim person = Table(Of Individual).Find(pair.Item1.IndividualID)
                Dim type = If(pair.Item1.AppointmentType, Table(Of AppointmentType).Find(pair.Item1.AppointmentTypeID))
                field.RescheduleParticipantAppointmentDetails.Add(New RescheduleParticipantAppointmentDetail With {
                    .ParticipantID = If(person Is Nothing, pair.Item1.IndividualID.ToString(), If(person.ParticipantID, person.ID.ToString())),
                    .ParticipantName = If(person Is Nothing, Nothing, person.FullName),
                    .AppointmentType = If(type Is Nothing, Nothing, type.Name),
                    .OldScheduledDate = pair.Item1.ScheduledDate.Date,
                    .OldScheduledTime = pair.Item1.ScheduledStartTime.ToString("hh\:mm") & " - " & pair.Item1.ScheduledEndTime.ToString("hh\:mm"),
                    .NewScheduledDate = If(pair.Item2 Is Nothing, Nothing, pair.Item2.ScheduledDate.Date),
                    .NewScheduledTime = If(pair.Item2 Is Nothing, Nothing, pair.Item2.ScheduledStartTime.ToString("hh\:mm") & " - " & pair.Item2.ScheduledEndTime.ToString("hh\:mm"))})
            Next
            result.PrintFields.Add(field)
        Next
        Return result
    End Function

    ''' <summary>Stores a nutrition education topic; returns its ID.</summary>
    Public Function SaveNutritionEducationTopic(Topic As NutritionEducationTopic) As Integer Implements IAppointmentDataService.SaveNutritionEducationTopic
        ' Kept with its type, found by ID when only that is given.
        Topic.Type = If(Topic.Type, LookupTable(Of Lookup.NutritionEducationType).Find(Topic.NutritionEducationTypeID))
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

    Public Function GetAssetDateConflicts(LocationID As Integer, Context As LocationContext, AssetID As Integer, StartDate As Date?, EndDate As Date?) As List(Of AssetEndDateConflictDetails) Implements IAppointmentDataService.GetAssetDateConflicts
        Return Table(Of Appointment).Where(Function(a) a.Assets IsNot Nothing AndAlso a.Assets.Any(Function(x) x.AssetID = AssetID) AndAlso
                                              (Context <> LocationContext.Clinic OrElse a.ClinicID = LocationID) AndAlso
                                              ((StartDate.HasValue AndAlso a.ScheduledDate.Date < StartDate.Value.Date) OrElse (EndDate.HasValue AndAlso a.ScheduledDate.Date > EndDate.Value.Date))).
            Select(Function(a) New AssetEndDateConflictDetails With {.AppointmentID = a.ID, .ScheduledDate = a.ScheduledDate, .ClinicID = a.ClinicID}).ToList()
    End Function

End Class
