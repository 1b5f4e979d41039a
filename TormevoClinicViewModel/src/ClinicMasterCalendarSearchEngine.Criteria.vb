' Turns view-layer calendar search criteria into model search criteria, and folds model
' appointments into the calendar's per-day summary for one clinic. The shared converters copy
' dates and flags field by field. Where the view criteria hold lists of groups, resources or
' subtypes, they read only the first entry. InitializeDefaultSettingsforClinic fills the holiday
' list, the first day of the week and the non-working days. The two private BuildCalendarData
' overloads take either master calendar days or a flat appointment list and build one SummaryDay
' per date, with one ResourceDay per staff member and one shared location ResourceDay; each
' appointment is handed to AddAppointmentToResourceDay. Both overloads and
' InitializeDefaultSettingsforClinic read the engine's Clinic, so it has to refer to the intended
' clinic before they run.
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports Tormevo.Framework.DataAccess

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    ''' <summary>
    ''' Copies only the date range and a clinic ID from view criteria into a new model criteria. The
    ''' clinic is the ID of the first group, so Groups must hold at least one entry; nothing past
    ''' index 0 is read.
    ''' </summary>
    Public Shared Function GetCommonClinicSearchCriteria(ByVal criteria As CalendarSearchCriteriaBase) As Model.AppointmentSearchCriteriaBase
        Dim objCriteria As New Model.AppointmentSearchCriteriaBase()
        objCriteria.StartDate = criteria.StartDate
        objCriteria.EndDate = criteria.EndDate
        objCriteria.ClinicID = criteria.Groups(0).ID
        Return objCriteria
    End Function

    ''' <summary>
    ''' Copies the date range and clinic of a model criteria into a new one, so a caller can
    ''' search with its own copy.
    ''' </summary>
    Public Shared Function GetCommonClinicSearchCriteria(ByVal criteria As Model.AppointmentSearchCriteriaBase) As Model.AppointmentSearchCriteriaBase
        ' Every member other than these three is left at the new object's defaults.
        Return New Model.AppointmentSearchCriteriaBase() With {.StartDate = criteria.StartDate, .EndDate = criteria.EndDate, .ClinicID = criteria.ClinicID}
    End Function

    ''' <summary>
    ''' Builds model criteria for searching already scheduled appointments. Where the view criteria
    ''' hold a list, only its first element is used, so a multi-selection narrows to the first pick.
    ''' </summary>
    Public Shared Function ConvertToModelScheduledAppointmentSearchCriteria(ByVal Criteria As ScheduledAppointmentSearchCriteria) As Model.ScheduledAppointmentSearchCriteria
        Dim criteriaToReturn As New Model.ScheduledAppointmentSearchCriteria()

        ' With no group selected, the search falls back to the current clinic rather than to ID 0,
        ' unlike the nutrition class converter below.
        If Criteria.Groups IsNot Nothing AndAlso Criteria.Groups.Count > 0 Then
            criteriaToReturn.ClinicID = Criteria.Groups(0).ID
        Else
            criteriaToReturn.ClinicID = Model.Clinic.Current.ID
        End If

        criteriaToReturn.StartDate = Criteria.StartDate
        criteriaToReturn.EndDate = Criteria.EndDate
        criteriaToReturn.ParticipantID = Criteria.ParticipantID
        criteriaToReturn.WicID = Criteria.WicID
        ' Both name filters come from the first attendee. With no attendees, both names become
        ' Nothing, while the exactness flags are still copied as given.
        criteriaToReturn.FirstName = If(Criteria.Attendees Is Nothing OrElse Criteria.Attendees.Count = 0,
                                          Nothing, Criteria.Attendees(0).FirstName)
        criteriaToReturn.IsFirstNameExact = Criteria.IsFirstNameExact
        criteriaToReturn.LastName = If(Criteria.Attendees Is Nothing OrElse Criteria.Attendees.Count = 0,
                                          Nothing, Criteria.Attendees(0).LastName)
        criteriaToReturn.IsLastNameExact = Criteria.IsLastNameExact
        criteriaToReturn.DateOfBirth = Criteria.DateOfBirth

        ' The resource's Description decides which staff field is filled. For example, resource ID
        ' 12 with a Nothing or empty description sets WicStaffID to 12. With any text in the
        ' description it sets GenericWICStaffID to 12 instead and leaves WicStaffID unset.
        If Criteria.Resources IsNot Nothing AndAlso Criteria.Resources.Count > 0 Then
            If Criteria.Resources(0).Description Is Nothing OrElse String.IsNullOrEmpty(Criteria.Resources(0).Description) Then
                criteriaToReturn.WicStaffID = Criteria.Resources(0).ID
            Else
                criteriaToReturn.GenericWICStaffID = Criteria.Resources(0).ID
            End If
        Else
            ' Only WicStaffID is cleared explicitly here; GenericWICStaffID keeps the new object's
            ' default.
            criteriaToReturn.WicStaffID = Nothing
        End If
        ' Only the first selected subtype becomes the slot type filter; none selected means no
        ' slot type filter.
        If Criteria.ScheduledEventSubTypes IsNot Nothing AndAlso Criteria.ScheduledEventSubTypes.Count > 0 Then
            criteriaToReturn.AppointmentSlotTypeID = Criteria.ScheduledEventSubTypes(0).ID
        Else
            criteriaToReturn.AppointmentSlotTypeID = Nothing
        End If
        Return criteriaToReturn
    End Function
    ''' <summary>
    ''' Builds model criteria for finding nutrition education classes. Topic IDs are passed through
    ''' as the same reference.
    ''' </summary>
    Public Shared Function ConvertToModelNutritionEducationClassSearchCriteria(ByVal Criteria As NutritionEducationClassSearchCriteria) As Tormevo.Model.NutritionEducationClassSearchCriteria
        Dim criteriaToReturn As New Tormevo.Model.NutritionEducationClassSearchCriteria
        criteriaToReturn.EducationTopicIDs = Criteria.EducationTopicIDs
        criteriaToReturn.StartDate = Criteria.StartDate
        criteriaToReturn.EndDate = Criteria.EndDate
        criteriaToReturn.PreferredTime = Criteria.PreferredTime
        ' DaysOfWeek is read without a Nothing check, so it must be set; each day value is cast to
        ' Integer for the model.
        criteriaToReturn.SelectedDays = Criteria.DaysOfWeek.Select(Function(_SD) CType(_SD, Integer)).ToList()
        criteriaToReturn.HighRisk = Criteria.HighRisk
        criteriaToReturn.IncludeOverbookingSlots = Criteria.IncludeOverbookingSlots

        ' With no group, the clinic ID is 0 rather than the current clinic used by the scheduled
        ' appointment converter.
        If Criteria.Groups IsNot Nothing AndAlso Criteria.Groups.Count > 0 Then
            criteriaToReturn.ClinicID = Criteria.Groups(0).ID
        Else
            criteriaToReturn.ClinicID = 0
        End If

        If Criteria.Resources IsNot Nothing AndAlso Criteria.Resources.Count > 0 Then
            criteriaToReturn.WICStaffID = Criteria.Resources(0).ID
        Else
            criteriaToReturn.WICStaffID = Nothing
        End If

        ' A language ID of zero or below counts as no language filter. For example, 0 becomes
        ' Nothing and 3 passes through as 3.
        If Criteria.LanguageSpokenID.HasValue AndAlso Criteria.LanguageSpokenID > 0 Then
            criteriaToReturn.LanguageSpokenID = Criteria.LanguageSpokenID
        Else
            criteriaToReturn.LanguageSpokenID = Nothing
        End If

        ' Each ID is wrapped as a nullable Integer to match the model list type. When the source
        ' list is Nothing or empty, RequiredSpecialNeedIDs is never assigned and keeps the model's
        ' default.
        If Criteria.RequiredSpecialNeedIDs IsNot Nothing AndAlso Criteria.RequiredSpecialNeedIDs.Count > 0 Then
            criteriaToReturn.RequiredSpecialNeedIDs = Criteria.RequiredSpecialNeedIDs.ConvertAll(Of Integer?)(Function(Item As Integer)
                                                                                                                  Return New Integer?(Item)
                                                                                                              End Function)
        End If

        ' NotFetchClosedClass is copied as is.
        criteriaToReturn.NotFetchClosedClass = Criteria.NotFetchClosedClass

        Return criteriaToReturn
    End Function

    ''' <summary>
    ''' Builds model criteria for finding open appointment slots that match one or more appointment
    ''' types.
    ''' </summary>
    Public Shared Function ConvertToModelAppointmentAvailabilitySearchCriteria(ByVal Criteria As AppointmentAvailabilitySearchCriteria) As Model.AppointmentAvailabilitySearchCriteria
        Dim criteriaToReturn As New Model.AppointmentAvailabilitySearchCriteria
        criteriaToReturn.StartDate = Criteria.StartDate
        criteriaToReturn.EndDate = Criteria.EndDate
        ' Groups(0) is read without a check, so at least one group must be selected.
        criteriaToReturn.ClinicID = Criteria.Groups(0).ID


        criteriaToReturn.PreferredTime = Criteria.PreferredTime
        criteriaToReturn.LanguageSpokenID = Criteria.LanguageSpokenID

        ' The view's IsOverbookingAllowed flag feeds the model's IncludeOverbookingSlots.
        criteriaToReturn.IncludeOverbookingSlots = Criteria.IsOverbookingAllowed

        ' SelectedDays is assigned only when days were chosen; otherwise it keeps the model's
        ' default.
        If Criteria.DaysOfWeek IsNot Nothing AndAlso Criteria.DaysOfWeek.Count > 0 Then
            criteriaToReturn.SelectedDays = Criteria.DaysOfWeek.Select(Function(_SD) CType(_SD, Integer)).ToList()
        End If

        ' The first resource is treated as WIC staff when IsWICStaff is set, or as generic staff
        ' when only IsGenericStaff is set. If neither flag is set, the resource is dropped and no
        ' staff filter applies.
        If Criteria.Resources IsNot Nothing AndAlso Criteria.Resources.Count > 0 Then
            If Criteria.IsWICStaff Then
                criteriaToReturn.WICStaffID = Criteria.Resources(0).ID
            ElseIf Criteria.IsGenericStaff Then
                criteriaToReturn.GenericStaffID = Criteria.Resources(0).ID
            End If
        End If

        Dim lstReturn = Criteria.AppointmentTypes

        'convert app type lists to model
        criteriaToReturn.AppointmentTypeSearchFilters = Criteria.AppointmentTypes.Select(Function(_A) New Model.AppointmentTypeSearchFilter() With {.AppointmentTypeID = _A.SelectedAppointmentType.ID, .ExpectedAppointmentTime = _A.SelectedAppointmentTime.TimeValue,
                                                                                                        .IsHighRisk = _A.IsHighRisk}).ToList()


        ' AppointmentTypeSearchFilters holds one filter per view appointment type entry, carrying
        ' its selected type ID, the selected time's TimeValue and its high-risk flag.
        ' AppointmentTypes and each entry's SelectedAppointmentType and SelectedAppointmentTime
        ' must therefore be non-Nothing.
        Return criteriaToReturn
    End Function

    ''' <summary>
    ''' ClinicID is used only to fetch holidays from the cache. The week start and working days come
    ''' from the engine's Clinic instead.
    ''' </summary>
    Public Sub InitializeDefaultSettingsforClinic(ByVal ClinicID As Integer)
        ' A fresh list on every call keeps repeated calls from piling up duplicate non-working
        ' days.
        m_ListOfNonWorkDaysOfWeek = New List(Of DayOfWeek)
        m_Holidays = Tormevo.Model.Cache.RetrieveList(Of Model.Holiday)(ClinicID)

        m_FirstDayofWeek = Clinic.WeekStartsOn
        Dim listOfWorkingDays = Clinic.WorkingDays
        ' Non-working days are the complement of the clinic's working days, added in order from
        ' Monday to Sunday. For example, working days Monday to Friday give Saturday and Sunday,
        ' and working days Tuesday to Saturday give Monday and Sunday.
        If listOfWorkingDays IsNot Nothing Then
            If Not (listOfWorkingDays.Contains(DayOfWeek.Monday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Monday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Tuesday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Tuesday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Wednesday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Wednesday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Thursday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Thursday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Friday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Friday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Saturday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            End If
            If Not (listOfWorkingDays.Contains(DayOfWeek.Sunday)) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
            End If
        Else
            ' Without configured working days, the WeekStartsOn value read above is overridden.
            ' The week then starts on Monday, with Saturday and Sunday off.
            m_FirstDayofWeek = DayOfWeek.Monday
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
        End If

    End Sub

    ''' <summary>
    ''' Builds the calendar data.
    ''' </summary>
    ''' <param name="masterCalendarDays">The master calendar days.</param>
    ''' <returns>CalendarDaySummary.</returns>
    Private Function BuildCalendarData(
        ByVal masterCalendarDays As List(Of Model.MasterCalendarDay), Optional CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary

        ' When CalendarData is passed, that same object is filled and returned, so the caller's
        ' summary grows across calls instead of being copied.
        Dim SummaryDaySummaryToReturn As New SummaryDaySummary

        If CalendarData IsNot Nothing Then
            SummaryDaySummaryToReturn = CalendarData
        End If

        If masterCalendarDays IsNot Nothing Then
            ' Each master calendar day contributes to at most one SummaryDay, keyed by clinic and
            ' date.
            masterCalendarDays.ForEach(Sub(masterCalendarDay)
                                           Dim SummaryDay As SummaryDay = Nothing

                                           ' A day with no appointments is skipped entirely.
                                           ' Otherwise, the first appointment's ClinicID and
                                           ' ScheduledDate identify the SummaryDay to reuse.
                                           Dim ClinicApp As Model.Appointment = masterCalendarDay.Appointments.FirstOrDefault()
                                           If ClinicApp Is Nothing Then
                                               Return
                                           End If


                                           'Add Clinic Resource
                                           SummaryDay = SummaryDaySummaryToReturn.SingleOrDefault(Function(Day) Day.Group.GroupType = CalendarGroupType.Clinic AndAlso
                                                                                                        Day.Group.ID = ClinicApp.ClinicID AndAlso
                                                                                                        Day.Date = ClinicApp.ScheduledDate)

                                           ' SingleOrDefault above throws if the summary already
                                           ' holds two days for the same clinic and date, so the
                                           ' summary must keep that pair unique. A new day takes
                                           ' its date from the master calendar day and its group
                                           ' from the engine's Clinic.
                                           If SummaryDay Is Nothing Then

                                               'build clinic appointments
                                               SummaryDay = New SummaryDay() With {.Date = masterCalendarDay.ScheduledDate}
                                               SummaryDay.Group = New CalendarGroup With {.ID = Clinic.ID, .Name = Clinic.ClinicName,
                                                          .Description = Clinic.ClinicName, .GroupType = CalendarGroupType.Clinic}

                                           End If

                                           'add staff resource
                                           Dim ResourceDay As IResourceDay = Nothing

                                           ' Each appointment goes to exactly one resource day. It
                                           ' goes to a staff day when it has a positive WIC staff
                                           ' ID or generic role ID, and otherwise to the day's
                                           ' single location resource.
                                           For Each appointment In masterCalendarDay.Appointments

                                               If (appointment.WICStaffID.HasValue AndAlso appointment.WICStaffID.Value > 0) OrElse
                                               (appointment.GenericStaffRoleID.HasValue AndAlso appointment.GenericStaffRoleID.Value > 0) Then

                                                   Dim ResourceId As Integer
                                                   Dim ResourceDescription As String

                                                   ' When WICStaffID has a value, it takes priority
                                                   ' over the generic role, and the name comes from the
                                                   ' matching navigation object, which must be loaded.
                                                   If appointment.WICStaffID.HasValue Then
                                                       ResourceId = appointment.WICStaffID.Value
                                                       ResourceDescription = appointment.WICStaff.Name
                                                   Else
                                                       ResourceId = appointment.GenericStaffRoleID.Value
                                                       ResourceDescription = appointment.GenericStaffRole.Name
                                                   End If

                                                   ' Staff days are matched by staff type, ID and date,
                                                   ' so all appointments for one staff member on one
                                                   ' day share a ResourceDay. Note that a WIC staff ID
                                                   ' and a generic role ID with the same number would
                                                   ' match the same staff day.
                                                   ResourceDay = SummaryDay.ResourceDays.SingleOrDefault(Function(QRD) QRD.Resource.ResourceType = CalendarResourceType.Staff AndAlso
                                                                                              QRD.Resource.ID = ResourceId AndAlso
                                                                                              QRD.Date = masterCalendarDay.ScheduledDate)

                                                   If ResourceDay Is Nothing Then
                                                       ResourceDay = New ResourceDay() With {.Description = ResourceDescription,
                                                                                             .Date = masterCalendarDay.ScheduledDate,
                                                                                             .Resource = New CalendarResource() With {.ID = ResourceId,
                                                                                                                                       .Name = ResourceDescription,
                                                                                                                                       .Description = ResourceDescription,
                                                                                                                                       .ResourceType = CalendarResourceType.Staff}}

                                                       SummaryDay.ResourceDays.Add(ResourceDay)
                                                   End If

                                                   AddAppointmentToResourceDay(SummaryDay, ResourceDay, appointment)
                                               Else

                                                   ' The location day is matched by resource type
                                                   ' alone, giving one per SummaryDay. Its resource has
                                                   ' no ID and AddToNodeList is False.
                                                   Dim LocationResourceDay As IResourceDay = SummaryDay.ResourceDays.SingleOrDefault(Function(QRD) QRD.Resource.ResourceType = CalendarResourceType.Location)

                                                   If LocationResourceDay Is Nothing Then
                                                       LocationResourceDay = New ResourceDay() With {.Description = Clinic.ClinicName,
                                                                                              .Date = masterCalendarDay.ScheduledDate,
                                                                                              .Resource = New CalendarResource() With {.Name = Clinic.ClinicName,
                                                                                                                                       .Description = .Name,
                                                                                                                                       .ResourceType = CalendarResourceType.Location,
                                                                                                                                       .AddToNodeList = False}}

                                                       SummaryDay.ResourceDays.Add(LocationResourceDay)
                                                   End If

                                                   AddAppointmentToResourceDay(SummaryDay, LocationResourceDay, appointment)

                                               End If

                                           Next

                                           ' The lookup is repeated so that a day reused from
                                           ' CalendarData, or already added earlier in this pass,
                                           ' is updated in place and not added twice.
                                           If SummaryDaySummaryToReturn.SingleOrDefault(Function(Day) Day.Group.GroupType = CalendarGroupType.Clinic AndAlso
                                                                                                        Day.Group.ID = ClinicApp.ClinicID AndAlso
                                                                                                        Day.Date = ClinicApp.ScheduledDate) Is Nothing Then
                                               'add summary day to summary day summary (CalendardData)
                                               SummaryDaySummaryToReturn.Add(SummaryDay)
                                           End If
                                       End Sub)
        End If

        ' The returned summary is the CalendarData object when one was given, otherwise a new one.
        Return SummaryDaySummaryToReturn
    End Function

    ''' <summary>
    ''' Builds the calendar data.
    ''' </summary>
    ''' <param name="appointments">appointments to be added to the calendar.</param>
    ''' <returns>CalendarDaySummary.</returns>
    Private Function BuildCalendarData(ByVal appointments As List(Of Model.Appointment), Optional CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary


        ' As in the other overload, a passed CalendarData is filled in place and returned.
        Dim ReturnSummaryDaySummary As New SummaryDaySummary

        If CalendarData IsNot Nothing Then
            ReturnSummaryDaySummary = CalendarData
        End If

        If appointments IsNot Nothing Then
            Dim CurrentScheduledDate As DateTime
            Dim IsNewSummaryDay As Boolean

            'Iterate by sch date
            For Each appointmentGroupBySchDate In appointments.Where(Function(A) Not A.IsCancelled).OrderBy(Function(A) A.ScheduledDate).GroupBy(Function(A) A.ScheduledDate, Function(key, items) New With {Key .ScheduledDate = key, Key .Group = items})
                ' Cancelled appointments are dropped, and the rest are sorted and grouped by
                ' ScheduledDate, so each pass handles one date in ascending order. Grouping uses
                ' the full DateTime value, so appointments on the same day at different times form
                ' separate groups.
                CurrentScheduledDate = appointmentGroupBySchDate.ScheduledDate

                ' Unlike the master calendar overload, existing days are matched on date alone,
                ' ignoring the group. This overload therefore relies on the summary holding one
                ' clinic's days, and it throws if two days share a date.
                Dim FoundSummaryDay As ICalendarSummary =
                ReturnSummaryDaySummary.SingleOrDefault(Function(summaryDay) summaryDay.Date = CurrentScheduledDate)
                Dim CurrentSummaryDay As SummaryDay

                IsNewSummaryDay = False

                If FoundSummaryDay Is Nothing Then
                    'build clinic appointments
                    CurrentSummaryDay = New SummaryDay() With {.Date = CurrentScheduledDate}
                    CurrentSummaryDay.Group = New CalendarGroup With {.ID = Clinic.ID, .Name = Clinic.ClinicName,
                                                      .Description = Clinic.ClinicName, .GroupType = CalendarGroupType.Clinic}
                Else
                    ' A found entry must actually be a SummaryDay, or this cast throws.
                    CurrentSummaryDay = CType(FoundSummaryDay, SummaryDay)
                End If

                Dim CurrentResourceDay As IResourceDay = Nothing

                For Each appointmentGroupBySchDateGroup In appointmentGroupBySchDate.Group
                    ' The flag turns True once the date has at least one appointment to place, and
                    ' it gates adding a newly built day below.
                    IsNewSummaryDay = True

                    'add staff resource

                    If (appointmentGroupBySchDateGroup.WICStaffID.HasValue AndAlso appointmentGroupBySchDateGroup.WICStaffID.Value > 0) OrElse 'WIC staff
                            (appointmentGroupBySchDateGroup.GenericStaffRoleID.HasValue AndAlso appointmentGroupBySchDateGroup.GenericStaffRoleID.Value > 0) Then 'Generic staff

                        Dim ResourceId As Integer
                        Dim ResourceDescription As String

                        ' A WIC staff ID with a value wins over the generic role, as in the other
                        ' overload. The name is read from the loaded navigation object.
                        If appointmentGroupBySchDateGroup.WICStaffID.HasValue Then
                            ResourceId = appointmentGroupBySchDateGroup.WICStaffID.Value
                            ResourceDescription = appointmentGroupBySchDateGroup.WICStaff.Name
                        Else
                            ResourceId = appointmentGroupBySchDateGroup.GenericStaffRoleID.Value
                            ResourceDescription = appointmentGroupBySchDateGroup.GenericStaffRole.Name
                        End If

                        ' Matching by staff type, ID and date lets repeated appointments for one
                        ' staff member on this date share a single ResourceDay.
                        CurrentResourceDay = CurrentSummaryDay.ResourceDays.SingleOrDefault(Function(QRD) QRD.Resource.ResourceType = CalendarResourceType.Staff AndAlso
                                                                           QRD.Resource.ID = ResourceId AndAlso
                                                                           QRD.Date = CurrentScheduledDate)

                        If CurrentResourceDay Is Nothing Then
                            CurrentResourceDay = New ResourceDay() With {.Description = ResourceDescription,
                            .Date = CurrentScheduledDate,
                            .Resource = New CalendarResource() With {.ID = ResourceId,
                            .Name = ResourceDescription,
                            .Description = ResourceDescription,
                            .ResourceType = CalendarResourceType.Staff
                        }}


                            CurrentSummaryDay.ResourceDays.Add(CurrentResourceDay)
                        End If

                        AddAppointmentToResourceDay(CurrentSummaryDay, CurrentResourceDay, appointmentGroupBySchDateGroup)


                    Else

                        ' One location day per SummaryDay holds every appointment without staff.
                        ' Its resource has no ID and is kept out of the node list.
                        Dim LocationResourceDay As IResourceDay = CurrentSummaryDay.ResourceDays.SingleOrDefault(Function(QRD) QRD.Resource.ResourceType = CalendarResourceType.Location)
                        If LocationResourceDay Is Nothing Then
                            LocationResourceDay = New ResourceDay() With {.Description = Clinic.ClinicName,
                                                                  .Date = CurrentScheduledDate,
                                                                  .Resource = New CalendarResource() With {.Name = Clinic.ClinicName,
                                                                                                           .Description = .Name,
                                                                                                           .ResourceType = CalendarResourceType.Location,
                                                                                                           .AddToNodeList = False
                                                                                                       }}

                            CurrentSummaryDay.ResourceDays.Add(LocationResourceDay)
                        End If

                        AddAppointmentToResourceDay(CurrentSummaryDay, LocationResourceDay, appointmentGroupBySchDateGroup)

                    End If
                Next

                ' Only a day built in this pass is added. A day found in CalendarData was already
                ' updated in place through its ResourceDays.
                If FoundSummaryDay Is Nothing AndAlso IsNewSummaryDay Then
                    ReturnSummaryDaySummary.Add(CurrentSummaryDay)
                End If
            Next
        End If

        ' The result is the CalendarData object when one was supplied, so callers can chain both
        ' overloads onto one summary.
        Return ReturnSummaryDaySummary
    End Function


End Class
