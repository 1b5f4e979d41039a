Namespace Tormevo.Model

    ''' <summary>
    ''' The appointment data the scheduling and template screens ask for, through the appointment data service.
    ''' </summary>
    Partial Public Module AppointmentModule

        Private ReadOnly Property Service As IAppointmentDataService
            Get
                Return DataServicesFactory.GetAppointmentDataService()
            End Get
        End Property

        Public Function GetWICStaff(ID As Integer) As WICStaff
            Return Service.GetWICStaffByID(ID)
        End Function

        Public Function GetGenericStaffRoleByID(ID As Integer) As GenericStaffRole
            Return Service.GetGenericStaffRoleByID(ID)
        End Function

        Public Function GetGenericStaffRolesByClinicID(ClinicID As Integer) As List(Of GenericStaffRole)
            Return Service.GetGenericStaffRolesByClinicID(ClinicID)
        End Function

        Public Function GetListOfTimePreference() As List(Of TimePreference)
            Return Service.GetTimePreferences()
        End Function

        Public Function GetAppointmentByID(ID As Integer) As Appointment
            Return Service.GetAppointmentByID(ID)
        End Function

        Public Function GetAllAppointmentTypes(ClinicID As Integer) As List(Of AppointmentType)
            Return Service.GetAppointmentTypesByClinicID(ClinicID)
        End Function

        Public Function FindFutureFamilyAppointments(StartDate As Date, EndDate As Date, FamilyIDs As List(Of Integer)) As List(Of Appointment)
            Return Service.FindFutureFamilyAppointments(StartDate, EndDate, FamilyIDs)
        End Function

        ''' <summary>
        ''' The family's appointments from StartDate to EndDate that repeat one being made: same
        ''' individual (the key) and an appointment type named in the individual's list.
        ''' </summary>
        Public Function FindFutureDuplicateAppointments(StartDate As Date, EndDate As Date, FamilyID As Integer, DuplicateClientAppointments As Dictionary(Of Integer, List(Of String))) As List(Of Appointment)
            Return FindFutureFamilyAppointments(StartDate, EndDate, New List(Of Integer) From {FamilyID}).
                Where(Function(_A) _A.AppointmentType IsNot Nothing AndAlso DuplicateClientAppointments.ContainsKey(_A.IndividualID) AndAlso
                                   DuplicateClientAppointments(_A.IndividualID).Contains(_A.AppointmentType.Name)).ToList()
        End Function

        Public Function ScheduledAppointmentSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of Appointment)
            Return Service.ScheduledAppointmentSearch(Criteria)
        End Function

        Public Function GetPastAppointments(Criteria As PastAppointmentSearchCriteria) As List(Of Appointment)
            Return Service.GetPastAppointments(Criteria)
        End Function

        ''' <summary>
        ''' Saves the appointments, all or none: returns the IDs of those that overlap another booked
        ''' appointment of the same staff member, and then none is saved.
        ''' </summary>
        Public Function AddOrUpdateAppointments(Appointments As List(Of Appointment), MarkCalendarSlotsAsAvailable As Boolean, MarkAssetSlotsAsAvailable As Boolean) As List(Of Integer)
            Return Service.AddOrUpdateAppointments(Appointments, MarkCalendarSlotsAsAvailable, MarkAssetSlotsAsAvailable)
        End Function

        Public Sub CancelAppointment(AppointmentIDs As List(Of Integer), AppointmentCancelReasonID As Integer, MarkCalendarSlotsAsAvailable As Boolean)
            Service.CancelAppointments(AppointmentIDs, AppointmentCancelReasonID, MarkCalendarSlotsAsAvailable)
        End Sub

        Public Function ScheduledNutritionEducationClassSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of NutritionEducationClass)
            Return Service.ScheduledNutritionEducationClassSearch(Criteria)
        End Function

        Public Function GetPastNutritionEducationClasses(Criteria As PastNutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)
            Return Service.GetPastNutritionEducationClasses(Criteria)
        End Function

        Public Function ScheduledStaffEventSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent)
            Return Service.ScheduledStaffEventSearch(Criteria)
        End Function

        Public Function CancelStaffEvents(StaffEventIDs As List(Of Integer)) As Boolean
            Return Service.CancelStaffEvents(StaffEventIDs)
        End Function

        Public Function GetAllAssetsByLocationID(LocationID As Integer, Context As LocationContext) As List(Of Asset)
            Return Service.GetAllAssetsByLocationID(LocationID, Context)
        End Function

        Public Function GetClinicHoursTemplateByID(ID As Integer) As ClinicHoursTemplate
            Return Service.GetClinicHoursTemplateByID(ID)
        End Function

        Public Function GetAssetTemplateByID(ID As Integer) As AssetTemplate
            Return Service.GetAssetTemplateByID(ID)
        End Function

        Public Function GetAllClinicHoursTemplatesList(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return Service.GetClinicHoursTemplatesByClinicID(ClinicID).Select(Function(_T) New AppointmentTemplateListItem With {.ID = _T.ID, .Name = _T.Name, .AppointmentTemplateDurationTypeID = _T.AppointmentTemplateDurationTypeID, .IsEnabled = _T.IsEnabled}).ToList()
        End Function

        Public Function GetAllAssetTemplatesList(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return Service.GetAssetTemplatesByClinicID(ClinicID).Select(Function(_T) New AppointmentTemplateListItem With {.ID = _T.ID, .Name = _T.Name, .AppointmentTemplateDurationTypeID = _T.AppointmentTemplateDurationTypeID, .IsEnabled = _T.IsEnabled}).ToList()
        End Function

        ''' <summary>Whether the clinic has a template of that kind with that name (in any case).</summary>
        Public Function CheckIfTemplateNameIsAlreadyExists(Name As String, Type As TemplateType, ClinicID As Integer) As Boolean
            Dim templates As List(Of AppointmentTemplateListItem)
            Select Case Type
                Case TemplateType.HoursOfOperation, TemplateType.HoursOfOperationTemplate, TemplateType.ClinicHoursTemplate, TemplateType.ClinicHours
                    templates = GetAllClinicHoursTemplatesList(ClinicID)
                Case TemplateType.Asset, TemplateType.AssetTemplate
                    templates = GetAllAssetTemplatesList(ClinicID)
                Case TemplateType.Number, TemplateType.NumberBased, TemplateType.NumberBasedAppointmentTemplates, TemplateType.NumberBasedAppointmentTemplate, TemplateType.NumbersTemplate
                    templates = GetAllNumberBasedAppointmentTemplates(ClinicID)
                Case TemplateType.Resource, TemplateType.ResourceBased, TemplateType.ResourceBasedAppointmentTemplates, TemplateType.ResourceBasedAppointmentTemplate
                    templates = GetAllResourceBasedAppointmentTemplates(ClinicID)
                Case Else
                    Throw New NotSupportedException("No template list is kept for " & Type.ToString() & ".")
            End Select
            Return templates.Any(Function(_T) String.Equals(_T.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The saved template whose audit stamps the template screens show.</summary>
        Public Function GetTemplateAuditDetails(TemplateID As Integer, Type As TemplateType) As ModelBase
            Select Case Type
                Case TemplateType.HoursOfOperation, TemplateType.HoursOfOperationTemplate, TemplateType.ClinicHoursTemplate, TemplateType.ClinicHours
                    Return GetClinicHoursTemplateByID(TemplateID)
                Case TemplateType.Asset, TemplateType.AssetTemplate
                    Return GetAssetTemplateByID(TemplateID)
                Case TemplateType.NumbersTemplate, TemplateType.DaysTemplate
                    Return GetAppointmentSlotTemplate(TemplateID)
                Case Else
                    Throw New NotSupportedException("No audit details are kept for " & Type.ToString() & " templates.")
            End Select
        End Function

        Public Function GetAppointmentSlotTemplate(ID As Integer) As AppointmentSlotTemplate
            Return Service.GetAppointmentSlotTemplateByID(ID)
        End Function

        ''' <summary>The clinic's number-based appointment slot templates, for the template lists.</summary>
        Public Function GetAllNumberBasedAppointmentTemplates(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAppointmentSlotTemplatesList(ClinicID, True)
        End Function

        ''' <summary>The clinic's resource-based (day or week) appointment slot templates, for the template lists.</summary>
        Public Function GetAllResourceBasedAppointmentTemplates(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAppointmentSlotTemplatesList(ClinicID, False)
        End Function

        Private Function GetAppointmentSlotTemplatesList(ClinicID As Integer, IsNumberTemplate As Boolean) As List(Of AppointmentTemplateListItem)
            Return Service.GetAppointmentSlotTemplatesByClinicID(ClinicID).Where(Function(_T) _T.IsNumberTemplate = IsNumberTemplate).
                Select(Function(_T) New AppointmentTemplateListItem With {.ID = _T.ID, .Name = _T.Name, .AppointmentTemplateDurationTypeID = _T.AppointmentTemplateDurationTypeID, .IsEnabled = _T.IsEnabled}).ToList()
        End Function

        ''' <summary>The clinic's staff events in the range, for the default (past) staff event search.</summary>
        Public Function DefaultStaffEventSearch(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent)
            Return ScheduledStaffEventSearch(Criteria)
        End Function

        ''' <summary>The clinic's nutrition education classes in the range, with their appointments.</summary>
        Public Function NutritionEducationClassSearchWithApp(Criteria As AppointmentSearchCriteriaBase) As List(Of NutritionEducationClass)
            Return ScheduledNutritionEducationClassSearch(Criteria)
        End Function

        ''' <summary>
        ''' Days allowed between a pending-list entry and the individual's appointment: WIC processing
        ''' standards give pregnant women and infants 10 days, everyone else 20.
        ''' </summary>
        Public Function GetDaysRemaining(Individual As Individual) As Integer
            Select Case Individual.GetWICCategory()
                Case WicCategory.Pregnant, WicCategory.Infant, WicCategory.BirthInfant
                    Return 10
                Case Else
                    Return 20
            End Select
        End Function

        Public Function GetAllClinicHolidays(ClinicID As Integer) As List(Of Holiday)
            Return Service.GetHolidaysByLocationID(ClinicID, LocationContext.Clinic)
        End Function

        Public Function GetAllLocalAgencyHolidays(LocalAgencyID As Integer) As List(Of Holiday)
            Return Service.GetHolidaysByLocationID(LocalAgencyID, LocationContext.LocalAgency)
        End Function

        Public Function GetAllStateHolidays(StateAgencyID As Integer) As List(Of Holiday)
            Return Service.GetHolidaysByLocationID(StateAgencyID, LocationContext.StateAgency)
        End Function

        ''' <summary>
        ''' The clinic's scheduled appointments in the range, one master calendar day per scheduled
        ''' date (in date order), each holding that day's appointments.
        ''' </summary>
        Public Function GetDefaultAppointmentData(Criteria As AppointmentSearchCriteriaBase) As List(Of MasterCalendarDay)
            Return ScheduledAppointmentSearch(Criteria).GroupBy(Function(_A) _A.ScheduledDate.Date).OrderBy(Function(_G) _G.Key).
                Select(Function(_G) New MasterCalendarDay With {.ScheduledDate = _G.Key, .Appointments = _G.ToList()}).ToList()
        End Function

        ''' <summary>The clinic's staff events in the range, for the calendar views that show them beside appointments.</summary>
        Public Function StaffEventSearchWithAppointments(Criteria As AppointmentSearchCriteriaBase) As List(Of StaffEvent)
            Return ScheduledStaffEventSearch(Criteria)
        End Function

        ''' <summary>
        ''' The staff events in the range held at the criteria's clinic (or, without one, its local or
        ''' state agency), whose title matches the criteria's (exactly or in part) when one is given.
        ''' </summary>
        Public Function StaffEventSearchByLocation(Criteria As ScheduledStaffEventSearchCriteria) As List(Of StaffEvent)
            Return Service.StaffEventSearchByLocation(Criteria)
        End Function

        ''' <summary>
        ''' The vendor training events from the criteria's start date (to its end date, when one is
        ''' given), with their registrations; with a VendorID only the events that vendor is registered for.
        ''' </summary>
        Public Function VendorTrainingAppointmentSearch(Criteria As ScheduledVendorTrainingEventSearchCriteria) As List(Of StaffEvent)
            Return Service.VendorTrainingAppointmentSearch(Criteria)
        End Function

        ''' <summary>The staff training events in the range at the criteria's clinics, of its training type when one is given.</summary>
        Public Function StaffTrainingAppointmentSearch(Criteria As ScheduledStaffTrainingEventSearchCriteria) As List(Of StaffEvent)
            Return Service.StaffTrainingAppointmentSearch(Criteria)
        End Function

        ''' <summary>
        ''' The active WIC staff who can be added to a staff event: those at the criteria's clinics
        ''' (clinic level) or local agencies (local agency level), or all (state level), whose names
        ''' match the criteria's (exactly or by their start).
        ''' </summary>
        Public Function GetAvailableWICStaffForStaffEvent(Criteria As StaffEventWICStaffSearchCriteria) As List(Of StaffEventWICStaffSearchResult)
            Return Service.GetAvailableWICStaffForStaffEvent(Criteria)
        End Function

        ''' <summary>The clinic's default hours of operation (its opening spans), in start-time order.</summary>
        Public Function GetClinicDefaultHoursOfOperation(ClinicID As Integer) As List(Of ClinicDefaultHoursOfOperation)
            Dim found As Clinic = Clinic.GetClinic(ClinicID)
            If found Is Nothing OrElse found.DefaultHoursOfOperation Is Nothing Then Return New List(Of ClinicDefaultHoursOfOperation)
            Return found.DefaultHoursOfOperation.OrderBy(Function(_H) _H.StartTime).ToList()
        End Function


        ''' <summary>
        ''' The days in the criteria's range (on its selected weekdays) with master calendar slots
        ''' at its clinic that still have a free quarter hour, for its appointment types (any when it
        ''' names none) and its staff; overbooking slots only when it asks for them.
        ''' </summary>
        Public Function SearchAppointmentsForAvailability(Criteria As AppointmentAvailabilitySearchCriteria) As List(Of MasterCalendarDay)
            Return Service.SearchAppointmentsForAvailability(Criteria)
        End Function

        ''' <summary>
        ''' The open nutrition education classes at the criteria's clinic in its range (on its
        ''' selected weekdays) with a seat left, on its topics and with its staff when it names them.
        ''' </summary>
        Public Function SearchNutritionEducationClassAvailability(Criteria As NutritionEducationClassSearchCriteria) As List(Of NutritionEducationClass)
            Return Service.SearchNutritionEducationClassAvailability(Criteria)
        End Function

        ''' <summary>The clinic's hours kept for dates in the range (days without kept hours use the clinic's defaults).</summary>
        Public Function GetClinicHoursOfOperation(ClinicID As Integer, StartDate As Date, EndDate As Date) As List(Of ClinicHoursOfOperation)
            Return Service.GetClinicHoursOfOperation(ClinicID, StartDate, EndDate)
        End Function

        ''' <summary>Saves the staff event (a staff or vendor training event) with its staff; returns its ID.</summary>
        Public Function AddOrUpdateStaffEvent(StaffEvent As StaffEvent) As Integer
            StaffEvent.ID = Service.AddOrUpdateStaffEvent(StaffEvent)
            Return StaffEvent.ID
        End Function

        ''' <summary>The master calendar slots of those IDs.</summary>
        Public Function GetMasterCalendarSlots(MasterCalendarSlotIDs As List(Of Integer)) As List(Of MasterCalendarSlot)
            Return Service.GetMasterCalendarSlots(MasterCalendarSlotIDs)
        End Function

        ''' <summary>
        ''' Saves the master calendar slot with its languages; given a day, the slot is put on that
        ''' day of the calendar. True once saved.
        ''' </summary>
        Public Function AddOrUpdateMasterCalendarSlot(MasterCalendarSlot As MasterCalendarSlot, MasterCalendarDay As MasterCalendarDay) As Boolean
            If MasterCalendarDay IsNot Nothing Then MasterCalendarSlot.MasterCalendarDay = MasterCalendarDay
            MasterCalendarSlot.ID = Service.AddOrUpdateMasterCalendarSlot(MasterCalendarSlot)
            Return MasterCalendarSlot.ID > 0
        End Function

        ''' <summary>
        ''' The quarter hour of the day that a slot's availability or open-access bit stands for,
        ''' counted from midnight: index 34 is 08:30 to 08:45.
        ''' </summary>
        Public Function GetTimeSlotValueForAvailabilityOrOpenAccessBitIndex(Index As Integer) As TimeSlot
            Return New TimeSlot With {.StartTime = TimeSpan.FromMinutes(Index * MasterCalendarSlot.BitMinutes),
                                      .EndTime = TimeSpan.FromMinutes((Index + 1) * MasterCalendarSlot.BitMinutes)}
        End Function

        ''' <summary>Open-access bits for a span: one byte per quarter hour it covers (a part counts whole), each set to 1.</summary>
        Public Function ConvertTimeSpanToOpenAccessBits(Span As TimeSpan) As Byte()
            Dim _Bits(CInt(Math.Ceiling(Span.TotalMinutes / MasterCalendarSlot.BitMinutes)) - 1) As Byte
            For i As Integer = 0 To _Bits.Length - 1
                _Bits(i) = 1
            Next
            Return _Bits
        End Function

        ''' <summary>The telehealth appointments (made type 3) of the clinics from today on, each with its appointment.</summary>
        Public Function GetUpcomingTelehealthAppointments(ClinicIDs As List(Of Integer)) As List(Of TelehealthAppointment)
            Return Service.GetUpcomingTelehealthAppointments(ClinicIDs)
        End Function

        ''' <summary>The open requests of participants for a new telehealth appointment at the clinics.</summary>
        Public Function GetNewTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of TelehealthApptRequest)
            Return Service.GetTelehealthAppointmentRequests(ClinicIDs, False)
        End Function

        ''' <summary>The open requests of participants to move a telehealth appointment at the clinics.</summary>
        Public Function GetRescheduleTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of TelehealthApptRequest)
            Return Service.GetTelehealthAppointmentRequests(ClinicIDs, True)
        End Function

        ''' <summary>The telehealth appointments at the clinics that participants cancelled.</summary>
        Public Function GetCancelTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of TelehealthApptCancel)
            Return Service.GetTelehealthAppointmentCancellations(ClinicIDs)
        End Function

        ''' <summary>Marks the telehealth appointment's update as seen by the staff.</summary>
        Public Sub UpdateTelehealthAppointmentUpdateStatus(AppointmentID As Integer)
            Service.UpdateTelehealthAppointmentUpdateStatus(AppointmentID)
        End Sub

        ''' <summary>The clinic's enabled asset templates, for the template lists.</summary>
        Public Function GetActiveAssetTemplatesListByClinicID(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAllAssetTemplatesList(ClinicID).Where(Function(_T) _T.IsEnabled).ToList()
        End Function

        ''' <summary>The clinic's enabled clinic hours templates, for the template lists.</summary>
        Public Function GetAllActiveClinicHoursTemplatesList(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAllClinicHoursTemplatesList(ClinicID).Where(Function(_T) _T.IsEnabled).ToList()
        End Function

        ''' <summary>The clinic's enabled number-based appointment slot templates, for the template lists.</summary>
        Public Function GetActiveNumberBasedAppointmentTemplates(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAllNumberBasedAppointmentTemplates(ClinicID).Where(Function(_T) _T.IsEnabled).ToList()
        End Function

        ''' <summary>The clinic's enabled resource-based appointment slot templates, for the template lists.</summary>
        Public Function GetActiveResourceBasedAppointmentTemplates(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAllResourceBasedAppointmentTemplates(ClinicID).Where(Function(_T) _T.IsEnabled).ToList()
        End Function

        ''' <summary>The clinic's nutrition education class templates, for the template lists.</summary>
        Public Function GetAllNutritionEducationClassTemplatesList(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return Service.GetNutritionEducationClassTemplatesByClinicID(ClinicID).Select(Function(_T) New AppointmentTemplateListItem With {.ID = _T.ID, .Name = _T.Name, .AppointmentTemplateDurationTypeID = _T.AppointmentTemplateDurationTypeID, .IsEnabled = _T.IsEnabled}).ToList()
        End Function

        ''' <summary>The clinic's enabled nutrition education class templates, for the template lists.</summary>
        Public Function GetActiveNutritionEducationClassTemplatesListByClinicID(ClinicID As Integer) As List(Of AppointmentTemplateListItem)
            Return GetAllNutritionEducationClassTemplatesList(ClinicID).Where(Function(_T) _T.IsEnabled).ToList()
        End Function

        ''' <summary>The clinic's asset templates of that duration type (1 day, 2 week); only the enabled ones when IsActiveOnly.</summary>
        Public Function GetAssetTemplatesListByClinicIDAndDurationType(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As List(Of AppointmentTemplateListItem)
            Return FilterTemplatesList(GetAllAssetTemplatesList(ClinicID), DurationTypeID, IsActiveOnly)
        End Function

        ''' <summary>All the clinic's clinic hours templates of that duration type (1 day, 2 week), enabled or not.</summary>
        Public Function GetAllClinicHoursTemplatesListByDurationType(ClinicID As Integer, DurationTypeID As Integer) As List(Of AppointmentTemplateListItem)
            Return FilterTemplatesList(GetAllClinicHoursTemplatesList(ClinicID), DurationTypeID, False)
        End Function

        ''' <summary>The clinic's number-based appointment slot templates of that duration type; only the enabled ones when IsActiveOnly.</summary>
        Public Function GetNumberBasedAppointmentTemplateList(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As List(Of AppointmentTemplateListItem)
            Return FilterTemplatesList(GetAllNumberBasedAppointmentTemplates(ClinicID), DurationTypeID, IsActiveOnly)
        End Function

        ''' <summary>The clinic's resource-based appointment slot templates of that duration type; only the enabled ones when IsActiveOnly.</summary>
        Public Function GetResourceBasedAppointmentTemplateList(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As List(Of AppointmentTemplateListItem)
            Return FilterTemplatesList(GetAllResourceBasedAppointmentTemplates(ClinicID), DurationTypeID, IsActiveOnly)
        End Function

        ''' <summary>The clinic's nutrition education class templates of that duration type; only the enabled ones when IsActiveOnly.</summary>
        Public Function GetNutritionEducationClassTemplatesListByClinicIDAndDurationType(ClinicID As Integer, DurationTypeID As Integer, IsActiveOnly As Boolean) As List(Of AppointmentTemplateListItem)
            Return FilterTemplatesList(GetAllNutritionEducationClassTemplatesList(ClinicID), DurationTypeID, IsActiveOnly)
        End Function

        Private Function FilterTemplatesList(Templates As List(Of AppointmentTemplateListItem), DurationTypeID As Integer, IsActiveOnly As Boolean) As List(Of AppointmentTemplateListItem)
            Return Templates.Where(Function(_T) _T.AppointmentTemplateDurationTypeID = DurationTypeID AndAlso (_T.IsEnabled OrElse Not IsActiveOnly)).ToList()
        End Function


        ''' <summary>
        ''' For each appointment, the first available time after SelectedDate in the appointment
        ''' slot templates applied to the clinic (of the same staff when UseSameStaff), as a new
        ''' appointment not yet saved; PrintFields gets the notice of each family.
        ''' </summary>
        Public Function GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID As Integer, SelectedDate As Date, UseSameStaff As Boolean, AppointmentIDs As List(Of Integer), PrintFields As List(Of RescheduleAppointmentPrintField)) As List(Of Tuple(Of Appointment, Appointment))
            Dim result = Service.GetFirstAvailabilityForRescheduleAppointmentsInMass(ClinicID, SelectedDate, UseSameStaff, AppointmentIDs)
            If PrintFields IsNot Nothing Then PrintFields.AddRange(result.PrintFields)
            Return result.Appointments.Select(Function(_A, _I) Tuple.Create(_A, result.RescheduledAppointments(_I))).ToList()
        End Function

    End Module

End Namespace
