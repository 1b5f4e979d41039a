' Builds the staff-training calendar for a set of clinics. Search checks the criteria type, loads
' scheduled staff events through the appointment module and groups them into one SummaryDay per
' clinic and date. Each day holds either one resource day per attending staff member or a single
' location resource day named after the clinic, depending on the clinic's template setting, and
' each event becomes a Meeting placed on those resource days. After the search-completed event is
' published, LoadHolidays flags holidays and non-working weekdays and adds empty days for them.
' The per-clinic holiday and working-day fields are shared instance state, which
' InitializeDefaultSettingsforClinic must rebuild before each clinic is read.
Imports Tormevo.Framework

Public Class StaffTrainingCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

#Region " Variables "
    Private m_ListOfHolidaysAndNonWorkDays As List(Of Tuple(Of Integer, Date))
    Private m_HolidayAndNonWorkDaysResourceDays As List(Of IResourceDay)
    ''' <summary>
    ''' Weekdays that are not in the current clinic's working days. It is rebuilt for each clinic
    ''' and read by the weekend scan in LoadHolidays.
    ''' </summary>
    Private m_ListOfNonWorkDaysOfWeek As List(Of DayOfWeek)
    Private m_ListOfHoliDays As List(Of Date)
    ''' <summary>
    ''' Holiday records of the clinic most recently passed to InitializeDefaultSettingsforClinic.
    ''' Because this is one instance field, it holds only one clinic's holidays at a time.
    ''' </summary>
    Private m_HoliDays As List(Of Model.Holiday)
    Private m_FirstDayofWeek As DayOfWeek
    Private m_CalendarSearchType As VendorTrainingMasterCalendarSearchType
#End Region


