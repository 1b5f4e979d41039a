' Builds a day-by-day summary of the current clinic's master calendar for an inclusive date range,
' with one SummaryDay per date. The constructor first loads the clinic-wide defaults (non-working
' weekdays, holiday dates and default opening hours), then lists every date in the range, then
' calls LoadCalendarData. That order matters because LoadCalendarData reads those defaults and the
' date list. LoadCalendarData makes three passes over data fetched per date: asset slots, staff
' and unassigned appointment slots, and clinic hours. The clinic-hours pass turns opening periods
' into blocked gaps through FindBlockedTimes.
Imports Tormevo.Model
Imports Tormevo.Framework
Public Class MasterCalendarVM
    Private m_StartDate As System.DateTime
    Private m_EndDate As System.DateTime
    ''' <summary>
    ''' Holds every date from start to end, inclusive. LoadCalendarData looks each fetched date up
    ''' with Single, so each returned date must match exactly one SummaryDay built from this list.
    ''' </summary>
    Private m_SelectedDates As New System.Collections.Generic.List(Of Date)
    Private m_AppointmentTypes As New List(Of Tormevo.Model.AppointmentType)
    ''' <summary>
    ''' Weekdays absent from the clinic's working days. A date with no clinic hours of its own that
    ''' falls on one of these days is blocked for the whole day.
    ''' </summary>
    Private m_ListOfNonWorkDaysOfWeek As List(Of System.DayOfWeek)
    Private m_FirstDayofWeek As System.DayOfWeek
    Private m_ListOfHoliDays As List(Of Date)
    Private m_ClinicDefaultHoursOfOperation As List(Of Tormevo.Model.ClinicDefaultHoursOfOperation)
    ''' <summary>
    ''' Replaced with a new collection on each LoadCalendarData call, so any reference taken earlier
    ''' stops seeing updates.
    ''' </summary>
    Private m_CalendarDays As ThreadSafeObservableCollection(Of SummaryDay)
    Public Property CalendarDays As ThreadSafeObservableCollection(Of SummaryDay)
        Get
            Return m_CalendarDays
        End Get
        Set(value As ThreadSafeObservableCollection(Of SummaryDay))
            m_CalendarDays = value
        End Set
    End Property
    Public Sub New()
        ' Defaults to the whole current month, for example 1 to 29 February in a leap year,
        ' because DaysInMonth supplies the last day.
        Me.New(New Date(Date.Now.Year, Date.Now.Month, 1), New Date(Date.Now.Year, Date.Now.Month, Date.DaysInMonth(Date.Now.Year, Date.Now.Month)))
    End Sub
    Public Sub New(ByVal StartDate As System.DateTime, ByVal EndDate As System.DateTime)
        m_StartDate = StartDate
        m_EndDate = EndDate
        IntitialiseDefaultSettingsforClinic()
        ' The loop compares only the date parts, so a time of day on EndDate still includes that
        ' day. Each added date keeps StartDate's time of day, and an EndDate before StartDate
        ' leaves the list empty.
        Dim CurrentDate As System.DateTime = m_StartDate
        Do Until CurrentDate.Date > m_EndDate.Date
            m_SelectedDates.Add(CurrentDate)
            CurrentDate = CurrentDate.AddDays(1)
        Loop
        m_AppointmentTypes = Model.Clinic.Current.AppointmentTypes
        ' Runs last, because it needs both the date list and the defaults loaded above.
        LoadCalendarData()
    End Sub

    Private Sub IntitialiseDefaultSettingsforClinic()
        m_ListOfNonWorkDaysOfWeek = New List(Of System.DayOfWeek)
        m_ListOfHoliDays = New List(Of Date)
        Dim Holidays As List(Of Holiday) = AppointmentModule.GetAllClinicHolidays(ClinicConfiguration.Current.ClinicID)
        m_FirstDayofWeek = Model.Clinic.Current.WeekStartsOn
        Dim WorkingDays As List(Of System.DayOfWeek) = Model.Clinic.Current.WorkingDays
        ' Each weekday missing from WorkingDays becomes a non-working day. For example,
        ' WorkingDays of Monday to Friday gives Saturday and Sunday.
        If WorkingDays IsNot Nothing Then
            If Not WorkingDays.Contains(DayOfWeek.Monday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Monday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Tuesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Tuesday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Wednesday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Wednesday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Thursday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Thursday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Friday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Friday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Saturday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            End If
            If Not WorkingDays.Contains(DayOfWeek.Sunday) Then
                m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
            End If
        Else
            ' With no working-day setting, the week starts on Monday and Saturday and Sunday are
            ' non-working days.
            m_FirstDayofWeek = DayOfWeek.Monday
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Saturday)
            m_ListOfNonWorkDaysOfWeek.Add(DayOfWeek.Sunday)
        End If

        ' Holiday dates are later matched with List.Contains, which needs exact DateTime equality,
        ' so a time part on either side prevents a match.
        If Holidays IsNot Nothing Then
            For Each Holiday In Holidays
                m_ListOfHoliDays.Add(Holiday.HolidayDate)
            Next
        End If

        ' These default hours apply only to dates that have no clinic hours of their own.
        m_ClinicDefaultHoursOfOperation = AppointmentModule.GetClinicDefaultHoursOfOperation(Model.Clinic.Current.ID)
    End Sub
    ''' <summary>
    ''' Takes the slot's date from ForDate and the time from the TimeSpan's hours, minutes and
    ''' seconds. Any days or milliseconds in the TimeSpan are dropped. The slot is labelled with the
    ''' appointment type's name and ID.
    ''' </summary>
    Private Function CreateNewTimeSlot(ByVal ForDate As DateTime, ByVal StartTime As TimeSpan, ByVal EndTime As TimeSpan, MasterCalendarSlotAppointmentType As Model.MasterCalendarSlotAppointmentType) As TimeSlot
        Dim NewTimeSlot As New TimeSlot
        NewTimeSlot.StartTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, StartTime.Hours, StartTime.Minutes, StartTime.Seconds)
        NewTimeSlot.EndTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, EndTime.Hours, EndTime.Minutes, EndTime.Seconds)
        NewTimeSlot.EventSubType = New CalendarEventSubType With {.Name = MasterCalendarSlotAppointmentType.AppointmentType.Name, .ID = MasterCalendarSlotAppointmentType.AppointmentTypeID, .Description = MasterCalendarSlotAppointmentType.AppointmentType.Name}
        Return NewTimeSlot
    End Function
    ''' <summary>
    ''' Same time handling as the overload above, but labelled with the placeholder ID -1 and the
    ''' description "Default".
    ''' </summary>
    Private Function CreateNewTimeSlot(ByVal ForDate As DateTime, ByVal StartTime As TimeSpan, ByVal EndTime As TimeSpan) As TimeSlot
        Dim NewTimeSlot As New TimeSlot
        NewTimeSlot.StartTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, StartTime.Hours, StartTime.Minutes, StartTime.Seconds)
        NewTimeSlot.EndTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, EndTime.Hours, EndTime.Minutes, EndTime.Seconds)
        NewTimeSlot.EventSubType = New CalendarEventSubType With {.Name = " ", .ID = -1, .Description = "Default"}
        Return NewTimeSlot
    End Function
    ''' <summary>
    ''' Uses the same date-plus-time construction as CreateNewTimeSlot.
    ''' </summary>
    Private Function CreateNewBlockedTime(ByVal ForDate As DateTime, ByVal StartTime As TimeSpan, ByVal EndTime As TimeSpan) As BlockedTime
        Dim NewBlockedTime As New BlockedTime
        NewBlockedTime.StartTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, StartTime.Hours, StartTime.Minutes, StartTime.Seconds)
        NewBlockedTime.EndTime = New DateTime(ForDate.Year, ForDate.Month, ForDate.Day, EndTime.Hours, EndTime.Minutes, EndTime.Seconds)
        Return NewBlockedTime
    End Function
    ''' <summary>
    ''' Returns the closed gaps around the open periods: from midnight to one second before the
    ''' first start, from each end to one second before the next start, and from the last end to
    ''' 23:59:59. Starts and ends are paired by index, so both lists must be sorted and of equal
    ''' length. For example, starts 08:00 and 13:00 with ends 12:00 and 17:00 give
    ''' 00:00:00–07:59:59, 12:00–12:59:59 and 17:00–23:59:59. Empty lists give no blocked times.
    ''' </summary>
    Private Function FindBlockedTimes(ByVal ForDate As DateTime, ByVal StartTimeSlots As List(Of TimeSpan), ByVal EndTimeSlots As List(Of TimeSpan)) As List(Of BlockedTime)
        Dim BlockedTimes As New List(Of BlockedTime)
        If StartTimeSlots.Count = 1 Then
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, New TimeSpan(0, 0, 0), StartTimeSlots(0).Add(-(New TimeSpan(0, 0, 1)))))
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(EndTimeSlots.Count - 1), New TimeSpan(23, 59, 59)))
        End If
        If StartTimeSlots.Count = 2 Then
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, New TimeSpan(0, 0, 0), StartTimeSlots(0).Add(-(New TimeSpan(0, 0, 1)))))
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(EndTimeSlots.Count - 2), StartTimeSlots(EndTimeSlots.Count - 1).Add(-(New TimeSpan(0, 0, 1)))))
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(EndTimeSlots.Count - 1), New TimeSpan(23, 59, 59)))
        ElseIf StartTimeSlots.Count > 2 Then
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, New TimeSpan(0, 0, 0), StartTimeSlots(0).Add(-(New TimeSpan(0, 0, 1)))))
            Dim intMax As Integer = StartTimeSlots.Count - 2
            If intMax > 0 Then
                For intMin As Integer = 0 To (intMax)
                    BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(intMin), StartTimeSlots(intMin + 1).Add(-(New TimeSpan(0, 0, 1)))))
                Next
            Else
                BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(0), StartTimeSlots(1).Add(-(New TimeSpan(0, 0, 1)))))
            End If
            BlockedTimes.Add(CreateNewBlockedTime(ForDate, EndTimeSlots(EndTimeSlots.Count - 1), New TimeSpan(23, 59, 59)))
        End If
        Return BlockedTimes
    End Function

    ''' <summary>
    ''' Rebuilds CalendarDays as one empty SummaryDay per selected date, then fills them in three
    ''' passes: asset slots, appointment slots, and the clinic's blocked hours.
    ''' </summary>
    Public Sub LoadCalendarData()
        m_CalendarDays = New ThreadSafeObservableCollection(Of SummaryDay)
        For Each SelectedDate In m_SelectedDates
            Dim CalendarDay As New SummaryDay With {.Date = SelectedDate}
            m_CalendarDays.Add(CalendarDay)
        Next

        Dim MasterCalendarDayAssets As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayAsset))) = Model.MasterCalendarDayAsset.GetMasterCalendarDayAssetsForSelectedDates(Model.Clinic.Current.ID, m_SelectedDates)
        Dim Assets As List(Of Model.Asset) = AppointmentModule.GetAllAssetsByLocationID(Model.Clinic.Current.ID, LocationContext.Clinic)
        For Each MasterCalendarDayAsset In MasterCalendarDayAssets
            ' Single throws if a returned date is not among the selected dates, or matches more
            ' than one.
            Dim CalendarDay As SummaryDay = m_CalendarDays.Where(Function(_Item) _Item.Date = MasterCalendarDayAsset.Item1).Single
            ' A resource day is created for every clinic asset, but only on days that have at
            ' least one asset entry, so some assets can show with no slots.
            If MasterCalendarDayAsset.Item2 IsNot Nothing AndAlso MasterCalendarDayAsset.Item2.Count > 0 Then
                For Each Asset In Assets
                    CalendarDay.ResourceDays.Add(New ResourceDay With {.Resource = New CalendarResource With {.ID = Asset.ID, .Name = Asset.Name, .ResourceType = CalendarResourceType.Asset}})
                Next
                For Each DayAsset In MasterCalendarDayAsset.Item2
                    ' Single throws if a day asset refers to an asset missing from the clinic's
                    ' asset list.
                    Dim Resource As IResourceDay = CalendarDay.ResourceDays.Where(Function(_Item) _Item.Resource.ID = DayAsset.AssetID).Single
                    Resource.TimeSlots.Add(CreateNewTimeSlot(MasterCalendarDayAsset.Item1, DayAsset.StartTime, DayAsset.EndTime))
                Next
            Else

            End If
        Next

        Dim MasterCalendarSlots As List(Of Tuple(Of Date, List(Of Model.MasterCalendarSlot))) = Model.MasterCalendarSlot.GetMasterCalendarSlotsForSelectedDates(Model.Clinic.Current.ID, m_SelectedDates)
        For Each MasterCalendarSlot In MasterCalendarSlots
            Dim CalendarDay As SummaryDay = m_CalendarDays.Where(Function(_Item) _Item.Date = MasterCalendarSlot.Item1).Single
            If MasterCalendarSlot.Item2 IsNot Nothing AndAlso MasterCalendarSlot.Item2.Count > 0 Then
                Dim TimeSlots As New List(Of TimeSlot)

                For Each TimeSlot In MasterCalendarSlot.Item2
                    ' Each staff slot gets its own ResourceDay, so a staff member with two slots
                    ' on one day appears twice. The slot also gets one TimeSlot per appointment
                    ' type, all with the same start and end.
                    If TimeSlot.WICStaffID.HasValue Then
                        Dim StaffResourceDay As ResourceDay = New ResourceDay With {.Resource = New CalendarResource With {.ID = TimeSlot.WICStaffID.Value, .Name = TimeSlot.WICStaff.Person.FullName, .ResourceType = CalendarResourceType.Staff}}
                        For Each AppointmentType In TimeSlot.AppointmentTypes
                            StaffResourceDay.TimeSlots.Add(CreateNewTimeSlot(MasterCalendarSlot.Item1, TimeSlot.StartTime, TimeSlot.EndTime, AppointmentType))
                        Next
                        CalendarDay.ResourceDays.Add(StaffResourceDay)
                    Else
                        ' Unassigned slots build up in one list per day, which then replaces
                        ' CalendarDay.TimeSlots. Reassigning it on every iteration leaves the
                        ' same, fuller list in place.
                        For Each AppointmentType In TimeSlot.AppointmentTypes
                            TimeSlots.Add(CreateNewTimeSlot(MasterCalendarSlot.Item1, TimeSlot.StartTime, TimeSlot.EndTime, AppointmentType))
                        Next
                        CalendarDay.TimeSlots = TimeSlots
                    End If

                Next
            Else

            End If
        Next
        Dim MasterCalendarClinicHours As List(Of Tuple(Of Date, List(Of Model.MasterCalendarDayClinicHour))) = Model.MasterCalendarDayClinicHour.GetMasterCalendarDayClinicHoursForSelectedDates(Model.Clinic.Current.ID, m_SelectedDates)
        For Each MasterCalendarClinicHour In MasterCalendarClinicHours
            Dim CalendarDay As SummaryDay = m_CalendarDays.Where(Function(_Item) _Item.Date = MasterCalendarClinicHour.Item1).Single
            ' One clinic location resource is added for every date returned here, after the asset
            ' and staff resources.
            Dim CalendarDayResourceForClinic As ResourceDay = New ResourceDay With {.Resource = New CalendarResource With {.ID = Model.Clinic.Current.ID, .Name = Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location}}
            If MasterCalendarClinicHour.Item2 IsNot Nothing AndAlso MasterCalendarClinicHour.Item2.Count > 0 Then
                ' Starts and ends are sorted separately, so FindBlockedTimes pairs the nth
                ' earliest start with the nth earliest end.
                Dim StartTimeSlots As List(Of TimeSpan) = (From _TimeSlot In MasterCalendarClinicHour.Item2
                                                           Order By _TimeSlot.StartTime
                                                           Select _TimeSlot.StartTime).ToList
                Dim EndTimeSlots As List(Of TimeSpan) = (From _TimeSlot In MasterCalendarClinicHour.Item2
                                                         Order By _TimeSlot.EndTime
                                                         Select _TimeSlot.EndTime).ToList
                CalendarDayResourceForClinic.BlockedTimes = FindBlockedTimes(MasterCalendarClinicHour.Item1, StartTimeSlots, EndTimeSlots)
            Else
                ' A day with no clinic hours of its own uses the default hours, unless it is a
                ' holiday or a non-working weekday. If the default hours list is empty,
                ' FindBlockedTimes returns nothing and the day has no blocked time.
                If Not m_ListOfHoliDays.Contains(MasterCalendarClinicHour.Item1) AndAlso Not m_ListOfNonWorkDaysOfWeek.Contains(MasterCalendarClinicHour.Item1.DayOfWeek) Then
                    Dim StartTimeSlots As List(Of TimeSpan) = (From _TimeSlot In m_ClinicDefaultHoursOfOperation
                                                               Order By _TimeSlot.StartTime
                                                               Select _TimeSlot.StartTime).ToList
                    Dim EndTimeSlots As List(Of TimeSpan) = (From _TimeSlot In m_ClinicDefaultHoursOfOperation
                                                             Order By _TimeSlot.EndTime
                                                             Select _TimeSlot.EndTime).ToList
                    CalendarDayResourceForClinic.BlockedTimes = FindBlockedTimes(MasterCalendarClinicHour.Item1, StartTimeSlots, EndTimeSlots)
                Else
                    Dim BlockedTimes As New List(Of BlockedTime)
                    ' Holidays and non-working weekdays are blocked from 00:00:00 to 23:59:59.
                    BlockedTimes.Add(CreateNewBlockedTime(MasterCalendarClinicHour.Item1, New TimeSpan(0, 0, 0), New TimeSpan(23, 59, 59)))
                    CalendarDayResourceForClinic.BlockedTimes = BlockedTimes
                End If
            End If
            ' Added whether or not the day has its own hours, so every date returned by the
            ' clinic-hours query gets a location resource.
            CalendarDay.ResourceDays.Add(CalendarDayResourceForClinic)

        Next

    End Sub
End Class
