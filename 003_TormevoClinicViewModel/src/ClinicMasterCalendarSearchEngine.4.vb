Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework

Partial Public Class ClinicMasterCalendarSearchEngine
    Inherits MasterCalendarSearchEngine

    Private Function BuildCalendarData(nutritionEducationClasses As List(Of Model.NutritionEducationClass), Optional CalendarData As SummaryDaySummary = Nothing) As SummaryDaySummary
        Dim lCalendarData As New SummaryDaySummary
        If CalendarData IsNot Nothing Then lCalendarData = CalendarData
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
                    calendarDay = CType(existingCalendarDay, SummaryDay)
                End If

                '-- Get Calendar Resource
                Dim calendarResourceDay1 As IResourceDay = Nothing
                Dim currentResourceID As Integer
                For Each nec In groupDay.Group
                    isNewCalendarDay = True
                    If nec.WICStaffID IsNot Nothing Then
                        currentResourceID = nec.WICStaffID.Value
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
                            calendarDay.ResourceDays.Add(CalendarResourceDay)
                        End If
                        Call AddClassToResourceDay(calendarDay, CalendarResourceDay, nec)
                    Else
                        calendarResourceDay1 = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = Clinic.ID).SingleOrDefault
                        If calendarResourceDay1 Is Nothing Then
                            '-- Create New Clinic Resource Day
                            calendarResourceDay1 = New ResourceDay With {
                            .Description = Clinic.ClinicName,
                            .Date = currentGroupDateTime,
                            .Resource = New CalendarResource With {
                                .Name = Clinic.ClinicName,
                                .Description = .Name,
                                .ResourceType = CalendarResourceType.LOCATION,
                                .AddToNodeList = False}
                           }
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

        Return lCalendarData
    End Function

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
                    calendarDay = CType(existingCalendarDay, SummaryDay)
                End If


                '-- Get Calendar Resource
                Dim calendarResourceDay1 As IResourceDay = Nothing
                If IsNumberBaseBasedCalendar = False Then
                    Dim currentResourceID As Integer
                    For Each groupEvent In groupDay.Group
                        If groupEvent.StaffEventStaffs IsNot Nothing AndAlso groupEvent.StaffEventStaffs.Count > 0 Then
                            isNewCalendarDay = True
                            For Each se As Model.StaffEventStaff In groupEvent.StaffEventStaffs
                                currentResourceID = se.WICStaffID
                                If (Clinic.WICStaffs.Any(Function(_wst) _wst.ID = currentResourceID)) Then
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
                                    Call AddStaffEventToResourceDay(CalendarResourceDay, groupEvent)
                                End If
                            Next
                        End If
                    Next
                Else
                    For Each groupEvent In groupDay.Group
                        isNewCalendarDay = True
                        calendarResourceDay1 = calendarDay.ResourceDays.Where(Function(_ecrd) _ecrd.Resource.ID = Clinic.ID).SingleOrDefault
                        If calendarResourceDay1 Is Nothing Then
                            '-- Create New Clinic Resource Day
                            calendarResourceDay1 = New ResourceDay With {
                            .Description = Clinic.ClinicName,
                            .Date = currentGroupDateTime,
                            .Resource = New CalendarResource With {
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
        Return lCalendarData
    End Function

    Private Sub AddAvailableTimeSlotsToResourceDay(rd As IResourceDay, calendarTimeSlot As Model.MasterCalendarSlot)
        '-- Get List of Appt Types
        Dim lNewTimeSlotApptTypes As List(Of Model.AppointmentType) = (From _SlotApptType In Clinic.AppointmentTypes
                                                                       Where _SlotApptType.IsActive
                                                                       Order By _SlotApptType.DisplayOrder
                                                                       Select _SlotApptType).ToList
        Dim _AvailableTimeSlotList As Dictionary(Of Integer, List(Of Model.TimeSlot)) = New Dictionary(Of Integer, List(Of Model.TimeSlot))
        Dim _OverbookedTimeSlotList As Dictionary(Of Integer, List(Of Model.TimeSlot)) = New Dictionary(Of Integer, List(Of Model.TimeSlot))
        Dim NewSlotType As CalendarSlotType = If(calendarTimeSlot.IsOverbooking = False,
                    New CalendarSlotType With {
                        .PrecedenceID = 5,
                        .Name = AppointmentModule.TimeSlotType.Available.StringValue,
                        .EffectsAvailabilityPanel = True,
                        .EffectsEventsPanel = False,
                        .IsAvailable = True},
                    New CalendarSlotType With {
                        .PrecedenceID = 2,
                        .Name = AppointmentModule.TimeSlotType.Overbooking.StringValue,
                        .EffectsAvailabilityPanel = True,
                        .EffectsEventsPanel = False,
                        .IsAvailable = True}
                )

        '-- Add Available Time Slots to Open Access Appointments
        If calendarTimeSlot.OpenAccessBits IsNot Nothing AndAlso
                                           calendarTimeSlot.OpenAccessBits.Count > 0 AndAlso
                                          calendarTimeSlot.MasterCalendarDay.IsWithinOpenAccessWindow() = False Then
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
End Class