#Region " Properties "
    Public Property CalendarSearchType As VendorTrainingMasterCalendarSearchType
        Get
            Return m_CalendarSearchType
        End Get
        Set(ByVal value As VendorTrainingMasterCalendarSearchType)
            m_CalendarSearchType = value
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Runs the whole search in a fixed order: fetch events, build the day summaries, notify
    ''' subscribers, then add holiday and non-work flags. Subscribers to SearchCompleted are
    ''' therefore notified before the holiday flags are applied.
    ''' </summary>
    Public Overrides Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary

        ' The criteria are stored on the base class before the type check, so a rejected criteria
        ' object still stays assigned.
        Me.CalendarSearchCriteria = Criteria

        If TypeOf Criteria Is ScheduledStaffTrainingEventSearchCriteria Then

        Else

            Throw New Exception("Search Criteria is not of the correct type")

        End If

        Dim SearchCriteria As ScheduledStaffTrainingEventSearchCriteria = CType(Criteria, ScheduledStaffTrainingEventSearchCriteria)

        ' Only start date, end date, clinic IDs and training type are carried over into the model
        ' query.
        Dim ScheduledStaffTrainingEventSearchCriteria As Model.ScheduledStaffTrainingEventSearchCriteria = New Model.ScheduledStaffTrainingEventSearchCriteria With {.StartDate = SearchCriteria.StartDate, .EndDate = SearchCriteria.EndDate, .ClinicIDs = SearchCriteria.ClinicIDs, .StaffTrainingTypeID = SearchCriteria.StaffTrainingTypeID}

        Dim StaffEvents As IList(Of Model.StaffEvent) = Model.AppointmentModule.StaffTrainingAppointmentSearch(ScheduledStaffTrainingEventSearchCriteria)

        ' Result is never Nothing; when the event list is Nothing it is an empty summary.
        Dim CalendarData As SummaryDaySummary = BuildStaffTrainingCalendarData(StaffEvents, SearchCriteria.ClinicIDs)

        EventAggregatorservice.EventService.GetEvent(Of SearchCompleted)().Publish(True)

        ' LoadHolidays takes the summary ByRef and may add days to it, so the returned object
        ' includes holiday and non-work days as well as event days.
        LoadHolidays(CalendarData, Criteria)

        Return CalendarData

    End Function

    ''' <summary>
    ''' Returns one SummaryDay per clinic and date that has events. Days with no events are added
    ''' later by LoadHolidays, not here.
    ''' </summary>
    Private Function BuildStaffTrainingCalendarData(ByVal StaffEvents As IList(Of Model.StaffEvent), ClinicIDs As List(Of Integer)) As SummaryDaySummary

        Dim SummaryDaySummary As SummaryDaySummary = New SummaryDaySummary()

        If StaffEvents IsNot Nothing Then

            ' Each clinic's events are filtered, sorted and grouped separately, so a date shared
            ' by two clinics yields two separate SummaryDays with different group IDs.
            For Each ClinicID In ClinicIDs

                Dim SeletedClinicID As Integer = ClinicID

                Dim DailyStaffTrainingEvents = From _StaffEvent In StaffEvents
                                               Where _StaffEvent.ClinicID = SeletedClinicID
                                               Order By _StaffEvent.ScheduledDate
                                               Group By ScheduledDate = _StaffEvent.ScheduledDate
                                               Into Group

                For Each GroupOfDailyStaffTrainingEvent In DailyStaffTrainingEvents

                    ' The clinic is looked up again for every date group, not once per clinic.
                    Dim Clinic As Model.Clinic = Model.Clinic.GetClinic(SeletedClinicID)

                    Dim GroupName As String = Clinic.ClinicName

                    Dim SelectedDate As Date = GroupOfDailyStaffTrainingEvent.ScheduledDate

                    ' An existing day can only be found here if ClinicIDs holds the same clinic
                    ' twice. In that case the second pass adds nothing, because of the check
                    ' below.
                    Dim ExistingSummary As ICalendarSummary = SummaryDaySummary.SingleOrDefault(Function(_SD) _SD.Date = SelectedDate AndAlso _SD.Group.ID = SeletedClinicID)

                    Dim SD As SummaryDay

                    If (ExistingSummary Is Nothing) Then

                        SD = New SummaryDay With {.Date = SelectedDate, .Group = New CalendarGroup With {.ID = SeletedClinicID, .Name = GroupName, .Description = GroupName, .GroupType = CalendarGroupType.StaffTraining}}

                    Else

                        SD = CType(ExistingSummary, SummaryDay)

                    End If

                    If (ExistingSummary Is Nothing) Then

                        ' Resource-based clinics get one staff resource day per staff member. The
                        ' other clinics get a single location resource day that holds all of the
                        ' day's events.
                        If Clinic.Configuration.UsesResourceBasedTemplates Then

                            For Each StaffTrainingEventStaffResourceDay In GroupOfDailyStaffTrainingEvent.Group

                                ' An event with no staff attached is skipped in this mode and does
                                ' not appear on the calendar. An event with three staff is added
                                ' to three staff resource days.
                                If StaffTrainingEventStaffResourceDay.StaffEventStaffs IsNot Nothing AndAlso StaffTrainingEventStaffResourceDay.StaffEventStaffs.Count > 0 Then

                                    For Each StaffTrainingEventStaff In StaffTrainingEventStaffResourceDay.StaffEventStaffs
                                        Dim Staff As Model.StaffEventStaff = StaffTrainingEventStaff

                                        ' Staff resource days are keyed by WICStaffID within the
                                        ' day, so a staff member attending several events that day
                                        ' gets a single resource day holding all of those
                                        ' meetings.
                                        Dim StaffResourceDay As IResourceDay = SD.ResourceDays.Where(Function(_RD) _RD.Resource IsNot Nothing AndAlso _RD.Resource.ResourceType = CalendarResourceType.Staff AndAlso _RD.Resource.ID = Staff.WICStaffID).SingleOrDefault()

                                        If StaffResourceDay Is Nothing Then

                                            StaffResourceDay = New ResourceDay With
                                                {
                                                    .Description = Staff.WICStaff.Name,
                                                    .Date = SelectedDate,
                                                    .Resource = New CalendarResource() With
                                                    {
                                                    .ID = Staff.WICStaffID,
                                                    .Name = Staff.WICStaff.Name,
                                                    .ResourceType = CalendarResourceType.Staff,
                                                    .AddToNodeList = False
                                                    }
                                                }

                                            SD.ResourceDays.Add(StaffResourceDay)

                                        End If

                                        AddStaffTrainingEventToResourceDay(StaffResourceDay, StaffTrainingEventStaffResourceDay, GroupName)

                                    Next

                                End If

                            Next

                            ' The day is added even if no event had staff, which leaves a day with
                            ' no resource days.
                            SummaryDaySummary.Add(SD)

                        Else

                            For Each StaffTrainingEventResourceDay In GroupOfDailyStaffTrainingEvent.Group

                                ' The location resource day is matched by name against the clinic
                                ' name. The first event of the day creates it and later events
                                ' reuse it.
                                Dim LocationResourceDay As IResourceDay = SD.ResourceDays.SingleOrDefault(Function(_RD) _RD.Resource IsNot Nothing AndAlso _RD.Resource.ResourceType = CalendarResourceType.Location AndAlso _RD.Resource.Name = GroupName)

                                If LocationResourceDay Is Nothing Then

                                    LocationResourceDay = New ResourceDay With
                                        {
                                            .Description = GroupName,
                                            .Date = SelectedDate,
                                            .Group = SD.Group,
                                            .Resource = New CalendarResource() With
                                            {
                                            .Name = GroupName,
                                            .ResourceType = CalendarResourceType.Location,
                                            .AddToNodeList = False
                                            }
                                        }

                                    SD.ResourceDays.Add(LocationResourceDay)

                                End If

                                AddStaffTrainingEventToResourceDay(LocationResourceDay, StaffTrainingEventResourceDay, GroupName)

                            Next

                            SummaryDaySummary.Add(SD)

                        End If

                    End If

                Next

            Next

        End If

        Return SummaryDaySummary

    End Function

    ''' <summary>
    ''' Fills each date from StartDate to EndDate inclusive with a copy of one template day built
    ''' from the first criteria group. Each copy is cloned and then given its own date.
    ''' </summary>
    Private Sub AddSummaryDayPlaceholders(ByRef CalendarData As SummaryDaySummary, ByVal Criteria As CalendarSearchCriteriaBase)

        If CalendarData IsNot Nothing Then

            ' Nothing is added when the criteria are missing, either date is unset, or there are
            ' no groups. Groups(0) below relies on this guard.
            If (Criteria Is Nothing OrElse Criteria.StartDate = DateTime.MinValue OrElse Criteria.EndDate = DateTime.MinValue OrElse (Criteria.Groups.Count <= 0)) Then

                Return

            End If

            Dim SelectedDate As Date = Criteria.StartDate

            Dim SD As SummaryDay = Nothing

            While SelectedDate <= Criteria.EndDate

                Dim SummaryDay As SummaryDay = Nothing
                Dim DayIsMissing As Boolean = False

                ' Without a top summary node DayIsMissing stays False, so every date in the range
                ' gets a placeholder.
                If CalendarData.GetTopSummaryNode IsNot Nothing Then
                    DayIsMissing = CalendarData.GetTopSummaryNode.NodeDayCollection.FirstOrDefault(Function(d) d.Date = SelectedDate) Is Nothing
                End If

                If Not DayIsMissing Then

                    ' The template is built once, on the first qualifying date; later dates only
                    ' clone it.
                    If SD Is Nothing Then
                        SD = New SummaryDay With {.Date = SelectedDate, .Description = Criteria.Groups(0).Description, .Group = Criteria.Groups(0), .IsBlockedDay = False, .IsHoliday = False}
                    End If

                    SummaryDay = CType(SD.Clone, SummaryDay)

                    SummaryDay.Date = SelectedDate

                    CalendarData.ChildSummaryDays.Add(SummaryDay)

                End If

                SelectedDate = SelectedDate.AddDays(1)

            End While

        End If

    End Sub

    ''' <summary>
    ''' Turns one staff event into a Meeting and appends it to the given resource day. The same
    ''' event can be added to several resource days, each receiving its own Meeting instance.
    ''' </summary>
    Private Sub AddStaffTrainingEventToResourceDay(rd As IResourceDay, StaffEvent As Model.StaffEvent, GroupName As String)

        ' Start and end are built from the calendar date of ScheduledDate plus the hours, minutes
        ' and seconds of the TimeSpan. A 9:30:00 start gives 09:30:00 on that date. The TimeSpan's
        ' day part and milliseconds are dropped.
        Dim Meeting = New Meeting With
        {
            .ID = StaffEvent.ID,
            .EventType = CalendarEventType.Meeting,
            .Subject = StaffEvent.Title,
            .Description = StaffEvent.Description,
            .StartTime = New DateTime(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledStartTime.Hours, StaffEvent.ScheduledStartTime.Minutes, StaffEvent.ScheduledStartTime.Seconds),
            .EndTime = New DateTime(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledEndTime.Hours, StaffEvent.ScheduledEndTime.Minutes, StaffEvent.ScheduledEndTime.Seconds),
            .Capacity = StaffEvent.Capacity,
            .OverbookingCapacity = StaffEvent.OverbookingCapacity
        }

        If StaffEvent.StaffEventAssets IsNot Nothing AndAlso StaffEvent.StaffEventAssets.Count > 0 Then

            ' A location asset's name takes precedence over the free-text LocationText, which is
            ' used only when no attached asset is a location.
            If StaffEvent.StaffEventAssets.Any(Function(_A) _A.Asset.IsLocation) Then

                ' The Any check above guarantees at least one location asset. When more than one
                ' is attached, the first one gives the location.
                Meeting.Location = StaffEvent.StaffEventAssets.Where(Function(_item) _item.Asset.IsLocation).Select(Function(_item) _item.Asset).First().Name

            Else

                Meeting.Location = StaffEvent.LocationText

            End If

        Else

            Meeting.Location = StaffEvent.LocationText

        End If

        Meeting.Group = New CalendarGroup With {.ID = StaffEvent.ClinicID, .GroupType = CalendarGroupType.StaffTraining, .Name = GroupName}

        ' The training type is used without a null check, so the event's StaffTrainingTypeID must
        ' resolve to an existing type.
        Dim StaffTrainingType As Model.StaffTrainingType = Model.StaffTrainingType.GetStaffTrainingTypeByID(StaffEvent.StaffTrainingTypeID)

        Meeting.EventSubType = New CalendarEventSubType With {.ID = StaffTrainingType.ID, .Name = "Staff Training", .Description = StaffTrainingType.Description, .EventType = CalendarEventType.Meeting}

        If StaffEvent.StaffEventStaffs IsNot Nothing AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then

            For Each Staff In StaffEvent.StaffEventStaffs

                Meeting.Attendees.Add(New CalendarContact With {.ID = Staff.WICStaffID, .FirstName = Staff.WICStaff.FirstName, .LastName = Staff.WICStaff.LastName, .AttendeeType = CalendarContactType.WICStaff})

            Next

        End If

        If StaffEvent.StaffEventAssets IsNot Nothing AndAlso StaffEvent.StaffEventAssets.Count > 0 Then

            For Each Asset In StaffEvent.StaffEventAssets ' We can map EventResourceID back to StaffEventAssetID

                ' The value -1 marks an asset with no MasterCalendarDayAssetID. Location assets
                ' are typed as Location resources and all others as Asset resources.
                Meeting.Resources.Add(New CalendarResource With {.ID = Asset.AssetID, .Name = Asset.Asset.Name, .Description = Asset.Asset.Name, .CalendarDayAssetID = If(Asset.MasterCalendarDayAssetID.HasValue, Asset.MasterCalendarDayAssetID.Value, -1), .ResourceType = If(Asset.Asset.IsLocation, CalendarResourceType.Location, CalendarResourceType.Asset), .EventResourceID = Asset.ID})

            Next

        End If

        rd.ScheduledEvents.Add(Meeting)

    End Sub

    ''' <summary>
    ''' Adds holiday and non-work flags per clinic, but only for the calendar month that contains
    ''' the criteria StartDate, from its first day to its last. Days in later months of the range
    ''' are not flagged.
    ''' </summary>
    Private Sub LoadHolidays(ByRef CalendarData As SummaryDaySummary, Criteria As CalendarSearchCriteriaBase)


        ' This cast succeeds because Search has already rejected any other criteria type.
        Dim GroupCriteria As ScheduledStaffTrainingEventSearchCriteria = CType(Criteria, ScheduledStaffTrainingEventSearchCriteria)

        Dim DatesToAdd As List(Of Tuple(Of Date, Boolean, Boolean)) = New List(Of Tuple(Of Date, Boolean, Boolean))

        Dim selectedMonth As Date = New Date(GroupCriteria.StartDate.Year, GroupCriteria.StartDate.Month, 1)

        Dim lastDay As Date = selectedMonth.GetLastDayOfMonth

        Dim loopDate As Date = selectedMonth

        ' Because the parameter is ByRef, a summary created here replaces the caller's Nothing.
        If (CalendarData Is Nothing) Then
            CalendarData = New SummaryDaySummary
        End If

        For Each ClinicID In GroupCriteria.ClinicIDs

            Dim Clinic As Model.Clinic = Model.Clinic.GetClinicByID(ClinicID)

            ' This must run before the scan below, since it replaces the shared non-work weekday
            ' and holiday lists with this clinic's values.
            InitializeDefaultSettingsforClinic(Clinic)

            DatesToAdd = New List(Of Tuple(Of Date, Boolean, Boolean))

            loopDate = selectedMonth

            ' Find weekends
            Do Until loopDate > lastDay

                If (m_ListOfNonWorkDaysOfWeek.Any(Function(_D) _D = loopDate.DayOfWeek)) Then
                    ' Tuple layout: Item1 is the date, Item2 marks a holiday and Item3 marks a
                    ' non-working weekday.
                    DatesToAdd.Add(New Tuple(Of Date, Boolean, Boolean)(loopDate, False, True))
                End If

                loopDate = loopDate.AddDays(1)

            Loop
            ' Gather holidays
            Dim filteredHolidays = From Holiday In m_HoliDays Where Holiday.HolidayDate.Month = selectedMonth.Month AndAlso Holiday.HolidayDate.Year = selectedMonth.Year

            ' Add holidays
            For Each Holiday In filteredHolidays

                Dim SelectedHoliday As Model.Holiday = Holiday

                ' A holiday that falls on a non-working weekday replaces that weekday's tuple and
                ' keeps its Item3 flag. A Saturday holiday becomes (date, True, True).
                Dim tuple As Tuple(Of Date, Boolean, Boolean) = DatesToAdd.SingleOrDefault(Function(_D) _D.Item1 = SelectedHoliday.HolidayDate)
                If tuple Is Nothing Then
                    DatesToAdd.Add(New Tuple(Of Date, Boolean, Boolean)(SelectedHoliday.HolidayDate, True, False))
                Else
                    Dim Blocked As Boolean = tuple.Item3
                    DatesToAdd.Remove(tuple)
                    DatesToAdd.Add(New Tuple(Of Date, Boolean, Boolean)(SelectedHoliday.HolidayDate, True, Blocked))
                End If

            Next

            ' Sorting makes new days for this clinic get added in date order.
            DatesToAdd = DatesToAdd.OrderBy(Function(_D) _D.Item1).ToList

            For Each DateToAdd In DatesToAdd

                ' Days are matched by date and clinic ID, so each clinic's flags touch only its
                ' own days.
                Dim CD As ICalendarSummary = CalendarData.SingleOrDefault(Function(_SD) _SD.Date = DateToAdd.Item1 AndAlso _SD.Group.ID = Clinic.ID)
                If (CD Is Nothing) Then
                    ' New days are blocked whether they are holidays or non-work days. The
                    ' description is the holiday name, found with Single, so two holidays on the
                    ' same date throw here.
                    CD = New SummaryDay With {.Date = DateToAdd.Item1, .Group = New CalendarGroup With {.ID = Clinic.ID, .Name = Clinic.ClinicName, .Description = Clinic.ClinicName, .GroupType = CalendarGroupType.StaffTraining}, .IsHoliday = DateToAdd.Item2, .IsBlockedDay = (DateToAdd.Item2 OrElse DateToAdd.Item3), .Description = If(DateToAdd.Item2, m_HoliDays.Single(Function(_H) _H.HolidayDate = DateToAdd.Item1).Name, "")}
                    CalendarData.Add(CD)
                Else

                    ' IsHoliday is overwritten, so an existing non-work day that is not a holiday
                    ' ends with IsHoliday False.
                    CD.IsHoliday = DateToAdd.Item2
                    CD.IsBlockedDay = (DateToAdd.Item2 OrElse DateToAdd.Item3)

                    ' Only holidays are unblocked when they have free slots or events. A Saturday
                    ' with a training event stays blocked, while a Wednesday holiday with an event
                    ' ends with IsHoliday True and IsBlockedDay False.
                    If (CD.IsHoliday) Then
                        CD.Description = filteredHolidays.Single(Function(_H) _H.HolidayDate = DateToAdd.Item1).Name
                        If CD.HasAvailableTimeSlots OrElse (CD.ScheduledEvents IsNot Nothing AndAlso CD.ScheduledEvents.Count > 0) Then
                            CD.IsBlockedDay = False
                        End If
                    End If
                End If
            Next

        Next

    End Sub

    ''' <summary>
    ''' Resets the per-clinic fields to the given clinic's settings. It replaces whatever the
    ''' previous clinic left in them, so callers that loop over clinics must call it for each one.
    ''' </summary>
    Public Sub InitializeDefaultSettingsforClinic(ByVal Clinic As Model.Clinic)

        m_ListOfHolidaysAndNonWorkDays = New List(Of Tuple(Of Integer, Date))

        m_ListOfNonWorkDaysOfWeek = New List(Of DayOfWeek)

        m_ListOfHoliDays = New List(Of Date)

        m_HoliDays = New List(Of Model.Holiday)

        ' This replaces the empty list created above with the clinic's holidays from the
        ' appointment module.
        m_HoliDays = Model.AppointmentModule.GetAllClinicHolidays(Clinic.ID)

        m_FirstDayofWeek = Clinic.WeekStartsOn

        Dim WorkDaysOfClinic As List(Of DayOfWeek) = Clinic.WorkingDays

        ' Non-work weekdays are the complement of the clinic's working days, so an empty
        ' working-day list marks all seven days as non-work.
        If WorkDaysOfClinic IsNot Nothing Then

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Monday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Monday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Tuesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Tuesday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Wednesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Wednesday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Thursday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Thursday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Friday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Friday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Saturday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            End If

            If Not WorkDaysOfClinic.Contains(DayOfWeek.Sunday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
            End If

        Else

            m_FirstDayofWeek = DayOfWeek.Monday

            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)

        End If

        ' The holiday dates are copied only when the holiday list is not Nothing; with no holidays
        ' the date list stays empty.
        If m_HoliDays IsNot Nothing Then
            For Each Holiday In m_HoliDays
                m_ListOfHoliDays.Add(Holiday.HolidayDate)
            Next
        End If

    End Sub
#End Region

End Class
