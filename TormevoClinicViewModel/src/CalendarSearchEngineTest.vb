' Search ignores its criteria and builds a fixed, in-memory calendar result from scratch. It
' returns a SummaryDaySummary of eight SummaryDay entries, on days 12 through 25 of the current
' month. Each day gets one or two ResourceDay objects from CreateNewResourceDay. These are filled
' with time slots from CreateNewTimeSlot, morning and night blocked periods from
' InitializeBlockedTimes and, on some days, scheduled events from CreateNewCalendarEvent. Every
' time is produced by the Day overloads, which add hours and minutes to a date's DayAtMidnight
' value. Event IDs come from the EventIDEnumerator counter, which keeps counting across calls on
' the same instance.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class CalendarSearchEngineTest
    Inherits CalendarSearchEngineBase


    ''' <summary>
    ''' Backing counter for EventIDEnumerator. It starts at 0 and is only ever incremented, so the
    ''' first ID handed out is 1.
    ''' </summary>
    Protected m_EventIDEnumerator As Integer = 0
    ''' <summary>
    ''' Reading this property has a side effect: each Get adds 1 before returning. Two reads
    ''' therefore give 1 and then 2. Search builds two events per call, so a second Search on the
    ''' same object gives its events 3 and 4 rather than starting again.
    ''' </summary>
    Protected ReadOnly Property EventIDEnumerator As Integer
        Get
            m_EventIDEnumerator += 1
            Return m_EventIDEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Criteria is never read. Every call returns a newly built object graph with the same days,
    ''' slots and events. Results differ only in event IDs and in the month, which follows Today.
    ''' Days are added to SDS in ascending date order, and that is the order of the returned
    ''' collection.
    ''' </summary>
    Public Overrides Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary
        Dim SDS As New SummaryDaySummary()

        'Days
        Dim SD As New SummaryDay()
        Dim RD As ResourceDay
        Dim TS As List(Of TimeSlot)
        Dim SE As List(Of ICalendarEvent)

        'Sample DayData
        SD.Date = New Date(Today.Year, Today.Month, 12)

        ' Every SummaryDay gets its own new CalendarGroup. Group IDs 1 and 2 repeat across days
        ' while the group names differ.
        SD.Description = "Clinic 1 - Scheduled Events"
        SD.Group = New CalendarGroup() With {.ID = 1, .Name = "CG1", .GroupType = CalendarGroupType.Clinic}

        RD = CreateNewResourceDay(SD.Date, "RD1", 1, CalendarResourceType.Staff)
        SE = New List(Of ICalendarEvent)
        ' Runs from 8:00 to 9:00, starting exactly where the 0:00 to 8:00 morning block from
        ' InitializeBlockedTimes ends. On a fresh instance its ID is 1, taken from
        ' EventIDEnumerator.
        SE.Add(CreateNewCalendarEvent(Day(SD.Date, 8), Day(SD.Date, 9), 2, "Initial Certification", "Room 101", CreateDefaultAttendees()))

        RD.ScheduledEvents = SE

        ' Slots here overlap freely: the nine below cover 9:00 to 19:00, and four of them are
        ' identical. Nothing in this class rejects overlapping or repeated slots.
        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 10, 30), "Food Issuance", New CalendarEventSubType() With {.Name = "Food Issuance", .ID = 1, .Description = "Food Issuance"}))
        ' Day(SD.Date, 15, 3) is 15:03, not 15:30, because the third argument is minutes added
        ' after the hours.
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 12, 10), Day(SD.Date, 15, 3), "Subsequent Certification", New CalendarEventSubType() With {.Name = "Subsequent Certification", .ID = 2, .Description = "Subsequent Certification"}))
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 14), "Nutrition Education", New CalendarEventSubType() With {.Name = "Nutrition Education", .ID = 3, .Description = "Nutrition Education"}))
        ' SlotType 2 makes CreateNewTimeSlot build an "Overbooking" type with PrecedenceID 2 that
        ' still counts as available. Its range of 11:00 to 19:00 ends before the 20:00 night
        ' block.
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 11), Day(SD.Date, 19), "OverbookedTime", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}, 2))
        ' Each of the four identical 9:00 to 17:00 slots gets its own CalendarEventSubType
        ' instance. The limits CreateNewTimeSlot writes onto the subtype therefore land on
        ' separate objects.
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 17), "Initial Certification", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}))
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 17), "Initial Certification", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}))
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 17), "Initial Certification", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}))
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 9), Day(SD.Date, 17), "Initial Certification", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}))
        ' SlotType 3 gives the "Conflicted" type, the only case with IsAvailable False and
        ' EffectsEventsPanel True.
        TS.Add(CreateNewTimeSlot(Day(SD.Date, 10), Day(SD.Date, 15), "ConflictedTime", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}, 3))

        RD.TimeSlots = TS

        ' Every day that has slots gets the same two ranges, 0:00 to 8:00 and 20:00 to 24:00. The
        ' list is built fresh on each call, so no two ResourceDays share it.
        RD.BlockedTimes = InitializeBlockedTimes(SD.Date)
        SD.ResourceDays.Add(RD)

        SDS.Add(SD)

        Dim SD1 As New SummaryDay() With {.Description = "Clinic 1 - Scheduled Events"}
        ' Day numbers 12 to 25 exist in every month, so New Date(Today.Year, Today.Month, n)
        ' cannot fail whatever the current month is.
        SD1.Date = New Date(Today.Year, Today.Month, 14)
        SD1.Group = New CalendarGroup() With {.ID = 1, .Name = "CG2", .GroupType = CalendarGroupType.Clinic}
        Dim RD1 As ResourceDay = CreateNewResourceDay(SD1.Date, "RD2", 1, CalendarResourceType.Staff)
        SE = New List(Of ICalendarEvent)
        ' Runs from 11:00 to 11:45 on day 14. On a fresh instance it is the second event built, so
        ' it gets ID 2.
        SE.Add(CreateNewCalendarEvent(Day(SD1.Date, 11), Day(SD1.Date, 11, 45), 2, "Food Issuance", "Room 103", CreateDefaultAttendees()))
        RD1.ScheduledEvents = SE

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD1.Date, 9), Day(SD1.Date, 10, 30), "Nutrition Education", New CalendarEventSubType() With {.Name = "Nutrition Education", .ID = 3, .Description = "Nutrition Education"}))
        TS.Add(CreateNewTimeSlot(Day(SD1.Date, 12, 10), Day(SD1.Date, 15, 3), "Initial Certification", New CalendarEventSubType() With {.Name = "Initial Certification", .ID = 4, .Description = "Initial Certification"}))

        RD1.TimeSlots = TS

        ' Passes RD1.Date where other days pass the SummaryDay date; both hold the same value,
        ' because CreateNewResourceDay copied SD1.Date into the ResourceDay.
        RD1.BlockedTimes = InitializeBlockedTimes(RD1.Date)
        SD1.ResourceDays.Add(RD1)

        SDS.Add(SD1)

        Dim SD2 As New SummaryDay() With {.Description = "Clinic 1 - Scheduled Events"}
        SD2.Date = New Date(Today.Year, Today.Month, 16)
        SD2.Group = New CalendarGroup() With {.ID = 2, .Name = "CG3", .GroupType = CalendarGroupType.Clinic}
        ' No ScheduledEvents are assigned on day 16 or day 20, unlike day 17, which gets an
        ' explicitly empty list.
        Dim RD2_1 As ResourceDay = CreateNewResourceDay(SD2.Date, "RD3", 1, CalendarResourceType.Staff)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD2.Date, 9), Day(SD2.Date, 10, 30), "Nutrition Education", New CalendarEventSubType() With {.Name = "Nutrition Education", .ID = 3, .Description = "Nutrition Education"}))
        TS.Add(CreateNewTimeSlot(Day(SD2.Date, 13), Day(SD2.Date, 17), "Nutrition Education", New CalendarEventSubType() With {.Name = "Nutrition Education", .ID = 3, .Description = "Nutrition Education"}))

        RD2_1.TimeSlots = TS

        RD2_1.BlockedTimes = InitializeBlockedTimes(SD2.Date)

        ' A second resource on the same day takes ID 2 and its own slots and blocked times, so
        ' this SummaryDay carries two ResourceDays.
        Dim RD2_2 As ResourceDay = CreateNewResourceDay(SD2.Date, "RD3-2", 2, CalendarResourceType.Staff)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD2.Date, 11), Day(SD2.Date, 13, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))

        RD2_2.TimeSlots = TS
        RD2_2.BlockedTimes = InitializeBlockedTimes(SD2.Date)

        ' RD2_1 is added before RD2_2, so ResourceDays lists resource ID 1 first; day 20 follows
        ' the same order.
        SD2.ResourceDays.Add(RD2_1)
        SD2.ResourceDays.Add(RD2_2)

        SDS.Add(SD2)

        Dim SD3 As New SummaryDay() With {.Description = "Clinic 1 - Scheduled Events"}
        SD3.Date = New Date(Today.Year, Today.Month, 17)
        SD3.Group = New CalendarGroup() With {.ID = 1, .Name = "CG4", .GroupType = CalendarGroupType.Clinic}
        ' The only resource built with CalendarResourceType.Location; all others use Staff.
        Dim RD3 As ResourceDay = CreateNewResourceDay(SD3.Date, "RD4", 1, CalendarResourceType.Location)
        ' An explicitly empty list, as opposed to days where ScheduledEvents is never assigned.
        RD3.ScheduledEvents = New List(Of ICalendarEvent)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD3.Date, 9), Day(SD3.Date, 10, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))

        RD3.TimeSlots = TS

        RD3.BlockedTimes = InitializeBlockedTimes(SD3.Date)
        SD3.ResourceDays.Add(RD3)

        SDS.Add(SD3)

        Dim SD4 As New SummaryDay()
        SD4.Date = New Date(Today.Year, Today.Month, 20)
        SD4.Description = "Clinic 1 - Scheduled Events"
        SD4.Group = New CalendarGroup() With {.ID = 1, .Name = "CG5", .GroupType = CalendarGroupType.Clinic}
        Dim RD4 As ResourceDay = CreateNewResourceDay(SD4.Date, "RD5", 1, CalendarResourceType.Staff)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD4.Date, 9), Day(SD4.Date, 10, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))

        RD4.TimeSlots = TS
        RD4.BlockedTimes = InitializeBlockedTimes(SD4.Date)

        Dim RD51 As ResourceDay = CreateNewResourceDay(SD4.Date, "RD5-2", 2, CalendarResourceType.Staff)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD4.Date, 11), Day(SD4.Date, 13, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))
        RD51.TimeSlots = TS

        RD51.BlockedTimes = InitializeBlockedTimes(SD4.Date)

        SD4.ResourceDays.Add(RD4)
        SD4.ResourceDays.Add(RD51)

        SDS.Add(SD4)

        Dim SD5 As New SummaryDay()
        SD5.Date = New Date(Today.Year, Today.Month, 21)
        SD5.Description = "Clinic 1 - Scheduled Events"
        SD5.Group = New CalendarGroup() With {.ID = 1, .Name = "CG6", .GroupType = CalendarGroupType.Clinic}
        Dim RD5 As ResourceDay = CreateNewResourceDay(SD5.Date, "RD6", 1, CalendarResourceType.Staff)

        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD5.Date, 9), Day(SD5.Date, 10, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))

        RD5.TimeSlots = TS

        RD5.BlockedTimes = InitializeBlockedTimes(SD5.Date)
        SD5.ResourceDays.Add(RD5)

        SDS.Add(SD5)

        ' Blocked-day sample: IsBlockedDay is True, and its ResourceDay gets no slots, events or
        ' blocked times. Its CalendarGroup has no Name set.
        Dim SD6 As New SummaryDay() With {.Description = "Test Blocked Day"}
        SD6.Date = New Date(Today.Year, Today.Month, 24)
        SD6.Group = New CalendarGroup() With {.ID = 1, .GroupType = CalendarGroupType.Clinic}
        Dim RD6 As ResourceDay = CreateNewResourceDay(SD6.Date, "RD7", 1, CalendarResourceType.Staff)
        SD6.IsBlockedDay = True

        SD6.ResourceDays.Add(RD6)

        SDS.Add(SD6)

        Dim SD7 As New SummaryDay() With {.Description = "Clinic 1 - Scheduled Events"}
        SD7.Date = New Date(Today.Year, Today.Month, 25)

        ' Day 25 uses group ID 2, as day 16 does, with one staff resource and a single 9:00 to
        ' 10:30 slot.
        SD7.Group = New CalendarGroup() With {.ID = 2, .Name = "CG8", .GroupType = CalendarGroupType.Clinic}
        Dim RD7 As ResourceDay = CreateNewResourceDay(SD7.Date, "RD8", 1, CalendarResourceType.Staff)


        TS = New List(Of TimeSlot)
        'Availability
        TS.Add(CreateNewTimeSlot(Day(SD7.Date, 9), Day(SD7.Date, 10, 30), "BreastFeeding Education", New CalendarEventSubType() With {.Name = "BreastFeeding Education", .ID = 5, .Description = "BreastFeeding"}))

        RD7.TimeSlots = TS

        RD7.BlockedTimes = InitializeBlockedTimes(SD7.Date)
        SD7.ResourceDays.Add(RD7)

        SDS.Add(SD7)


        Return SDS
    End Function

    ''' <summary>
    ''' Date, Description and the nested CalendarResource's Name and Description all take
    ''' ResourceName. ID defaults to 1 and type to Staff, so callers pass 2 only for a second
    ''' resource on the same day.
    ''' </summary>
    Private Function CreateNewResourceDay(ByVal StartDate As Date, ByVal ResourceName As String, Optional ByVal ID As Integer = 1, Optional ByVal ResourceType As CalendarResourceType = CalendarResourceType.Staff) As ResourceDay
        Return New ResourceDay() With {.Date = StartDate,
                                       .Description = ResourceName,
                                       .Resource = New CalendarResource() With {.ID = ID,
                                                                                .Description = ResourceName,
                                                                                .Name = ResourceName,
                                                                                .ResourceType = ResourceType}}

    End Function


    ''' <summary>
    ''' Mutates the EventSubType it is given, setting the increment to 15, the maximum to 240 and
    ''' the minimum to 15. Every slot's subtype ends up with these limits whatever the caller set.
    ''' SlotType is copied into PrecedenceID and also selects the slot type's name and flags.
    ''' </summary>
    Private Function CreateNewTimeSlot(ByVal StartTime As Date, ByVal EndTime As Date, ByVal Description As String, ByVal EventSubType As CalendarEventSubType, Optional ByVal SlotType As Integer = 1) As TimeSlot
        Dim TS As New TimeSlot()
        EventSubType.IncreamentalDuration = 15
        EventSubType.MaximumTime = 240
        EventSubType.MinimumTime = 15

        Dim CST As ICalendarSlotType = New CalendarSlotType() With {.PrecedenceID = SlotType}

        TS.StartTime = StartTime
        TS.EndTime = EndTime
        TS.Description = Description
        TS.EventSubType = EventSubType

        With CST
            ' Only 1, 2 and 3 are handled. Any other value keeps its PrecedenceID but leaves Name
            ' and the flags at their defaults. Types 1 and 2 differ only in Name, while type 3
            ' marks the time as unavailable and affects both panels.
            Select Case SlotType
                Case 1
                    .Name = "Available"
                    .IsAvailable = True
                    .EffectsAvailabilityPanel = True
                    .EffectsEventsPanel = False
                Case 2
                    .Name = "Overbooking"
                    .IsAvailable = True
                    .EffectsAvailabilityPanel = True
                    .EffectsEventsPanel = False
                Case 3
                    .Name = "Conflicted"
                    .IsAvailable = False
                    .EffectsAvailabilityPanel = True
                    .EffectsEventsPanel = True
            End Select

        End With

        TS.SlotType = CST

        Return TS
    End Function

    ''' <summary>
    ''' The base for the two overloads below, which add hours and then minutes to this value.
    ''' </summary>
    Private Function Day(ByVal pickedDate As Date) As Date
        Return pickedDate.DayAtMidnight()
    End Function

    Private Function Day(ByVal pickedDate As Date, ByVal Hour As Integer) As Date
        Return Day(pickedDate).AddHours(Hour)
    End Function

    Private Function Day(ByVal pickedDate As Date, ByVal Hour As Integer, ByVal Minutes As Integer) As Date
        ' Example: Day(d, 12, 10) adds 12 hours and then 10 minutes, giving 12:10 when the base is
        ' midnight.
        Return Day(pickedDate, Hour).AddMinutes(Minutes)
    End Function

    Private Function InitializeBlockedTimes(ByVal pickedDate As Date) As IList(Of BlockedTime)
        Dim BTL As IList(Of BlockedTime) = New List(Of BlockedTime)
        BTL.Add(CreateNewBlockedTime(Day(pickedDate, 0), Day(pickedDate, 8), "Closed In the Morning", New BlockedTimeType))
        ' Day(pickedDate, 24) lands 24 hours after the base, so the night block ends at the start
        ' of the following day.
        BTL.Add(CreateNewBlockedTime(Day(pickedDate, 20), Day(pickedDate, 24), "Closed At Night", New BlockedTimeType))

        Return BTL
    End Function

    ''' <summary>
    ''' Copies its arguments onto a new BlockedTime. Callers pass a new default BlockedTimeType each
    ''' time, so no two blocked times share a type object.
    ''' </summary>
    Private Function CreateNewBlockedTime(ByVal StartTime As Date, ByVal EndTime As Date, ByVal Description As String, ByVal BlockedType As BlockedTimeType) As BlockedTime
        Dim BT As New BlockedTime
        BT.StartTime = StartTime
        BT.EndTime = EndTime
        BT.Description = Description
        BT.Type = BlockedType

        Return BT
    End Function


    ''' <summary>
    ''' Like CreateNewTimeSlot, it overwrites the subtype's increment and limits in place. The ID
    ''' again comes from EventIDEnumerator, so each call advances the shared counter.
    ''' </summary>
    Private Function CreateNewCalendarEvent(ByVal StartTime As Date, ByVal EndTime As Date, ByVal ID As Integer, ByVal Attendees As List(Of CalendarContact), ByVal EventType As CalendarEventType, ByVal EventSubType As CalendarEventSubType) As CalendarEvent
        Dim CE As New CalendarEvent
        EventSubType.IncreamentalDuration = 15
        EventSubType.MaximumTime = 240
        EventSubType.MinimumTime = 15

        CE.ID = EventIDEnumerator
        CE.StartTime = StartTime
        CE.EndTime = EndTime
        CE.Attendees = Attendees
        CE.EventSubType = EventSubType
        Return CE
    End Function

    ''' <summary>
    ''' Each event gets a fresh default subtype from CreateDefaultCalenderSubType. Subject and
    ''' Location carry the per-event text, while the subtype content is the same for every event
    ''' built here.
    ''' </summary>
    Private Function CreateNewCalendarEvent(ByVal StartTime As Date, ByVal EndTime As Date, ByVal ID As Integer, ByVal Subject As String, ByVal Location As String, Attendees As List(Of CalendarContact)) As CalendarEvent
        Dim CE As New CalendarEvent
        With CE
            .ID = EventIDEnumerator
            .StartTime = StartTime
            .EndTime = EndTime
            .Subject = Subject
            .Attendees = Attendees
            .Location = Location
            .EventSubType = CreateDefaultCalenderSubType()
        End With

        Return CE
    End Function

    ''' <summary>
    ''' Returns a new instance on each call, so events never share a subtype object. It has
    ''' EventType Meeting and ID 1 but no Name.
    ''' </summary>
    Private Function CreateDefaultCalenderSubType() As CalendarEventSubType
        Dim CEST As New CalendarEventSubType
        With CEST
            .Description = "Default Description"
            .EventType = CalendarEventType.Meeting
            .ID = 1

            .IncreamentalDuration = 15
            .MaximumTime = 240
            .MinimumTime = 15
        End With

        Return CEST
    End Function


    ''' <summary>
    ''' Returns a new list of three staff contacts with IDs 1 to 3 on every call. Events built with
    ''' it hold separate lists even though the contents match.
    ''' </summary>
    Private Function CreateDefaultAttendees() As List(Of CalendarContact)
        Dim Attendees As New List(Of CalendarContact)

        Attendees.Add(New CalendarContact() With {.ID = 1, .FirstName = "Alex", .LastName = "Sample", .AttendeeType = CalendarContactType.WICStaff, .Email = "Alex.Sample@clinic.example"})
        Attendees.Add(New CalendarContact() With {.ID = 2, .FirstName = "Sam", .LastName = "Sample", .AttendeeType = CalendarContactType.WICStaff, .Email = "Sam.Sample@clinic.example"})
        Attendees.Add(New CalendarContact() With {.ID = 3, .FirstName = "Robin", .LastName = "Sample", .AttendeeType = CalendarContactType.WICStaff, .Email = "Robin.Sample@clinic.example"})

        Return Attendees
    End Function

End Class
