' Builds a month calendar of staff events for the user's current clinic, local agency or state
' agency. Search records the location context and runs one of two staff-event searches through
' AppointmentModule. It turns the events into SummaryDay entries, each holding one location
' ResourceDay whose scheduled events are Meeting objects. It then marks holidays and non-working
' weekdays for the month of the criteria's start date, and adds a plain day for every remaining
' date of that month. Holidays and non-working weekdays are cached in fields keyed by location ID
' and context, and every builder branches on m_LocationContext, so Search must run first.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.ProxyService
Imports Tormevo.Logging
Imports Tormevo.Framework
Imports Tormevo.Model
Public Class StaffEventCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    Private m_ListOfHolidaysAndNonWorkDays As List(Of Tuple(Of Integer, Date))
    Private m_HolidayAndNonWorkDaysResourceDays As List(Of IResourceDay)
    ''' <summary>
    ''' Weekdays treated as non-working for the cached location; LoadHolidays flags every date in
    ''' the month that falls on one of them.
    ''' </summary>
    Private m_ListOfNonWorkDaysOfWeek As List(Of DayOfWeek)
    Private m_ListOfHoliDays As List(Of Date)
    ''' <summary>
    ''' Holidays cached for the location recorded in m_HolidaysLocationID and
    ''' m_HolidaysLocationContext; LoadHolidays filters them to the requested month and reloads them
    ''' when that key no longer matches.
    ''' </summary>
    Private m_HoliDays As List(Of Holiday)
    ''' <summary>
    ''' Set by InitializeDefaultSettingsforLocation from the clinic's WeekStartsOn, or to Monday
    ''' when no clinic working days are available.
    ''' </summary>
    Private m_FirstDayofWeek As DayOfWeek
    ''' <summary>
    ''' Picks the branch in Search; a value matching neither case skips the event search, so the
    ''' result holds only holidays, non-working days and working days.
    ''' </summary>
    Private m_CalendarSearchType As StaffEventMasterCalendarSearchType
    ''' <summary>
    ''' Captured from AppUser at the start of each Search; the day, group and resource builders
    ''' branch on this copy rather than reading AppUser again.
    ''' </summary>
    Private m_LocationContext As LocationContext
    ''' <summary>
    ''' Together with m_HolidaysLocationContext, identifies which location the cached holidays
    ''' belong to, so a change of location or level forces a reload.
    ''' </summary>
    Private m_HolidaysLocationID As Integer
    Private m_HolidaysLocationContext As LocationContext

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Read only by Search, so it must be set before Search is called.
    ''' </summary>
    Public Property CalendarSearchType() As StaffEventMasterCalendarSearchType
        Get
            Return m_CalendarSearchType
        End Get
        Set(ByVal value As StaffEventMasterCalendarSearchType)
            m_CalendarSearchType = value
        End Set
    End Property

    ''' <summary>
    ''' Runs the selected staff-event search, then overlays the month's holidays, non-working days
    ''' and remaining working days. The result is never Nothing on return, because LoadHolidays
    ''' replaces a Nothing summary through its ByRef parameter. An empty search therefore still
    ''' yields one day per date of the start month.
    ''' </summary>
    Public Overrides Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary
        m_LocationContext = AppUser.LocationContext
        Dim CalendarData As SummaryDaySummary = Nothing
        Dim searchResultStatusMsg As StatusMessageEventArgs = Nothing
        ' Stored on the base engine before any branch runs, so it holds the criteria even when the
        ' search type matches no case.
        Me.CalendarSearchCriteria = Criteria
        Select Case CalendarSearchType
            Case StaffEventMasterCalendarSearchType.DefaultStaffEventSearch
                ' Only the date range and the ID field for the current level are filled; the other
                ' location IDs keep their defaults, so the search is scoped to the user's selected
                ' location.
                Dim ScheduledStaffEventSearchCriteria As New Model.ScheduledStaffEventSearchCriteria() With {.StartDate = Criteria.StartDate, .EndDate = Criteria.EndDate}

                If m_LocationContext = LocationContext.Clinic Then
                    ScheduledStaffEventSearchCriteria.ClinicID = GetLocationID()
                ElseIf m_LocationContext = LocationContext.LocalAgency Then
                    ScheduledStaffEventSearchCriteria.LocalAgencyID = GetLocationID()
                ElseIf m_LocationContext = LocationContext.StateAgency Then
                    ScheduledStaffEventSearchCriteria.StateAgencyID = GetLocationID()
                End If

                Dim StaffEvents = AppointmentModule.StaffEventSearchByLocation(ScheduledStaffEventSearchCriteria)

                ' With no events, CalendarData stays Nothing here and is created later by
                ' LoadHolidays.
                If StaffEvents IsNot Nothing AndAlso StaffEvents.Count > 0 Then
                    CalendarData = BuildCalendarData(StaffEvents)

                End If

            Case StaffEventMasterCalendarSearchType.ScheduledStaffEventSearch
                ' CType throws InvalidCastException unless the caller passed this criteria type,
                ' so this search type requires it.
                Dim sCriteria As ScheduledStaffEventSearchCriteria = CType(Criteria, ScheduledStaffEventSearchCriteria)
                Dim ScheduledStaffEventSearchCriteria = New Model.ScheduledStaffEventSearchCriteria() With {
                    .StartDate = sCriteria.StartDate,
                    .EndDate = sCriteria.EndDate,
                    .Title = sCriteria.Title,
                    .IsTitleExact = sCriteria.IsTitleExact
                }
                ' A missing clinic ID is sent as 0, whereas the agency IDs are copied unchanged,
                ' nulls included.
                ScheduledStaffEventSearchCriteria.ClinicID = If(sCriteria.ClinicID Is Nothing, 0, sCriteria.ClinicID.Value)
                ScheduledStaffEventSearchCriteria.LocalAgencyID = sCriteria.LocalAgencyID
                ScheduledStaffEventSearchCriteria.StateAgencyID = sCriteria.StateAgencyID

                Dim StaffEvents = AppointmentModule.StaffEventSearchByLocation(ScheduledStaffEventSearchCriteria)

                If StaffEvents IsNot Nothing AndAlso StaffEvents.Count > 0 Then
                    CalendarData = BuildCalendarData(StaffEvents)
                End If

                ' The check runs before holidays and working days are added, so those later days
                ' cannot turn an empty search into the success message.
                If CalendarData IsNot Nothing AndAlso CalendarData.ScheduledEvents IsNot Nothing _
                    AndAlso CalendarData.ScheduledEvents.Count > 0 Then
                    searchResultStatusMsg = New StatusMessageEventArgs("Search completed.", StatusMessageTypeEnum.Informational)
                Else
                    searchResultStatusMsg = New StatusMessageEventArgs("No scheduled staff events found.", StatusMessageTypeEnum.Informational)
                End If

                ' Published on every scheduled search, whether or not events were found; the
                ' default search publishes nothing.
                EventAggregatorservice.EventService.GetEvent(Of ShowStatusMessageBoxEvent)().Publish(searchResultStatusMsg)
        End Select

        ' Holidays and non-working days are applied first; LoadWorkingDays then adds only dates
        ' still missing, which fills the working days that have no events and leaves the flagged
        ' ones alone.
        LoadHolidays(CalendarData, Criteria)
        LoadWorkingDays(CalendarData, Criteria)
        Return CalendarData
    End Function

    ''' <summary>
    ''' Groups the events by scheduled date and merges them into a summary: one SummaryDay per date,
    ''' each with one location ResourceDay that receives a Meeting per event. When CalendarData is
    ''' passed, days are added to it and an existing day with the same date is reused. Search never
    ''' passes it, so a fresh summary is built.
    ''' </summary>
    Private Function BuildCalendarData(ByVal StaffEvents As IList(Of Model.StaffEvent), Optional ByVal CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary
        Dim SummaryDaySummary As New SummaryDaySummary
        Dim SummaryDay As SummaryDay
        Dim ScheduledEventResourceDay As IResourceDay
        Dim ExistingCalenderDay As ICalendarSummary

        If CalendarData IsNot Nothing Then
            SummaryDaySummary = CalendarData
        End If

        If StaffEvents IsNot Nothing Then

            ' Grouping is on the exact ScheduledDate value, so events whose dates differ only in
            ' time of day would land in separate groups.
            For Each ScheduledDateGroup In From _StaffEvent In StaffEvents Order By _StaffEvent.ScheduledDate Group By ScheduledDate = _StaffEvent.ScheduledDate Into Group

                ' SingleOrDefault throws InvalidOperationException if the summary already holds
                ' two days for this date; a fresh summary can hold at most one.
                ExistingCalenderDay = SummaryDaySummary.SingleOrDefault(Function(_SD) _SD.Date = ScheduledDateGroup.ScheduledDate)

                If ExistingCalenderDay Is Nothing Then
                    ' New days carry a group describing the current location level; with a context
                    ' other than the three handled, the group stays empty.
                    SummaryDay = New SummaryDay With {.Date = ScheduledDateGroup.ScheduledDate}
                    Dim CalendarGroup As New CalendarGroup
                    If m_LocationContext = LocationContext.Clinic Then
                        Dim clinic = AppUser.SelectedClinicLocation
                        With CalendarGroup
                            .ID = clinic.ID
                            .Name = clinic.ClinicName
                            .Description = clinic.ClinicName
                            .GroupType = CalendarGroupType.Clinic
                        End With
                    ElseIf m_LocationContext = LocationContext.LocalAgency Then
                        Dim localAgency = AppUser.SelectedLocalAgency
                        With CalendarGroup
                            .ID = localAgency.ID
                            .Name = localAgency.LocalAgencyName
                            .Description = localAgency.LocalAgencyName
                            .GroupType = CalendarGroupType.LocalAgency
                        End With
                    ElseIf m_LocationContext = LocationContext.StateAgency Then
                        Dim stateAgency = AppUser.SelectedStateAgency
                        With CalendarGroup
                            .ID = stateAgency.ID
                            .Name = stateAgency.StateAgencyName
                            .Description = stateAgency.StateAgencyName
                            .GroupType = CalendarGroupType.StateAgency
                        End With
                    End If

                    SummaryDay.Group = CalendarGroup

                Else
                    ' Reusing the existing day keeps its flags and resource days, and new events
                    ' are appended to them.
                    SummaryDay = ExistingCalenderDay
                End If


                For Each StaffEvent In ScheduledDateGroup.Group
                    ' Looks for the location resource day named after the current location. After
                    ' the first event of a date creates it, later events of that date find it
                    ' here, so every event of one date ends up on the same resource day;
                    ' SingleOrDefault throws if two such resource days exist.
                    ScheduledEventResourceDay = SummaryDay.ResourceDays.Where(Function(_RD) _RD.Resource IsNot Nothing AndAlso _RD.Resource.ResourceType = CalendarResourceType.Location AndAlso _RD.Resource.Name = GetLocationName()).SingleOrDefault()

                    If ScheduledEventResourceDay Is Nothing Then
                        If m_LocationContext = LocationContext.Clinic Then
                            Dim clinic = AppUser.SelectedClinicLocation
                            ScheduledEventResourceDay = New ResourceDay
                            With ScheduledEventResourceDay
                                .Description = clinic.ClinicName
                                .Date = ScheduledDateGroup.ScheduledDate
                                .Resource = New CalendarResource With {.Name = clinic.ClinicName, .ResourceType = CalendarResourceType.Location, .AddToNodeList = False}
                            End With
                        ElseIf m_LocationContext = LocationContext.LocalAgency Then
                            Dim localAgency = AppUser.SelectedLocalAgency
                            ScheduledEventResourceDay = New ResourceDay
                            With ScheduledEventResourceDay
                                .Description = localAgency.LocalAgencyName
                                .Date = ScheduledDateGroup.ScheduledDate
                                .Resource = New CalendarResource With {.Name = localAgency.LocalAgencyName, .ResourceType = CalendarResourceType.Location, .AddToNodeList = False}
                            End With
                        ElseIf m_LocationContext = LocationContext.StateAgency Then
                            Dim stateAgency = AppUser.SelectedStateAgency
                            ScheduledEventResourceDay = New ResourceDay
                            With ScheduledEventResourceDay
                                .Description = stateAgency.StateAgencyName
                                .Date = ScheduledDateGroup.ScheduledDate
                                .Resource = New CalendarResource With {.Name = stateAgency.StateAgencyName, .ResourceType = CalendarResourceType.Location, .AddToNodeList = False}
                            End With

                        End If
                        SummaryDay.ResourceDays.Add(ScheduledEventResourceDay)
                    End If

                    AddStaffEventToResourceDay(ScheduledEventResourceDay, StaffEvent)
                    ' The day is added to the summary once, on its first event; setting
                    ' ExistingCalenderDay afterwards stops later events of the same date from
                    ' adding it again.
                    If (ExistingCalenderDay Is Nothing) Then
                        SummaryDaySummary.Add(SummaryDay)
                        ExistingCalenderDay = SummaryDay
                    End If
                Next
            Next
        End If

        Return SummaryDaySummary
    End Function

    ''' <summary>
    ''' Converts one staff event into a Meeting and appends it to the given resource day's scheduled
    ''' events. Staff members are recorded twice, as Staff resources and as attendees, and every
    ''' asset becomes a resource. For example, an event with two staff and one location asset gets
    ''' three resources and two attendees.
    ''' </summary>
    Private Sub AddStaffEventToResourceDay(ByVal rd As IResourceDay, ByVal StaffEvent As Model.StaffEvent)
        ' Start and end take year, month and day from ScheduledDate and hours, minutes and seconds
        ' from the scheduled time values. For example, a start time of 9 hours 30 minutes on day 4
        ' gives 09:30:00 on day 4, with any fractional seconds dropped.
        Dim m As New Meeting With
        {
            .ID = StaffEvent.ID,
            .EventType = CalendarEventType.Meeting,
            .Subject = StaffEvent.Title,
            .Description = StaffEvent.Description,
            .StartTime = New Date(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledStartTime.Hours, StaffEvent.ScheduledStartTime.Minutes, StaffEvent.ScheduledStartTime.Seconds),
            .EndTime = New Date(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledEndTime.Hours, StaffEvent.ScheduledEndTime.Minutes, StaffEvent.ScheduledEndTime.Seconds),
            .Capacity = StaffEvent.Capacity,
            .OverbookingCapacity = StaffEvent.OverbookingCapacity
        }

        ' The meeting location is a location asset's name, falling back to LocationText when there
        ' are no assets or none of them is a location.
        If StaffEvent.StaffEventAssets IsNot Nothing AndAlso StaffEvent.StaffEventAssets.Count > 0 Then
            If StaffEvent.StaffEventAssets.Any(Function(_A) _A.Asset.IsLocation) Then

                ' The Any check above ensures there is at least one location asset. When more
                ' than one is attached, the first one gives the location.
                Dim l = (From _item In StaffEvent.StaffEventAssets Where _item.Asset.IsLocation Select _item.Asset).First()
                m.Location = l.Name

            Else
                m.Location = StaffEvent.LocationText
            End If
        Else
            m.Location = StaffEvent.LocationText
        End If
        ' The event must carry the ID for the current level, because Value on an empty nullable ID
        ' throws InvalidOperationException.
        If m_LocationContext = LocationContext.Clinic Then
            m.Group = New CalendarGroup With {.ID = StaffEvent.ClinicID.Value, .GroupType = CalendarGroupType.Clinic}
        ElseIf m_LocationContext = LocationContext.LocalAgency Then
            m.Group = New CalendarGroup With {.ID = StaffEvent.LocalAgencyID.Value, .GroupType = CalendarGroupType.LocalAgency}
        ElseIf m_LocationContext = LocationContext.StateAgency Then
            m.Group = New CalendarGroup With {.ID = StaffEvent.StateAgencyID.Value, .GroupType = CalendarGroupType.StateAgency}
        End If

        ' The sub-type reuses the event's own ID, title and description rather than a separate
        ' type record.
        m.EventSubType = New CalendarEventSubType With {.ID = StaffEvent.ID, .Name = StaffEvent.Title, .Description = StaffEvent.Description, .EventType = CalendarEventType.Meeting}

        ' Staff resources keep the staff ID as ID and the link record's ID as EventResourceID, so
        ' both the person and the assignment can be traced.
        If StaffEvent.StaffEventStaffs IsNot Nothing AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then
            For Each Staffee In StaffEvent.StaffEventStaffs
                m.Resources.Add(New CalendarResource With {.ID = Staffee.WICStaffID, .Name = Staffee.WICStaff.Name, .Description = Staffee.WICStaff.Name,
                                .ResourceType = CalendarResourceType.Staff, .EventResourceID = Staffee.ID})
            Next
        End If

        If StaffEvent.StaffEventStaffs IsNot Nothing AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then
            For Each Staffee In StaffEvent.StaffEventStaffs
                m.Attendees.Add(New CalendarContact With {.ID = Staffee.WICStaffID, .FirstName = Staffee.WICStaff.FirstName, .LastName = Staffee.WICStaff.LastName,
                                .AttendeeType = CalendarContactType.WICStaff})
            Next
        End If

        If StaffEvent.StaffEventAssets IsNot Nothing AndAlso StaffEvent.StaffEventAssets.Count > 0 Then
            For Each Asset In StaffEvent.StaffEventAssets
                ' Location assets are typed Location and others Asset; an asset without a master
                ' calendar day asset gets -1 as CalendarDayAssetID.
                m.Resources.Add(New CalendarResource With {.ID = Asset.AssetID,
                                                           .Name = Asset.Asset.Name, .Description = Asset.Asset.Name,
                                                           .ResourceType = If(Asset.Asset.IsLocation, CalendarResourceType.Location, CalendarResourceType.Asset),
                                                           .EventResourceID = Asset.ID,
                                                           .CalendarDayAssetID = If(Asset.MasterCalendarDayAssetID Is Nothing, -1, Asset.MasterCalendarDayAssetID.Value)})
            Next
        End If

        rd.ScheduledEvents.Add(m)
    End Sub

    ''' <summary>
    ''' Flags the non-working weekdays and holidays of the start date's month. Every date collected
    ''' here is blocked when it is new to the summary, since each tuple is either a non-working day
    ''' or a holiday. On a day that already exists, a holiday is unblocked again if it has open time
    ''' slots or scheduled events.
    ''' </summary>
    Private Sub LoadHolidays(ByRef CalendarData As SummaryDaySummary, ByVal Criteria As CalendarSearchCriteriaBase)
        ' Only the month of Criteria.StartDate is processed, whatever EndDate holds.
        Dim monthStart = New Date(Criteria.StartDate.Year, Criteria.StartDate.Month, 1)
        Dim monthEnd As DateTime = monthStart.GetLastDayOfMonth()
        Dim d As DateTime = monthStart
        'Creates a list of Holidays and weekends to Add Tuple- Item1 = Days in a Month to populate, Item2 = IsHoliday, Item3 = Is IsBlockedDay is true if IsNonWokingDay is true
        Dim ListOfHolidaysAndNonWorkDays As New List(Of Tuple(Of DateTime, Boolean, Boolean))

        ' ByRef lets a Nothing summary be replaced here, and the caller sees the replacement.
        If (CalendarData Is Nothing) Then
            CalendarData = New SummaryDaySummary
        End If
        ' Holidays and the non-working weekdays are reloaded when nothing is cached, when the
        ' cache belongs to another location, or when no cached holiday falls in this month. A
        ' location with no holidays in the month is therefore reloaded on every call.
        If m_HoliDays Is Nothing OrElse m_HoliDays.Count = 0 OrElse m_HolidaysLocationID <> GetLocationID() OrElse m_HolidaysLocationContext <> m_LocationContext OrElse Not m_HoliDays.Any(Function(_H) _H.HolidayDate >= monthStart AndAlso _H.HolidayDate <= monthEnd) Then
            InitializeDefaultSettingsforLocation(GetLocationID())
        End If
        ' Filtered by the month and year of the start date; holiday names are looked up in this
        ' set below, so it must hold at most one holiday per date.
        Dim HolidaysForMonth = m_HoliDays.Where(Function(_I) _I.HolidayDate.Month = monthStart.Month AndAlso _I.HolidayDate.Year = monthStart.Year)
        ' Walks every date of the month from day 1 and adds one non-working tuple for each date
        ' whose weekday is in the non-working list.
        While d <= monthEnd
            If m_ListOfNonWorkDaysOfWeek.Any(Function(_D) _D = d.DayOfWeek) Then
                ListOfHolidaysAndNonWorkDays.Add(New Tuple(Of DateTime, Boolean, Boolean)(d, False, True))
            End If
            d = d.AddDays(1)
        End While
        For Each H In HolidaysForMonth
            ' A holiday on a non-working weekday replaces that tuple with one marked as holiday
            ' that keeps the non-working flag; a holiday on a working day gets a new tuple with
            ' that flag False.
            Dim t = ListOfHolidaysAndNonWorkDays.SingleOrDefault(Function(_D) _D.Item1 = H.HolidayDate)
            If t Is Nothing Then
                ListOfHolidaysAndNonWorkDays.Add(New Tuple(Of DateTime, Boolean, Boolean)(H.HolidayDate, True, False))
            Else
                Dim IsBlockedDay = t.Item3
                ListOfHolidaysAndNonWorkDays.Remove(t)
                ListOfHolidaysAndNonWorkDays.Add(New Tuple(Of DateTime, Boolean, Boolean)(H.HolidayDate, True, IsBlockedDay))
            End If
        Next
        ' Sorting by date makes the days added below enter the summary in date order.
        ListOfHolidaysAndNonWorkDays = ListOfHolidaysAndNonWorkDays.OrderBy(Function(_D) _D.Item1).ToList()

        For Each t In ListOfHolidaysAndNonWorkDays
            Dim ExistingCalenderDay As ICalendarSummary = CalendarData.FirstOrDefault(Function(_SD) _SD.Date = t.Item1)
            If ExistingCalenderDay Is Nothing Then
                ' New days are always blocked, because every tuple has Item2 or Item3 set. Single
                ' throws if the month holds two holidays on the same date.
                Dim newSummaryDay = New SummaryDay With {
                    .Date = t.Item1,
                    .IsHoliday = t.Item2,
                    .IsBlockedDay = t.Item2 OrElse t.Item3,
                    .Description = If(t.Item2, HolidaysForMonth.Single(Function(_H) _H.HolidayDate = t.Item1).Name, "") ''populated with the name of holiday
                }
                ExistingCalenderDay = newSummaryDay
                Dim CalendarGroup As New CalendarGroup
                If m_LocationContext = LocationContext.Clinic Then
                    Dim clinic = AppUser.SelectedClinicLocation
                    With CalendarGroup
                        .ID = clinic.ID
                        .Name = clinic.ClinicName
                        .Description = clinic.ClinicName
                        .GroupType = CalendarGroupType.Clinic
                    End With
                ElseIf m_LocationContext = LocationContext.LocalAgency Then
                    Dim localAgency = AppUser.SelectedLocalAgency
                    With CalendarGroup
                        .ID = localAgency.ID
                        .Name = localAgency.LocalAgencyName
                        .Description = localAgency.LocalAgencyName
                        .GroupType = CalendarGroupType.LocalAgency
                    End With
                ElseIf m_LocationContext = LocationContext.StateAgency Then
                    Dim stateAgency = AppUser.SelectedStateAgency
                    With CalendarGroup
                        .ID = stateAgency.ID
                        .Name = stateAgency.StateAgencyName
                        .Description = stateAgency.StateAgencyName
                        .GroupType = CalendarGroupType.StateAgency
                    End With
                End If
                ExistingCalenderDay.Group = CalendarGroup
                CalendarData.Add(ExistingCalenderDay)
            Else ''update existing calendar
                ' Existing days, such as those built from events, take the holiday and blocked
                ' flags from the tuple.
                ExistingCalenderDay.IsHoliday = t.Item2
                ExistingCalenderDay.IsBlockedDay = t.Item2 OrElse t.Item3
                If ExistingCalenderDay.IsHoliday Then
                    ExistingCalenderDay.Description = HolidaysForMonth.Single(Function(_H) _H.HolidayDate = t.Item1).Name ''populated with the name of holiday
                    ' Example: a Saturday holiday that already has a scheduled event gets
                    ' IsHoliday True and the holiday name, is blocked above and then unblocked
                    ' here. A plain non-working Saturday with events stays blocked, because this
                    ' check runs only for holidays.
                    If ExistingCalenderDay.HasAvailableTimeSlots OrElse (ExistingCalenderDay.ScheduledEvents IsNot Nothing AndAlso ExistingCalenderDay.ScheduledEvents.Count > 0) Then
                        ExistingCalenderDay.IsBlockedDay = False
                    End If

                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Adds a non-holiday, unblocked day with an empty description for each date of the start month
    ''' that the summary lacks. Run after LoadHolidays, it fills the working days without events, so
    ''' the result covers every date of the month.
    ''' </summary>
    Private Sub LoadWorkingDays(ByRef CalendarData As SummaryDaySummary, ByVal Criteria As CalendarSearchCriteriaBase)
        Dim monthStart = New Date(Criteria.StartDate.Year, Criteria.StartDate.Month, 1)
        Dim monthEnd As DateTime = monthStart.GetLastDayOfMonth()
        Dim d As DateTime = monthStart

        If (CalendarData Is Nothing) Then
            CalendarData = New SummaryDaySummary
        End If
        ' Unlike LoadHolidays, this check ignores the location key. In Search the cache was just
        ' refreshed for the current location, and a month without holidays triggers a second
        ' reload here.
        If m_HoliDays Is Nothing OrElse m_HoliDays.Count = 0 OrElse Not m_HoliDays.Any(Function(_H) _H.HolidayDate >= monthStart AndAlso _H.HolidayDate <= monthEnd) Then
            InitializeDefaultSettingsforLocation(GetLocationID())
        End If
        While d <= monthEnd
            ' Days already present, from events or from LoadHolidays, are left unchanged.
            Dim ExistingCalenderDay As ICalendarSummary = CalendarData.FirstOrDefault(Function(_SD) _SD.Date = d.Date)
            If ExistingCalenderDay Is Nothing Then
                ExistingCalenderDay = New SummaryDay With {
                .Date = d,
                .IsHoliday = False,
                .IsBlockedDay = False,
                .Description = ""
            }
                Dim CalendarGroup As New CalendarGroup
                If m_LocationContext = LocationContext.Clinic Then
                    Dim clinic = AppUser.SelectedClinicLocation
                    With CalendarGroup
                        .ID = clinic.ID
                        .Name = clinic.ClinicName
                        .Description = clinic.ClinicName
                        .GroupType = CalendarGroupType.Clinic
                    End With
                ElseIf m_LocationContext = LocationContext.LocalAgency Then
                    Dim localAgency = AppUser.SelectedLocalAgency
                    With CalendarGroup
                        .ID = localAgency.ID
                        .Name = localAgency.LocalAgencyName
                        .Description = localAgency.LocalAgencyName
                        .GroupType = CalendarGroupType.LocalAgency
                    End With
                ElseIf m_LocationContext = LocationContext.StateAgency Then
                    Dim stateAgency = AppUser.SelectedStateAgency
                    With CalendarGroup
                        .ID = stateAgency.ID
                        .Name = stateAgency.StateAgencyName
                        .Description = stateAgency.StateAgencyName
                        .GroupType = CalendarGroupType.StateAgency
                    End With
                End If
                ExistingCalenderDay.Group = CalendarGroup
                CalendarData.Add(ExistingCalenderDay)
            End If
            d = d.AddDays(1)
        End While
    End Sub

    ''' <summary>
    ''' Reloads the cached holidays and non-working weekdays for LocationID at the level in
    ''' m_LocationContext, which Search sets, and records the ID and level as the key LoadHolidays
    ''' checks. Only a clinic supplies its own week start and working days. Other levels, and a
    ''' clinic whose WorkingDays is Nothing, fall back to a Monday start with Saturday and Sunday as
    ''' non-working days.
    ''' </summary>
    Public Sub InitializeDefaultSettingsforLocation(ByVal LocationID As Integer)
        ' Cleared first so a reload never keeps non-working days from the previous location.
        m_ListOfNonWorkDaysOfWeek = New List(Of DayOfWeek)()
        m_HolidaysLocationID = LocationID
        m_HolidaysLocationContext = m_LocationContext
        Dim workingDays As List(Of DayOfWeek) = Nothing
        If (m_LocationContext = LocationContext.Clinic) Then
            m_HoliDays = AppointmentModule.GetAllClinicHolidays(LocationID)
            m_FirstDayofWeek = AppUser.SelectedClinicLocation.WeekStartsOn
            workingDays = AppUser.SelectedClinicLocation.WorkingDays
        ElseIf (m_LocationContext = LocationContext.LocalAgency) Then
            m_HoliDays = AppointmentModule.GetAllLocalAgencyHolidays(LocationID)

        ElseIf (m_LocationContext = LocationContext.StateAgency) Then
            m_HoliDays = AppointmentModule.GetAllStateHolidays(LocationID)

        End If
        ' Non-working days are the complement of the working days: a clinic working Monday to
        ' Saturday leaves only Sunday in the list, and an empty working-day list marks all seven
        ' days.
        If workingDays IsNot Nothing Then


            If Not workingDays.Contains(DayOfWeek.Monday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Monday)
            End If
            If Not workingDays.Contains(DayOfWeek.Tuesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Tuesday)
            End If
            If Not workingDays.Contains(DayOfWeek.Wednesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Wednesday)
            End If
            If Not workingDays.Contains(DayOfWeek.Thursday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Thursday)
            End If
            If Not workingDays.Contains(DayOfWeek.Friday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Friday)
            End If
            If Not workingDays.Contains(DayOfWeek.Saturday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            End If
            If Not workingDays.Contains(DayOfWeek.Sunday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
            End If
        Else
            m_FirstDayofWeek = DayOfWeek.Monday
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
        End If

    End Sub

    ''' <summary>
    ''' Reads AppUser directly rather than m_LocationContext, and returns an empty string for any
    ''' other context.
    ''' </summary>
    Private Function GetLocationName() As String
        If (AppUser.LocationContext = LocationContext.Clinic) Then
            Return AppUser.SelectedClinicLocation.ClinicName
        ElseIf (AppUser.LocationContext = LocationContext.LocalAgency) Then
            Return AppUser.SelectedLocalAgency.LocalAgencyName
        ElseIf (AppUser.LocationContext = LocationContext.StateAgency) Then
            Return AppUser.SelectedStateAgency.StateAgencyName
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns 0 when the context is none of the three levels, since the local keeps its default.
    ''' This value is both the search scope in the default search and the holiday cache key.
    ''' </summary>
    Private Function GetLocationID() As Integer
        Dim LocationID As Integer
        If (AppUser.LocationContext = LocationContext.Clinic) Then
            LocationID = AppUser.SelectedClinicLocation.ID
        ElseIf (AppUser.LocationContext = LocationContext.LocalAgency) Then
            LocationID = AppUser.SelectedLocalAgency.ID
        ElseIf (AppUser.LocationContext = LocationContext.StateAgency) Then
            LocationID = AppUser.SelectedStateAgency.ID
        End If
        Return LocationID
    End Function

End Class
