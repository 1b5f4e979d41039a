Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Model

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine
    ''' <summary>
    ''' This class contains logic specific to the clinic MasterCalendar.
    ''' </summary>

#Region "Private Members"

#Region "Calendar data loading"

    ''' <summary>
    ''' Gets all appointments for the clinic holds and appointments
    ''' </summary>
    ''' <param name="CalendarData">The Calendar Data.</param>

    Private Sub GetAppointmentData(ByRef CalendarData As SummaryDaySummary)
        Dim AppointmentData As New Model.AppointmentSearchCriteriaBase
        Dim SchedApptCriteria As New Model.ScheduledAppointmentSearchCriteria
        Dim PastAppointments As New List(Of Model.Appointment)
        Dim PastApptDays As New List(Of Model.MasterCalendarDay)

        ' When the range starts today, or lies wholly after today, only the default
        ' appointment data is loaded and no past-appointment search runs. A start after today
        ' with an end not after today matches none of the branches, so CalendarData is left as
        ' passed in.
        If CalendarSearchCriteria.StartDate = TormevoDate.Today.Date OrElse
            (CalendarSearchCriteria.StartDate > TormevoDate.Today.Date AndAlso CalendarSearchCriteria.EndDate > TormevoDate.Today.Date) Then
            CalendarData = BuildCalendarData(AppointmentModule.GetDefaultAppointmentData(GetCommonClinicSearchCriteria(CalendarSearchCriteria)), Nothing)
        ElseIf CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso CalendarSearchCriteria.EndDate >= TormevoDate.Today.Date Then
            ' Set the Stored Proc search params according to the current tab
            SchedApptCriteria.StartDate = CalendarSearchCriteria.StartDate
            SchedApptCriteria.EndDate = TormevoDate.AddDays(-1)
            ' Only the first selected group is used as the clinic, so Groups must hold at
            ' least one entry.
            SchedApptCriteria.ClinicID = CalendarSearchCriteria.Groups(0).ID

            ' Despite its name, PastApptDays receives this query's result, which runs from
            ' today onward; the past appointments come from SchedApptCriteria, which ends
            ' before today.
            AppointmentData.StartDate = TormevoDate.Today.Date
            AppointmentData.EndDate = CalendarSearchCriteria.EndDate
            AppointmentData.ClinicID = CalendarSearchCriteria.Groups(0).ID

            ' Get the past and future appointments.
            StartAsynchronousTasksAndWait(New Action() {Sub() PastApptDays = AppointmentModule.GetDefaultAppointmentData(AppointmentData),
                                                    Sub() PastAppointments = AppointmentModule.ScheduledAppointmentSearch(SchedApptCriteria)})
            If PastAppointments IsNot Nothing AndAlso PastAppointments.Count > 0 Then CalendarData = BuildCalendarData(PastAppointments, Nothing)

            ' Add the future appointments to CalendarData
            CalendarData = BuildCalendarData(PastApptDays, CalendarData)
        ElseIf CalendarSearchCriteria.StartDate < TormevoDate.Today.Date AndAlso CalendarSearchCriteria.EndDate < TormevoDate.Today.Date Then
            ' Set the Stored Proc search params according to the current tab
            SchedApptCriteria.StartDate = CalendarSearchCriteria.StartDate
            SchedApptCriteria.EndDate = CalendarSearchCriteria.EndDate
            SchedApptCriteria.ClinicID = CalendarSearchCriteria.Groups(0).ID

            ' We only need the data from the database to show the appointments in the past
            CalendarData = BuildCalendarData(AppointmentModule.ScheduledAppointmentSearch(SchedApptCriteria), Nothing)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Gets the non-working days
    ''' </summary>
    ''' <param name="CalendarData">The calendar data</param>
    ''' <param name="Criteria">The updated search criteria</param>
    Private Sub LoadHolidays(ByRef CalendarData As SummaryDaySummary, ByVal Criteria As CalendarSearchCriteriaBase)
        Dim DaysOffFromWork As New List(Of Tuple(Of Date, Boolean, Boolean)) ' tuple contains date, if it is a holiday and if it is a weekend day
        Dim FirstDateOfCalendar As Date = Criteria.StartDate
        Dim LastDateOfCalendar As Date = Criteria.EndDate
        Dim CurrentDate As Date

        ' AndAlso binds tighter than OrElse, so this holds for every search type except the
        ' two availability searches. Those keep the exact calendar range; every other type is
        ' widened to whole months.
        If CalendarSearchType <> ClinicMasterCalendarSearchType.AppointmentsAvailability AndAlso CalendarSearchType <> ClinicMasterCalendarSearchType.NutritionalEducationClassAvailability OrElse CalendarSearchType = ClinicMasterCalendarSearchType.ScheduledAppointment Then
            ' This is NOT a dialog search.  We need to load off days from the first of the month, not from the first of the calendar
            ' also the end date is to the last of month and not just the end date of calendar
            FirstDateOfCalendar = New Date(Criteria.StartDate.Year, Criteria.StartDate.Month, 1)
            LastDateOfCalendar = Criteria.EndDate.GetLastDayOfMonth
        End If
        CurrentDate = FirstDateOfCalendar ' initialize loop counter

        ' CalendarData is ByRef, so a new instance created here reaches the caller.
        If CalendarData Is Nothing Then CalendarData = New SummaryDaySummary

        ' The cached holidays are reused only when every one of them falls in the start date's
        ' year. An empty or missing list always triggers the refresh.
        If Not m_Holidays Is Nothing AndAlso m_Holidays.Count <> 0 AndAlso Not m_Holidays.Any(Function(h) h.HolidayDate.Year <> Criteria.StartDate.Year) Then
            ' If we already have holidays stored and their year matches the calendar's start date year, then reuse them.
            ' otherwise refresh them.
        Else
            InitializeDefaultSettingsforClinic(Clinic.ID)
        End If

        ' Add days that have no movable holidays
        While CurrentDate <= LastDateOfCalendar
            ' Blank days of the week
            If m_ListOfNonWorkDaysOfWeek.Any(Function(dw) dw = CurrentDate.DayOfWeek) Then DaysOffFromWork.Add(New Tuple(Of Date, Boolean, Boolean)(CurrentDate, False, True))
            CurrentDate = CurrentDate.AddDays(1)
        End While

        ' Add the movable holidays of the current calendar year
        Dim MovableHolidays = From h In m_Holidays Where h.HolidayDate <= LastDateOfCalendar AndAlso h.HolidayDate >= FirstDateOfCalendar
        For Each Holiday As Model.Holiday In MovableHolidays
            ' If this holiday already was added because it fell within a blank day of the week, overwrite that day with this holiday and the update the blank day of the week flag
            Dim existingDayOff = DaysOffFromWork.FirstOrDefault(Function(d) d.Item1 = Holiday.HolidayDate)
            If existingDayOff Is Nothing Then
                DaysOffFromWork.Add(New Tuple(Of Date, Boolean, Boolean)(Holiday.HolidayDate, True, False))
            Else
                Dim BlankDayOfWeek As Boolean = existingDayOff.Item3
                ' Tuples are immutable, so the entry is replaced. Its weekday flag is carried
                ' over, so a holiday on a non-work weekday keeps both flags.
                DaysOffFromWork.Remove(existingDayOff)
                DaysOffFromWork.Add(New Tuple(Of Date, Boolean, Boolean)(Holiday.HolidayDate, True, BlankDayOfWeek))
            End If
        Next

        ' Now add the holidays and blank days of the week that are currently missing in the calendar and update the existing data structures with this information
        Dim existingCalendar As List(Of Tuple(Of Date, Boolean, Boolean)) = (From d In DaysOffFromWork
                                                                             Order By d.Item1).ToList


        For Each d In existingCalendar
            Dim res As ICalendarSummary = CalendarData.FirstOrDefault(Function(x) x.Date = d.Item1)
            If res Is Nothing Then
                ' This day is not present in the calendar so create a new day and add it.
                Dim blankDay As New SummaryDay With {.Date = d.Item1}
                blankDay.Group = New CalendarGroup With {.ID = Clinic.ID, .Name = Clinic.ClinicName, .Description = Clinic.ClinicName, .GroupType = CalendarGroupType.Clinic}
                blankDay.IsHoliday = d.Item2
                blankDay.IsBlockedDay = d.Item2 OrElse d.Item3
                ' Item2 is true only for entries built from MovableHolidays, so a holiday with
                ' this date always exists here. MovableHolidays is a deferred query and is
                ' re-evaluated against m_Holidays on each lookup.
                blankDay.Description = If(d.Item2, (From h In MovableHolidays Where h.HolidayDate.Equals(d.Item1)).FirstOrDefault.Name, "")
                res = blankDay
                CalendarData.Add(res)
            Else
                res.IsHoliday = d.Item2
                res.IsBlockedDay = d.Item2 OrElse d.Item3
                ' This day is present in the calendar already so just update the HolidayFlag with whichever value was passed in.
                If res.IsHoliday Then res.Description = (From h In MovableHolidays Where h.HolidayDate.Equals(d.Item1)).FirstOrDefault.Name

                '   Functionality to remove BlockedDay if Holiday has Appointments/ScheduledEvents.
                If (res.HasAvailableTimeSlots OrElse (res.ScheduledEvents IsNot Nothing AndAlso res.ScheduledEvents.Count > 0)) Then
                    ' A holiday or non-work day that already has free slots or events stays
                    ' unblocked, but IsHoliday and its description are kept.
                    res.IsBlockedDay = False
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Loads the operating hours for clinic
    ''' </summary>
    ''' <param name="CalendarData">The calendar data.</param>
    ''' <param name="Criteria">The <see cref="ClinicMasterCalendarSearchCriteria"/>.</param>
    ''' <remarks>This applies only to ClinicMaster tab 1 Calendar search criteria.</remarks>
    Private Sub LoadClinicHoursOfOperation(ByRef CalendarData As SummaryDaySummary, ByVal Criteria As CalendarSearchCriteriaBase)
        Dim ClinicHrsOfOperations As New List(Of ClinicHoursOfOperation)
        Dim CurrentDate As Date = Criteria.StartDate
        Dim ListOfOperatingHours As List(Of Model.TimeSlot) = (From t In Clinic.DefaultHoursOfOperation Select CType(t, Model.TimeSlot)).ToList

        ' Retrieve the hours of operation from the cache for the current year.
        If (Criteria.StartDate.Year = TormevoDate.Year AndAlso Criteria.EndDate.Year.Equals(TormevoDate.Year)) Then
            ClinicHrsOfOperations = Model.Cache.RetrieveList(Of ClinicHoursOfOperation)(Clinic.ID)
        Else
            ClinicHrsOfOperations = AppointmentModule.GetClinicHoursOfOperation(Clinic.ID, New Date(Criteria.StartDate.Year, Criteria.StartDate.Month, 1), Criteria.EndDate.GetLastDayOfMonth)
        End If

        ' Unlike LoadHolidays, this walks only the criteria range. Each date in it that has no
        ' summary day gets one, covered entirely by outside-hours blocks.
        While CurrentDate <= Criteria.EndDate

            ' Get the summary day for the current date
            Dim CurrentDay As ICalendarSummary = CalendarData.SummaryDaysWithAllChildren.SingleOrDefault(Function(x) x.Date = CurrentDate)
            Dim HasSummaryDay As Boolean = (Not CurrentDay Is Nothing)
            If HasSummaryDay Then
                ' Blocked days (holidays and non-work days) get no outside-hours blocks.
                If Not CurrentDay.IsBlockedDay Then
                    If CurrentDay.ResourceDaysWithAllChildren IsNot Nothing AndAlso CurrentDay.ResourceDaysWithAllChildren.Count > 0 Then
                        ' Add time slots for this clinic for each location and then for each resource in case there are appointments in this cal item and populate its avail. field

                        ' do we have hours of operation for this clinic, cal year & month
                        Dim HoursOfOperation As ClinicHoursOfOperation

                        If ClinicHrsOfOperations.Any(Function(chop) chop.CalendarDate.Equals(CurrentDate)) Then
                            ' retrieve the ClinicHoursOfOperation for this cal date
                            HoursOfOperation = ClinicHrsOfOperations.SingleOrDefault(Function(chop) chop.CalendarDate.Equals(CurrentDate))
                        Else
                            ' clinic has no hours of operation for this cal date so use the default hours of operation.
                            HoursOfOperation = New ClinicHoursOfOperation With {.CalendarDate = CurrentDate}
                            ' Every defaulted day shares this same list instance.
                            HoursOfOperation.OperatingHours = ListOfOperatingHours
                        End If
                        If Not HoursOfOperation Is Nothing Then
                            ' if exists, add blocked times to this date
                            For Each rd As IResourceDay In CurrentDay.ResourceDaysWithAllChildren
                                AddBlockedTimesToResourceDay(rd, HoursOfOperation)
                            Next
                        End If
                    Else
                        ' add a clinic blocked time resourceday to this summary day item
                        Dim FacilityRD As New ResourceDay With {
                            .Description = Clinic.ClinicName,
                            .Date = CurrentDay.Date,
                            .Resource = New CalendarResource With {.Name = Clinic.ClinicName, .ResourceType = CalendarResourceType.Location, .Description = .Name, .AddToNodeList = False}
                        }

                        ' rather than just use the current date item's operating hours, retrieve from stored procedure in case the Date is really a cluster item.
                        Dim HoursOfOperation As ClinicHoursOfOperation
                        If ClinicHrsOfOperations.Any(Function(chop) chop.CalendarDate.Equals(CurrentDate)) Then
                            ' retrieve the ClinicHoursOfOperation for this cal date
                            HoursOfOperation = ClinicHrsOfOperations.SingleOrDefault(Function(chop) chop.CalendarDate.Equals(CurrentDate))
                        Else
                            ' clinic has no hours of operation for this cal date so use the default hours of operation.
                            HoursOfOperation = New ClinicHoursOfOperation With {.CalendarDate = CurrentDate}
                            HoursOfOperation.OperatingHours = ListOfOperatingHours
                        End If
                        If HoursOfOperation IsNot Nothing Then
                            CurrentDay.ResourceDays.Add(FacilityRD)
                            AddBlockedTimesToResourceDay(FacilityRD, HoursOfOperation)
                        End If
                    End If
                End If
            Else
                ' add a blocked time summaryday item
                Dim FacilitySD As New SummaryDay With {.Date = CurrentDate, .Group = New CalendarGroup With {.ID = Clinic.ID, .Name = Clinic.ClinicName, .Description = Clinic.ClinicName, .GroupType = CalendarGroupType.Clinic}}

                ' add a clinic blocked time resourceday to this summary day item
                Dim FacilityRD As New ResourceDay With {
                    .Description = Clinic.ClinicName,
                    .Date = FacilitySD.Date,
                    .Resource = New CalendarResource With {.Name = Clinic.ClinicName, .ResourceType = CalendarResourceType.Location, .Description = .Name, .AddToNodeList = False}
                }

                ' rather than just use the current date item's operating hours, retrieve from stored procedure in case the Date is really a cluster item.
                Dim HoursOfOperation As ClinicHoursOfOperation
                If ClinicHrsOfOperations.Any(Function(chop) chop.CalendarDate.Equals(CurrentDate)) Then
                    ' retrieve the ClinicHoursOfOperation for this cal date
                    HoursOfOperation = ClinicHrsOfOperations.SingleOrDefault(Function(chop) chop.CalendarDate.Equals(CurrentDate))
                Else
                    ' clinic has no hours of operation for this cal date so use the default hours of operation.
                    HoursOfOperation = New ClinicHoursOfOperation With {.CalendarDate = CurrentDate}
                    HoursOfOperation.OperatingHours = ListOfOperatingHours
                End If
                If Not HoursOfOperation Is Nothing Then
                    FacilitySD.ResourceDays.Add(FacilityRD)

                    ' add blocked times to the FacilityRD and add FacilitySD to List(of ICalendarSummary) that will be passed to CalendarData during merge based on Calendar search
                    AddBlockedTimesToResourceDay(FacilityRD, HoursOfOperation)
                End If
                CalendarData.Add(FacilitySD)
            End If
            CurrentDate = CurrentDate.AddDays(1)
        End While
    End Sub

    ''' <summary>
    ''' Creates NutritionEducationClass attendees
    ''' </summary>
    ''' <param name="_InputList">A list of <see cref="NutritionEducationClassAttendee"/>.</param>
    ''' <returns>A list of <see cref="CalendarContact"/>.</returns>
    ''' <remarks>This is only for the NutritionEducationClass.  It will not load wic staff.</remarks>
    Private Function ConvertClassAttendeesToCalendarContact(ByVal _InputList As List(Of NutritionEducationClassAttendee)) As IList(Of CalendarContact)
        Dim ReturnListOfAttendees As New List(Of CalendarContact)

        ' only return unique families.
        Dim uniqueFamilies As IList(Of Integer) = (From f In _InputList Select f.FamilyID).Distinct.ToList()
        For Each FamilyID As Integer In uniqueFamilies
            Dim f As Family = Family.GetFamily(FamilyID)
            ' Families that GetFamily cannot find are skipped.
            If Not f Is Nothing Then
                Dim cc As New CalendarContact
                ' The contact ID is the family ID, and the name comes from ParentGuardian1.
                cc.ID = f.ID
                cc.FirstName = f.ParentGuardian1.FirstName
                cc.LastName = f.ParentGuardian1.LastName
                cc.AttendeeType = CalendarContactType.Participant
                ReturnListOfAttendees.Add(cc)
            End If
        Next
        Return ReturnListOfAttendees
    End Function


    ''' <summary>
    ''' Creates list of CalendarContacts.
    ''' </summary>
    ''' <param name="_InputList">A list of <see cref="Tormevo.Model.StaffEventStaff"/>.</param>
    Private Function ConvertStaffEventStaffsToCalendarContact(ByVal _InputList As List(Of Tormevo.Model.StaffEventStaff)) As IList(Of CalendarContact)
        Dim ScheduledEventStaff As New List(Of CalendarContact)
        ' An empty input gives an empty list.
        If _InputList.Count = 0 Then Return ScheduledEventStaff

        For Each wicStaff In _InputList
            Dim cc As New CalendarContact
            ' The contact ID is the StaffEventStaff record's ID, while the name comes from its
            ' WICStaff.
            cc.ID = wicStaff.ID
            cc.FirstName = wicStaff.WICStaff.FirstName
            cc.LastName = wicStaff.WICStaff.LastName
            cc.AttendeeType = CalendarContactType.WICStaff
            ScheduledEventStaff.Add(cc)
        Next
        Return ScheduledEventStaff
    End Function

    ''' <summary>
    ''' Requires at least one operating-hours slot, ordered by start time, or the indexing below
    ''' throws. For example, slots 08:00-12:00 and 13:00-17:00 give blocks 00:00:00-07:59:59,
    ''' 12:00:00-12:59:59 and 17:00:00-23:59:59.
    ''' </summary>
    Private Sub AddBlockedTimesToResourceDay(ByVal rd As IResourceDay, ClinicOperatingHours As Model.ClinicHoursOfOperation)
        Dim TotalOperatingHoursTimeSlots As Integer = ClinicOperatingHours.OperatingHours.Count
        Dim LoopCount As Integer
        'this is the first blank BlockedTime which goes from 12 midnight to operating hours start time
        CreateBlockedTimeAndAddToResourceDay(rd, New TimeSpan(0, 0, 0), ClinicOperatingHours.OperatingHours(0).StartTime.Add(-(New TimeSpan(0, 0, 1))))

        ' this is the in-between blank Blockedtime(s) which goes from end operating hours time to start operating hours time
        For LoopCount = 1 To TotalOperatingHoursTimeSlots - 1
            ' Each gap block starts exactly at the previous slot's end and stops one second
            ' before the next slot's start, so no block overlaps an open period.
            CreateBlockedTimeAndAddToResourceDay(rd, ClinicOperatingHours.OperatingHours(LoopCount - 1).EndTime, ClinicOperatingHours.OperatingHours(LoopCount).StartTime.Add(-(New TimeSpan(0, 0, 1))))
        Next

        'this is the last blank Blockedtime which goes from last operating hours end time to end of day
        CreateBlockedTimeAndAddToResourceDay(rd, ClinicOperatingHours.OperatingHours(TotalOperatingHoursTimeSlots - 1).EndTime, New TimeSpan(23, 59, 59))
    End Sub

    Private Sub CreateBlockedTimeAndAddToResourceDay(ByVal rd As IResourceDay, ByVal startTime As TimeSpan, ByVal endTime As TimeSpan)

        Dim bt As New BlockedTime
        With bt
            ' Only the hours, minutes and seconds of the TimeSpans are used; any day or
            ' millisecond part is dropped. The block is stamped on the resource day's date.
            .StartTime = New Date(rd.Date.Year, rd.Date.Month, rd.Date.Day, startTime.Hours, startTime.Minutes, startTime.Seconds)
            .EndTime = New Date(rd.Date.Year, rd.Date.Month, rd.Date.Day, endTime.Hours, endTime.Minutes, endTime.Seconds)
        End With

        ' A block with the same start and end is not added twice. If BlockedTimes is Nothing,
        ' nothing is added.
        If rd.BlockedTimes IsNot Nothing AndAlso Not rd.BlockedTimes.Where(Function(t) t.StartTime = bt.StartTime And t.EndTime = bt.EndTime).Any Then
            rd.BlockedTimes.Add(bt)
        End If
    End Sub

    ''' <summary>
    ''' Past appointments are cached in shared state across all instances, together with the
    ''' criteria of the last load that returned rows.
    ''' </summary>
    Private Function LoadPastAppointments(ByVal Criteria As PastAppointmentSearchCriteria) As List(Of Model.Appointment)
        ' Get Past Appointments as needed and add to cached List
        If m_SavedPastApptSearchCriteria Is Nothing Then m_SavedPastApptSearchCriteria = New Model.AppointmentSearchCriteriaBase With {.ClinicID = 0,
                                                                                                                                        .StartDate = Date.MinValue,
                                                                                                                                        .EndDate = Date.MinValue}

        ' If we haven't loaded past appts or end date is after last search end date, load past appointments from DB
        If m_LoadedPastAppointments Is Nothing OrElse m_LoadedPastAppointments.Count = 0 OrElse Criteria.ClinicID <> m_SavedPastApptSearchCriteria.ClinicID OrElse
            Criteria.StartDate < m_SavedPastApptSearchCriteria.StartDate OrElse Criteria.EndDate > m_SavedPastApptSearchCriteria.EndDate Then
            ' extend end date to potentially include the next day in calendar as AppointmentModule.GetPastAppointments increments end date.
            Criteria.EndDate = Criteria.EndDate.AddHours(12)
            Dim apptList As List(Of Model.Appointment) = AppointmentModule.GetPastAppointments(Criteria)
            ' An empty or missing result leaves the cache and the saved criteria unchanged, so
            ' the next call queries again.
            If apptList IsNot Nothing AndAlso apptList.Any() Then
                If m_LoadedPastAppointments Is Nothing OrElse Criteria.ClinicID <> m_SavedPastApptSearchCriteria.ClinicID Then
                    m_LoadedPastAppointments = New List(Of Model.Appointment)(apptList)
                Else
                    ' Add new past appointment records to loaded list
                    For Each item In apptList
                        ' Records are merged by ID, so re-fetching an overlapping range adds
                        ' no duplicates.
                        If Not m_LoadedPastAppointments.Any(Function(f) f.ID.Equals(item.ID)) Then m_LoadedPastAppointments.Add(item)
                    Next
                End If
                m_SavedPastApptSearchCriteria = Criteria
            End If

            ' After a reload, only this query's rows are returned, not the merged cache.
            Return apptList
        Else
            ' Return only the past apointments that fall within the specified date range.
            Return m_LoadedPastAppointments.Where(Function(a) a.StartDate.Date >= Criteria.StartDate AndAlso a.EndDate.Date <= Criteria.EndDate).ToList()
        End If
    End Function

#End Region

End Class
