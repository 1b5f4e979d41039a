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
        ''' Saves the appointments; returns the IDs of those left unsaved because they overlap another
        ''' booked appointment of the same staff member.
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
