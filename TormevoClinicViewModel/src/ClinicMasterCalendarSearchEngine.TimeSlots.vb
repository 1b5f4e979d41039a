Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    ''' <summary>
    ''' Merges the active nutrition education classes into calendar data with one SummaryDay per
    ''' distinct ScheduledDate, returning the caller's CalendarData (changed in place) when one is
    ''' given, otherwise a new summary. Inside a day, a class goes on its staff member's resource
    ''' row when it has a WICStaffID, else on the clinic's location row, and each class is then
    ''' passed to AddClassToResourceDay with its day and row.
    ''' </summary>
    Private Function BuildCalendarData(nutritionEducationClasses As List(Of Model.NutritionEducationClass), Optional CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary
        Dim lCalendarData As New SummaryDaySummary
        ' Reusing the caller's summary lets this method and the staff event overload fill the same
        ' days across calls; the instance made on the line above is then dropped.
        If CalendarData IsNot Nothing Then lCalendarData = CalendarData
        ' A Nothing list returns the calendar data unchanged, which is an empty summary when none
        ' was passed.
        If nutritionEducationClasses IsNot Nothing Then
            '-- Build Master Calendar Data
            Dim groupByNeCs =
            From _nec In nutritionEducationClasses
            Where _nec.IsActive
            Order By _nec.ScheduledDate
            Group By
                _nec.ScheduledDate
            Into Group

            '-- Loop Through Grouped Calendar Data
            For Each groupDay In groupByNeCs

                ' SingleOrDefault on the next line throws InvalidOperationException if the summary
                ' already holds two days with this Date, so each date must appear at most once in
                ' the calendar data.
                Dim currentGroupDateTime As DateTime = groupDay.ScheduledDate
                '-- Get Calendar Group
                Dim existingCalendarDay As ICalendarSummary = lCalendarData.SingleOrDefault(Function(_ecd) _ecd.Date = currentGroupDateTime)
                ' Only a day that is both new and given at least one item is added to the summary
                ' after the loop.
                Dim isNewCalendarDay As Boolean = False
                Dim calendarDay As SummaryDay

                ' New days are grouped under the clinic, with its ID and name taken from Clinic;
                ' an existing day keeps its group and receives more rows and classes.
                If existingCalendarDay Is Nothing Then
                    '-- Create New Calendar Day
                    calendarDay = New SummaryDay With {
                        .Date = currentGroupDateTime,
                        .Group = New CalendarGroup With {
                            .ID = Clinic.ID,
                            .Name = Clinic.ClinicName,
                            .Description = Clinic.ClinicName,
                            .GroupType = CalendarGroupType.CLINIC}
                    }
                Else
                    ' The cast throws InvalidCastException unless every entry in the summary is a
                    ' SummaryDay.
                    calendarDay = CType(existingCalendarDay, SummaryDay)
                End If

                '-- Get Calendar Resource
                Dim calendarResourceDay1 As IResourceDay = Nothing
                Dim currentResourceID As Integer
                For Each nec In groupDay.Group
                    isNewCalendarDay = True
                    ' Classes with a staff member are keyed by that staff ID, and classes without
                    ' one by Clinic.ID. Rows are found by Resource.ID alone, so one row serves
                    ' every class with the same key on this day.
                    If nec.WICStaffID IsNot Nothing Then
                        currentResourceID = nec.WICStaffID.Value
                        ' More than one row with this ID on the day would make SingleOrDefault
                        ' throw.
                        Dim CalendarResourceDay As IResourceDay = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = currentResourceID).SingleOrDefault
                        If CalendarResourceDay Is Nothing Then
                            '-- Create Calendar Resource Day
                            CalendarResourceDay = New ResourceDay With {
                                .Description = nec.WICStaff.Name,
                                .Date = currentGroupDateTime,
                                .Resource = New CalendarResource With {
                                    .ID = currentResourceID,
                                    .Name = nec.WICStaff.Name,
                                    .Description = .Name,
                                    .ResourceType = CalendarResourceType.STAFF
                                }}
                            ' The row is added to the day before the class is attached, so later
                            ' classes for the same staff member on this date find it instead of
                            ' making a second row.
                            calendarDay.ResourceDays.Add(CalendarResourceDay)
                        End If
                        Call AddClassToResourceDay(calendarDay, CalendarResourceDay, nec)
                    Else
                        ' Every class without staff on this date shares one clinic location row.
                        ' AddToNodeList is set False on that row.
                        calendarResourceDay1 = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = Clinic.ID).SingleOrDefault
                        If calendarResourceDay1 Is Nothing Then
                            '-- Create New Clinic Resource Day
                            calendarResourceDay1 = New ResourceDay With {
                            .Description = Clinic.ClinicName,
                            .Date = currentGroupDateTime,
                            .Resource = New CalendarResource With {
                                .ID = Clinic.ID,
                                .Name = Clinic.ClinicName,
                                .Description = .Name,
                                .ResourceType = CalendarResourceType.LOCATION,
                                .AddToNodeList = False}
                           }
                            ' The row is stored on the day at once so the lookup above finds it
                            ' for the next staff-less class.
                            calendarDay.ResourceDays.Add(calendarResourceDay1)
                        End If
                        Call AddClassToResourceDay(calendarDay, calendarResourceDay1, nec)
                    End If
                Next

                '-- If Calendar Date Is New
                If existingCalendarDay Is Nothing AndAlso
                                                            isNewCalendarDay Then
                    '-- Add Resource Day To Calendar
                    lCalendarData.Add(calendarDay)
                End If
            Next
        End If

        ' When CalendarData was given, this is that same object, now holding any new days.
        Return lCalendarData
    End Function

    ''' <summary>
    ''' Merges active staff events into calendar data one ScheduledDate at a time, like the class
    ''' overload. When IsNumberBaseBasedCalendar is False, each event goes on a row for each of its
    ''' assigned staff who belongs to the clinic. When it is True, every event on the date goes on
    ''' the single clinic location row, whoever is assigned.
    ''' </summary>
    Private Function BuildCalendarData(StaffEvents As List(Of Model.StaffEvent), Optional CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary
        Dim lCalendarData As New SummaryDaySummary
        If CalendarData IsNot Nothing Then lCalendarData = CalendarData
        If StaffEvents IsNot Nothing Then
            '-- Build Master Calendar Data
            Dim groupByStaffEvents =
                From _staffevent In StaffEvents
                Where _staffevent.IsActive
                Order By _staffevent.ScheduledDate
                Group By
                    _staffevent.ScheduledDate
                Into Group

            '-- Loop Through Grouped Calendar Data
            For Each groupDay In groupByStaffEvents
                ' Days are matched to existing ones by exact DateTime equality, so a date already
                ' added by the class overload is reused here.
                Dim currentGroupDateTime As DateTime = groupDay.ScheduledDate
                '-- Get Calendar Group
                Dim existingCalendarDay As ICalendarSummary = lCalendarData.SingleOrDefault(Function(_ecd) _ecd.Date = currentGroupDateTime)
                Dim isNewCalendarDay As Boolean = False
                Dim calendarDay As SummaryDay

                If existingCalendarDay Is Nothing Then
                    '-- Create New Calendar Day
                    calendarDay = New SummaryDay With {
                        .Date = currentGroupDateTime,
                        .Group = New CalendarGroup With {
                            .ID = Clinic.ID,
                            .Name = Clinic.ClinicName,
                            .Description = Clinic.ClinicName,
                            .GroupType = CalendarGroupType.CLINIC}
                    }
                Else
                    ' Throws InvalidCastException if the matching summary entry is not a
                    ' SummaryDay.
                    calendarDay = CType(existingCalendarDay, SummaryDay)
                End If


                '-- Get Calendar Resource
                Dim calendarResourceDay1 As IResourceDay = Nothing
                ' The per-staff layout builds one row per clinic staff member. The other branch
                ' puts all of the date's events on one clinic location row.
                If IsNumberBaseBasedCalendar = False Then
                    Dim currentResourceID As Integer
                    For Each groupEvent In groupDay.Group
                        ' An event with a Nothing or empty StaffEventStaffs list adds nothing. If
                        ' every event on a new date is like that, the day is never added to the
                        ' summary.
                        If groupEvent.StaffEventStaffs IsNot Nothing AndAlso groupEvent.StaffEventStaffs.Count > 0 Then
                            ' The flag is set before the clinic membership check below. A date
                            ' whose assigned staff all belong to other clinics is still added, but
                            ' with no rows from those events.
                            isNewCalendarDay = True
                            For Each se As Model.StaffEventStaff In groupEvent.StaffEventStaffs
                                currentResourceID = se.WICStaffID
                                ' Staff not in Clinic.WICStaffs are skipped. An event with two
                                ' clinic staff is attached to both of their rows, so it appears
                                ' twice on the day.
                                If (Clinic.WICStaffs.Any(Function(_wst) _wst.ID = currentResourceID)) Then
                                    ' Lookup is by Resource.ID alone; a duplicate row with this ID
                                    ' would make SingleOrDefault throw.
                                    Dim CalendarResourceDay As IResourceDay = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = currentResourceID).SingleOrDefault
                                    If CalendarResourceDay Is Nothing Then
                                        '-- Create Calendar Resource Day
                                        CalendarResourceDay = New ResourceDay With {
                                .Description = se.WICStaff.Name,
                                .Date = currentGroupDateTime,
                                .Resource = New CalendarResource With {
                                    .ID = currentResourceID,
                                    .Name = se.WICStaff.Name,
                                    .Description = .Name,
                                    .ResourceType = CalendarResourceType.STAFF
                                }}
                                        calendarDay.ResourceDays.Add(CalendarResourceDay)
                                    End If
                                    ' The whole event, not just this staff entry, is passed along,
                                    ' so AddStaffEventToResourceDay gets the same event once for
                                    ' each matching staff row.
                                    Call AddStaffEventToResourceDay(CalendarResourceDay, groupEvent)
                                End If
                            Next
                        End If
                    Next
                Else
                    ' In this branch every event marks the day new, including events with no
                    ' staff.
                    For Each groupEvent In groupDay.Group
                        isNewCalendarDay = True
                        ' All events on the date share one clinic row keyed by Clinic.ID. It is
                        ' created on the first event and found again for the rest.
                        calendarResourceDay1 = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = Clinic.ID).SingleOrDefault
                        If calendarResourceDay1 Is Nothing Then
                            '-- Create New Clinic Resource Day
                            calendarResourceDay1 = New ResourceDay With {
                            .Description = Clinic.ClinicName,
                            .Date = currentGroupDateTime,
                            .Resource = New CalendarResource With {
                                .ID = Clinic.ID,
                                .Name = Clinic.ClinicName,
                                .Description = .Name,
                                .ResourceType = CalendarResourceType.LOCATION,
                                .AddToNodeList = False}
                           }
                            calendarDay.ResourceDays.Add(calendarResourceDay1)
                        End If
                        Call AddStaffEventToResourceDay(calendarResourceDay1, groupEvent)
                    Next
                End If
                '-- If Calendar Date Is New
                If existingCalendarDay Is Nothing AndAlso
                                                            isNewCalendarDay Then
                    '-- Add Resource Day To Calendar
                    lCalendarData.Add(calendarDay)
                End If
            Next
        End If
        ' Returns the caller's summary when one was given, so callers can chain this after the
        ' class overload.
        Return lCalendarData
    End Function

    ''' <summary>
    ''' Cuts the master calendar slot's StartTime to EndTime span into IntervalMinutes pieces once
    ''' for each active clinic appointment type, in DisplayOrder, and adds all pieces to rd's time
    ''' slots. For example, with three active types and 9:00 to 10:00 at 20 minutes, each type gets
    ''' 9:00, 9:20 and 9:40 pieces, so nine rows are added.
    ''' </summary>
    Private Sub AddAvailableTimeSlotsToResourceDay(rd As IResourceDay, calendarTimeSlot As Model.MasterCalendarSlot)
        '-- Get List of Appt Types
        Dim lNewTimeSlotApptTypes As List(Of Model.AppointmentType) = (From _SlotApptType In Clinic.AppointmentTypes
                                                                       Where _SlotApptType.IsActive
                                                                       Order By _SlotApptType.DisplayOrder
                                                                       Select _SlotApptType).ToList
        ' Collects the model time slots made for each appointment type, keyed by the type's ID; a
        ' type seen twice has its slots appended to its list.
        Dim _AvailableTimeSlotList As Dictionary(Of Integer, List(Of Model.TimeSlot)) = New Dictionary(Of Integer, List(Of Model.TimeSlot))
        Dim _OverbookedTimeSlotList As Dictionary(Of Integer, List(Of Model.TimeSlot)) = New Dictionary(Of Integer, List(Of Model.TimeSlot))
        ' IsOverbooking picks an Overbooking or an Available slot type. Both count as available
        ' and affect only the availability panel, not the events panel.
        Dim NewSlotType As CalendarSlotType = If(calendarTimeSlot.IsOverbooking = False,
                    New CalendarSlotType With {
                        .PrecedenceID = CInt(AppointmentModule.TimeSlotType.Available),
                        .Name = AppointmentModule.TimeSlotType.Available.StringValue,
                        .EffectsAvailabilityPanel = True,
                        .EffectsEventsPanel = False,
                        .IsAvailable = True},
                    New CalendarSlotType With {
                        .PrecedenceID = CInt(AppointmentModule.TimeSlotType.Overbooking),
                        .Name = AppointmentModule.TimeSlotType.Overbooking.StringValue,
                        .EffectsAvailabilityPanel = True,
                        .EffectsEventsPanel = False,
                        .IsAvailable = True}
                )

        '-- Add Available Time Slots to Open Access Appointments
        If calendarTimeSlot.OpenAccessBits IsNot Nothing AndAlso
                                           calendarTimeSlot.OpenAccessBits.Count > 0 AndAlso
                                          calendarTimeSlot.MasterCalendarDay.IsWithinOpenAccessWindow() = False Then
            ' ReplaceExisting is False, so calling this again for the same slot adds a second set
            ' of rows. The Initialize lambda links every model slot it makes back to
            ' calendarTimeSlot.
            lNewTimeSlotApptTypes.ForEach(Sub(newack) Call CreateTimeSlotsList(Of Model.AppointmentType, Model.TimeSlot)(
                                              rd,
                                          newack,
                                          "ApptType",
                                          NewSlotType,
                                          _AvailableTimeSlotList,
                                          False,
                                          calendarTimeSlot.IntervalMinutes,
                                          calendarTimeSlot.StartTime,
                                          calendarTimeSlot.EndTime,
                                          Sub(newTimeSlot) newTimeSlot.MasterCalendarSlot = calendarTimeSlot))
        Else
            '-- Add All Other Time Slots
            lNewTimeSlotApptTypes.ForEach(Sub(newack) Call CreateTimeSlotsList(Of Model.AppointmentType, Model.TimeSlot)(
                                              rd,
                                          newack,
                                          "ApptType",
                                          NewSlotType,
                                          _AvailableTimeSlotList,
                                          False,
                                          calendarTimeSlot.IntervalMinutes,
                                          calendarTimeSlot.StartTime,
                                          calendarTimeSlot.EndTime,
                                          Sub(newTimeSlot) newTimeSlot.MasterCalendarSlot = calendarTimeSlot))
        End If
    End Sub

    ''' <summary>
    ''' Asks the asset day for its available times in 15-minute steps, then cuts each returned slot
    ''' from its CalculatedStart to CalculatedEnd into 15-minute rows on rd. Each row's slot type
    ''' comes from that slot's own Type through the CalendarSlotType extension.
    ''' </summary>
    Private Sub AddAvailableTimeSlotsToResourceDay(sd As SummaryDay, rd As IResourceDay, calendarAssetTimeSlot As Model.MasterCalendarDayAsset)
        '-- Setup Default Intervals
        Dim _SlotIntervals As New TimeSpan(0, 15, 0)

        '-- Get Asset Available Time Slots
        Dim avts As List(Of Model.TimeSlot) = calendarAssetTimeSlot.GetAvailableTimes(_SlotIntervals)

        '-- Add Time Slots to Resource Day
        avts.ForEach(Sub(newts) Call CreateTimeSlotsList(Of Model.TimeSlot, Model.TimeSlot)(
                                         rd,
                                         newts,
                                         "TimeSlot",
                                         newts.CalendarSlotType,
                                         rd.TimeSlots,
                                         False,
                                         _SlotIntervals.Minutes,
                                         newts.CalculatedStart,
                                         newts.CalculatedEnd))
    End Sub

    ''' <summary>
    ''' Cuts the span from StartTime to EndTime into pieces of IntervalMinutes (the last piece ends
    ''' at EndTime). For each piece it builds a TSlot (run through Initialize), collects it under the
    ''' item's ID and shows it on the resource day as a time slot of the slot type, open to the
    ''' item's event subtype. With ReplaceExisting, the day's time slots of that subtype the span
    ''' covers are dropped first.
    ''' </summary>
    Private Sub CreateTimeSlotsList(Of TItem As Model.ModelBase, TSlot As {Model.TimeSlot, New})(rd As IResourceDay, Item As TItem, ItemKind As String, SlotType As CalendarSlotType,
                                                                                                   SlotsByItemID As Dictionary(Of Integer, List(Of TSlot)), ReplaceExisting As Boolean,
                                                                                                   IntervalMinutes As Integer, StartTime As TimeSpan, EndTime As TimeSpan,
                                                                                                   Optional Initialize As Action(Of TSlot) = Nothing)
        ' A resource day with no slot list gets one here, so the first call on a new row does not
        ' fail. The IList overload below does not do this, so its list must already exist.
        If rd.TimeSlots Is Nothing Then rd.TimeSlots = New List(Of TimeSlot)
        Dim newSlots As List(Of TSlot) = CreateTimeSlots(rd, rd.TimeSlots, Item, ItemKind, SlotType, ReplaceExisting, IntervalMinutes, StartTime, EndTime, Initialize)
        ' Buckets are keyed by Item.ID and added to rather than replaced, so repeated calls for
        ' one item gather all their pieces.
        If Not SlotsByItemID.ContainsKey(Item.ID) Then SlotsByItemID(Item.ID) = New List(Of TSlot)
        SlotsByItemID(Item.ID).AddRange(newSlots)
    End Sub

    ''' <summary>
    ''' As above, with the pieces only shown in Slots (the resource day's list of time slots).
    ''' </summary>
    Private Sub CreateTimeSlotsList(Of TItem As Model.ModelBase, TSlot As {Model.TimeSlot, New})(rd As IResourceDay, Item As TItem, ItemKind As String, SlotType As CalendarSlotType,
                                                                                                   Slots As IList(Of TimeSlot), ReplaceExisting As Boolean,
                                                                                                   IntervalMinutes As Integer, StartTime As TimeSpan, EndTime As TimeSpan,
                                                                                                   Optional Initialize As Action(Of TSlot) = Nothing)
        CreateTimeSlots(rd, Slots, Item, ItemKind, SlotType, ReplaceExisting, IntervalMinutes, StartTime, EndTime, Initialize)
    End Sub

    ''' <summary>
    ''' Shared core of both overloads. For each piece it builds a model slot to return and adds a
    ''' display slot to Slots, which is the row's visible list whenever a caller passes
    ''' rd.TimeSlots.
    ''' </summary>
    Private Function CreateTimeSlots(Of TItem As Model.ModelBase, TSlot As {Model.TimeSlot, New})(rd As IResourceDay, Slots As IList(Of TimeSlot), Item As TItem, ItemKind As String, SlotType As CalendarSlotType,
                                                                                                   ReplaceExisting As Boolean, IntervalMinutes As Integer, StartTime As TimeSpan, EndTime As TimeSpan,
                                                                                                   Initialize As Action(Of TSlot)) As List(Of TSlot)
        Dim newSlots As New List(Of TSlot)
        Dim subType As CalendarEventSubType = EventSubTypeFor(Item, ItemKind)
        ' Pieces are kept as offsets from midnight of the row's date, and display slots turn them
        ' into full DateTimes by adding them to this value.
        Dim dayStart As Date = rd.Date.Date
        ' Only display slots of the same subtype ID that lie fully inside the span are removed;
        ' ones that overlap its edges stay. ToList takes a copy first, because removing items from
        ' a List while enumerating it throws.
        If ReplaceExisting Then
            For Each existing In Slots.Where(Function(_TS) _TS.EventSubType IsNot Nothing AndAlso _TS.EventSubType.ID = subType.ID AndAlso
                                                      _TS.StartTime >= dayStart.Add(StartTime) AndAlso _TS.EndTime <= dayStart.Add(EndTime)).ToList()
                Slots.Remove(existing)
            Next
        End If
        ' An interval of zero or less would never move pieceStart forward, so it falls back to
        ' Model.MasterCalendarSlot.BitMinutes.
        Dim interval As TimeSpan = TimeSpan.FromMinutes(If(IntervalMinutes > 0, IntervalMinutes, Model.MasterCalendarSlot.BitMinutes))
        Dim pieceStart As TimeSpan = StartTime
        ' When StartTime is at or after EndTime, no pieces are made and an empty list is returned.
        While pieceStart < EndTime
            ' The last piece is clipped to EndTime. For example, 9:00 to 9:50 at 20 minutes gives
            ' 9:00 to 9:20, 9:20 to 9:40 and 9:40 to 9:50.
            Dim pieceEnd As TimeSpan = If(pieceStart.Add(interval) < EndTime, pieceStart.Add(interval), EndTime)
            ' Each model slot keeps the whole span in StartTime and EndTime and its own piece in
            ' CalculatedStart and CalculatedEnd.
            Dim newSlot As New TSlot With {.StartTime = StartTime, .EndTime = EndTime, .CalculatedStart = pieceStart, .CalculatedEnd = pieceEnd, .Type = SlotType.Name}
            ' Initialize runs before the slot is stored, so changes made by the caller are in
            ' place by the time the list is returned.
            If Initialize IsNot Nothing Then Initialize(newSlot)
            newSlots.Add(newSlot)
            ' The display slot is labelled with the subtype name and carries both the subtype and
            ' the slot type. The next call with ReplaceExisting matches it through the subtype.
            Slots.Add(New TimeSlot With {.StartTime = dayStart.Add(pieceStart), .EndTime = dayStart.Add(pieceEnd), .Description = subType.Name,
                                                .EventSubType = subType, .SlotType = SlotType})
            pieceStart = pieceEnd
        End While
        Return newSlots
    End Function

    ''' <summary>The event subtype a time slot cut for the item is open to: an appointment type's, else the time slot's own type.</summary>
    Private Shared Function EventSubTypeFor(Item As Model.ModelBase, ItemKind As String) As CalendarEventSubType
        ' An appointment type gives a subtype with the type's own ID and name, so its pieces are
        ' open to that appointment type.
        Dim appointmentType = TryCast(Item, Model.AppointmentType)
        If appointmentType IsNot Nothing Then Return New CalendarEventSubType With {.ID = appointmentType.ID, .Name = appointmentType.Name, .Description = appointmentType.Name}
        Dim timeSlot = TryCast(Item, Model.TimeSlot)
        ' Any other item uses its own ID. A model time slot takes its Type as the name when Type
        ' has text; otherwise the name is ItemKind. Description is always ItemKind.
        Dim name As String = If(timeSlot IsNot Nothing AndAlso Not String.IsNullOrEmpty(timeSlot.Type), timeSlot.Type, ItemKind)
        Return New CalendarEventSubType With {.ID = Item.ID, .Name = name, .Description = ItemKind}
    End Function
End Class

''' <summary>
''' The calendar slot type of a model time slot, from its Type: an overbooking slot ranks 2, an
''' available one 5, as the search engine ranks the slots it cuts.
''' </summary>
Public Module ModelTimeSlotExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function CalendarSlotType(TimeSlot As Model.TimeSlot) As CalendarSlotType
        ' The match ignores case. Any other Type, including Nothing, counts as Available, because
        ' the shared String.Equals returns False when one side is Nothing.
        Dim isOverbooking As Boolean = String.Equals(TimeSlot.Type, AppointmentModule.TimeSlotType.Overbooking.StringValue, StringComparison.OrdinalIgnoreCase)
        Return New CalendarSlotType With {
            .PrecedenceID = If(isOverbooking, CInt(AppointmentModule.TimeSlotType.Overbooking), CInt(AppointmentModule.TimeSlotType.Available)),
            .Name = If(isOverbooking, AppointmentModule.TimeSlotType.Overbooking.StringValue, AppointmentModule.TimeSlotType.Available.StringValue),
            .EffectsAvailabilityPanel = True,
            .EffectsEventsPanel = False,
            .IsAvailable = True}
    End Function

End Module
