' Builds the list of calendar days shown when templates are applied, and wraps it in a single node
' for binding. InitialiseCalendarDays fills m_CalendarDays with ResourceDay objects in one of two
' modes. In preview mode there is one day per entry of m_Conflicts, carrying the items the
' template would apply plus any conflicting items. Otherwise there is one day per selected date,
' carrying only conflicting items. Both modes then append blocked days for holidays, default
' holidays, non-working dates and default non-working dates. The method reads state prepared
' elsewhere in the class (the date lists, m_HoliDays, m_Conflicts, SelectedTemplateType), replaces
' m_NodeList and raises NodeList.
Imports System.Transactions
Imports Tormevo.Framework
Imports Tormevo.Model
Imports Tormevo.Framework.Entities
Imports Tormevo.ProxyService
Imports Tormevo.Framework.Data
Imports Tormevo.Common.WebServices


Partial Public Class ApplyTemplates
    Inherits CalendarViewModelBase(Of ClinicCalendarTaskContext)

#Region "Sub Rouines"

    ''' <summary>
    ''' Rebuilds m_CalendarDays on each call, so it must run after the conflict, date and holiday
    ''' lists are filled. m_HoliDates, m_NonWorkingDates and m_SelectedDates are read without a
    ''' Nothing check in both modes, and m_Conflicts is read without one in preview mode. Days are
    ''' appended in a fixed order: working days first, then holidays, default holidays, non-working
    ''' dates and default non-working dates.
    ''' </summary>
    Public Sub InitialiseCalendarDays()
        ' A new collection instance is created rather than the old one cleared, so the node built
        ' at the end holds only this instance.
        m_CalendarDays = New ThreadSafeObservableCollection(Of IResourceDay)

        ' m_IsInPreviewMode only decides where the working days come from; both branches then
        ' append the same four groups of blocked days.
        If m_IsInPreviewMode = True Then

            ' Preview mode yields one day per conflict record, in m_Conflicts order, with no
            ' merging of records that share a date.
            For Each conflict As MasterCalendarConflict In m_Conflicts
                Dim calendardayweekday As DayOfWeek = conflict.CalendarDate.DayOfWeek
                Dim isHolidayOrNonworkday As Boolean = False
                Dim HolidayName As String = String.Empty
                Dim resourceDayisHoliday As Boolean = False

                ' A date passes this test if it is a listed holiday or falls on a non-working
                ' weekday, but only a matching m_HoliDays entry gives it a name and IsHoliday. For
                ' example, a Sunday listed in m_ListOfNonWorkDaysOfWeek with no m_HoliDays entry
                ' passes the test yet keeps an empty HolidayName and IsHoliday False.
                If (m_ListOfHoliDays.Contains(conflict.CalendarDate) OrElse m_ListOfNonWorkDaysOfWeek.Contains(calendardayweekday)) Then
                    isHolidayOrNonworkday = True

                    ' FirstOrDefault returns Nothing when no holiday starts on this date, hence
                    ' the check before reading Name.
                    Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = conflict.CalendarDate).FirstOrDefault()
                    If matchingDay IsNot Nothing Then
                        HolidayName = matchingDay.Name
                        resourceDayisHoliday = True
                    End If
                End If

                ' Every day gets a new Location resource named after the current clinic and a
                ' group whose ID is m_CurrentClinicID. IsSelectedDay marks it as a day the
                ' template is applied to, unlike the blocked days added later.
                Dim rd As New ResourceDay() With {.Description = HolidayName,
                                                  .Date = conflict.CalendarDate,
                                                  .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                  .IsSelectedDay = True,
                                                  .IsHoliday = resourceDayisHoliday,
                                                  .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                ' Adds the items the selected template would put on this day, each with False as
                ' the last argument, in contrast to the True used for conflicting items below.
                Select Case Me.SelectedTemplateType.ID

                    Case 1 'Clinic hours

                        If conflict.AppliedClinicHours IsNot Nothing Then

                        End If

                    ' Class slots and appointment slots take the same path, both reading
                    ' AppliedMasterCalendarSlots.
                    Case 3 'class slots

                        If conflict.AppliedMasterCalendarSlots IsNot Nothing Then

                            For Each slot In conflict.AppliedMasterCalendarSlots
                                AddAvailableTimeSlotsToResourceDay(rd, slot, False)
                            Next

                        End If

                    Case 2 'appointment slots

                        If conflict.AppliedMasterCalendarSlots IsNot Nothing Then

                            For Each slot In conflict.AppliedMasterCalendarSlots
                                AddAvailableTimeSlotsToResourceDay(rd, slot, False)
                            Next

                        End If

                    ' Education classes use AddClassToResourceDay, the same method used for
                    ' conflicting classes below, but with False.
                    Case 5 'Education Classes

                        If conflict.AppliedNutritionEducationClasses IsNot Nothing Then

                            For Each neC In conflict.AppliedNutritionEducationClasses

                                AddClassToResourceDay(rd, neC, False)

                            Next

                        End If

                    ' Asset templates add per-asset time slots taken from
                    ' AppliedMasterCalendarDayAssets.
                    Case 4 'Asset

                        If conflict.AppliedMasterCalendarDayAssets IsNot Nothing Then

                            For Each asset In conflict.AppliedMasterCalendarDayAssets
                                AddAvailableAssetTimeSlotsToResourceDay(rd, asset, False)
                            Next

                        End If

                End Select

                ' Blocked times from the applied clinic hours are added for every template type
                ' except assets (ID 4), and only when a template is selected.
                ' conflict.AppliedClinicHours is passed as is, even when it is Nothing.
                If Me.SelectedTemplate IsNot Nothing AndAlso Me.SelectedTemplateType.ID <> 4 Then

                    AddBlockedTimesToResourceDay(rd, conflict.AppliedClinicHours)

                End If

                ' Conflicting items are added after the applied ones, each with True as the last
                ' argument. Each category has its own count guard, so a record with HasConflicts
                ' set and every count at zero gets IsConflictingDay but no conflicting items.
                If (conflict.HasConflicts = True) Then

                    rd.IsConflictingDay = True

                    If (conflict.AppointmentsCount > 0) Then
                        For Each app As Model.Appointment In conflict.Appointments
                            AddAppointmentToResourceDay(rd, app, True)
                        Next
                    End If

                    If (conflict.ClassesCount > 0) Then
                        For Each neC As NutritionEducationClass In conflict.Classes
                            AddClassToResourceDay(rd, neC, True)
                        Next
                    End If

                    If (conflict.StaffEventsCount > 0) Then
                        For Each staffevent As StaffEvent In conflict.StaffEvents
                            AddStaffEventToResourceDay(rd, staffevent, True)
                        Next
                    End If

                    If (conflict.MasterCalendarSlotsCount > 0) Then
                        For Each slot As MasterCalendarSlot In conflict.MasterCalendarSlots
                            AddAvailableTimeSlotsToResourceDay(rd, slot, True)
                        Next
                    End If

                    If (conflict.MasterCalendarDayAssetsCount > 0) Then
                        For Each asset As MasterCalendarDayAsset In conflict.MasterCalendarAssets
                            AddAvailableAssetTimeSlotsToResourceDay(rd, asset, True)
                        Next
                    End If

                    ' Plain Asset conflicts go through AddConflictingAssetsToResourceDay,
                    ' separately from the day-asset slots above.
                    If (conflict.AssetsCount > 0) Then

                        For Each asset As Asset In conflict.Assets
                            AddConflictingAssetsToResourceDay(rd, asset, True)
                        Next

                    End If
                    ' Conflicting clinic hours are added without the flag argument that the other
                    ' Add calls take.
                    If (conflict.MasterCalendarDayClinicHoursCount > 0) Then
                        For Each ch As MasterCalendarDayClinicHour In conflict.MasterCalendarDayClinicHours
                            AddConflictingClinicHoursTimeSlotsToResourceDay(rd, ch)
                        Next
                    End If

                End If


                ' Overwrites the Description set in the initializer: a listed holiday gets its
                ' m_HoliDays name and any other day gets a single space. matchingDay is not
                ' checked for Nothing here, so each date in m_ListOfHoliDays is expected to have
                ' an m_HoliDays entry with the same StartDate.
                If m_ListOfHoliDays.Contains(conflict.CalendarDate) Then
                    Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = conflict.CalendarDate).FirstOrDefault()
                    rd.Description = matchingDay.Name
                    rd.IsHoliday = True
                Else
                    rd.Description = " "
                End If
                ' The day is added only after all its items are attached, whereas the non-preview
                ' branch adds it first and attaches conflicts afterwards.
                m_CalendarDays.Add(rd)

            Next

            ' Each entry in m_HoliDates becomes a blocked day with no items and IsSelectedDay left
            ' unset. The dates are not checked against the conflict dates, so a date in both lists
            ' appears as two days.
            If m_HoliDates.Count > 0 Then

                For Each holidate In m_HoliDates

                    Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                      .Date = holidate,
                                                      .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                      .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                    If m_ListOfHoliDays.Contains(holidate) Then
                        Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = holidate).FirstOrDefault()
                        rd.Description = matchingDay.Name
                        rd.IsHoliday = True
                    Else
                        rd.Description = " "
                    End If

                    m_CalendarDays.Add(rd)

                Next

            End If

            ' Default holidays are checked for Nothing, unlike m_HoliDates, so this list may be
            ' absent.
            If m_DefaultHoliDates IsNot Nothing AndAlso m_DefaultHoliDates.Count > 0 Then

                For Each holidate In m_DefaultHoliDates

                    ' A default holiday is skipped when it is already in m_HoliDates or in
                    ' m_SelectedDates.
                    If Not m_HoliDates.Where(Function(c) c = holidate).Any AndAlso Not m_SelectedDates.Where(Function(c) c = holidate).Any Then
                        ' The day is built as for m_HoliDates; only the filter above differs. For
                        ' example, if the default list holds days A, B and C, A is in m_HoliDates
                        ' and B is selected, only C is added here.
                        Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                          .Date = holidate,
                                                          .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                          .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}


                        If m_ListOfHoliDays.Contains(holidate) Then
                            Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = holidate).FirstOrDefault()
                            rd.Description = matchingDay.Name
                            rd.IsHoliday = True
                        Else
                            rd.Description = " "
                        End If

                        m_CalendarDays.Add(rd)
                    End If

                Next

            End If

            ' Non-working dates are added unfiltered, like m_HoliDates. A non-working date that is
            ' also a listed holiday still gets the holiday name and IsHoliday.
            If m_NonWorkingDates.Count > 0 Then

                For Each nonworkdate In m_NonWorkingDates

                    Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                      .Date = nonworkdate,
                                                      .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                      .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                    If m_ListOfHoliDays.Contains(nonworkdate) Then
                        Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = nonworkdate).FirstOrDefault()
                        rd.Description = matchingDay.Name
                        rd.IsHoliday = True
                    Else
                        rd.Description = " "
                    End If

                    m_CalendarDays.Add(rd)

                Next

            End If

            ' The filter below checks only m_NonWorkingDates and m_SelectedDates, not the holiday
            ' lists, so a date that is both a holiday and a default non-working date is added
            ' twice, once by each loop.
            If m_DefaultNonWorkingDates IsNot Nothing AndAlso m_DefaultNonWorkingDates.Count > 0 Then

                For Each nonwork In m_DefaultNonWorkingDates

                    ' As with default holidays, a default non-working date is skipped when
                    ' it is already in m_NonWorkingDates or in m_SelectedDates.
                    If Not m_NonWorkingDates.Where(Function(c) c = nonwork).Any AndAlso Not m_SelectedDates.Where(Function(c) c = nonwork).Any Then
                        Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                          .Date = nonwork,
                                                          .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                          .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}


                        If m_ListOfHoliDays.Contains(nonwork) Then
                            Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = nonwork).FirstOrDefault()
                            rd.Description = matchingDay.Name
                            rd.IsHoliday = True
                        Else
                            rd.Description = " "
                        End If

                        m_CalendarDays.Add(rd)
                    End If

                Next

            End If

        Else

            ' Outside preview mode, the working days come from m_SelectedDates instead of
            ' m_Conflicts. An empty selection adds no working days, but the blocked days below are
            ' still added.
            If m_SelectedDates.Count > 0 Then

                For Each currentDate In m_SelectedDates

                    Dim calendardayweekday As DayOfWeek = currentDate.DayOfWeek
                    Dim isHolidayOrNonworkday As Boolean = False
                    Dim resourceDayisHoliday As Boolean = False
                    Dim HolidayName As String = String.Empty

                    ' Same holiday test as in preview mode, but no later step overwrites the
                    ' Description here, so an ordinary selected day keeps an empty string rather
                    ' than a single space.
                    If (m_ListOfHoliDays.Contains(currentDate) OrElse m_ListOfNonWorkDaysOfWeek.Contains(calendardayweekday)) Then
                        isHolidayOrNonworkday = True

                        Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = currentDate).FirstOrDefault()
                        If matchingDay IsNot Nothing Then
                            HolidayName = matchingDay.Name
                            resourceDayisHoliday = True
                        End If
                    End If

                    Dim rd As New ResourceDay() With {.Description = HolidayName,
                                                      .Date = currentDate,
                                                      .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                      .IsSelectedDay = True,
                                                      .IsHoliday = resourceDayisHoliday,
                                                      .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                    m_CalendarDays.Add(rd)

                    ' The conflict for the date is looked up with SingleOrDefault, which throws if
                    ' two records share a CalendarDate, so m_Conflicts must hold at most one
                    ' record per date. A date with no record gets no conflict items.
                    If (m_Conflicts IsNot Nothing AndAlso m_Conflicts.Count > 0) Then
                        'Check for conflicts

                        Dim conflict = m_Conflicts.Where(Function(c) c.CalendarDate = currentDate).SingleOrDefault()

                        If conflict IsNot Nothing Then
                            ' Unlike the preview branch, this branch adds only conflicting
                            ' items. It adds no applied slots, classes, assets or blocked
                            ' clinic hours.
                            If (conflict.HasConflicts = True) Then


                                rd.IsConflictingDay = True

                                ' The category blocks below match those in preview mode one for
                                ' one, with the same count guards and the same True flag.
                                If (conflict.AppointmentsCount > 0) Then
                                    For Each app As Model.Appointment In conflict.Appointments
                                        AddAppointmentToResourceDay(rd, app, True)
                                    Next
                                End If

                                If (conflict.ClassesCount > 0) Then
                                    For Each neC As NutritionEducationClass In conflict.Classes
                                        AddClassToResourceDay(rd, neC, True)
                                    Next
                                End If

                                If (conflict.StaffEventsCount > 0) Then
                                    For Each staffevent As StaffEvent In conflict.StaffEvents
                                        AddStaffEventToResourceDay(rd, staffevent, True)
                                    Next
                                End If

                                If (conflict.MasterCalendarSlotsCount > 0) Then
                                    For Each slot As MasterCalendarSlot In conflict.MasterCalendarSlots
                                        AddAvailableTimeSlotsToResourceDay(rd, slot, True)
                                    Next
                                End If

                                If (conflict.MasterCalendarDayAssetsCount > 0) Then
                                    For Each asset As MasterCalendarDayAsset In conflict.MasterCalendarAssets
                                        AddAvailableAssetTimeSlotsToResourceDay(rd, asset, True)
                                    Next
                                End If

                                If (conflict.AssetsCount > 0) Then

                                    For Each asset As Asset In conflict.Assets
                                        AddConflictingAssetsToResourceDay(rd, asset, True)
                                    Next

                                End If
                                If (conflict.MasterCalendarDayClinicHoursCount > 0) Then
                                    For Each ch As MasterCalendarDayClinicHour In conflict.MasterCalendarDayClinicHours
                                        AddConflictingClinicHoursTimeSlotsToResourceDay(rd, ch)
                                    Next
                                End If

                            End If

                        End If
                    End If

                Next

            Else

            End If

            ' From here to the end of the branch the blocked-day steps repeat the preview branch
            ' exactly, so both copies need the same edits for the two modes to show the same
            ' blocked days.
            If m_HoliDates.Count > 0 Then

                For Each holidate In m_HoliDates

                    Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                      .Date = holidate,
                                                      .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                      .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                    If m_ListOfHoliDays.Contains(holidate) Then
                        Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = holidate).FirstOrDefault()
                        rd.Description = matchingDay.Name
                        rd.IsHoliday = True
                    Else
                        rd.Description = " "
                    End If

                    m_CalendarDays.Add(rd)

                Next

            End If

            ' Because this filter reads m_SelectedDates, a default holiday the user selected
            ' appears only as the working day built above, not as a blocked day.
            If m_DefaultHoliDates IsNot Nothing AndAlso m_DefaultHoliDates.Count > 0 Then

                For Each holidate In m_DefaultHoliDates

                    If Not m_HoliDates.Where(Function(c) c = holidate).Any AndAlso Not m_SelectedDates.Where(Function(c) c = holidate).Any Then
                        Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                          .Date = holidate,
                                                          .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                          .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}


                        If m_ListOfHoliDays.Contains(holidate) Then
                            Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = holidate).FirstOrDefault()
                            rd.Description = matchingDay.Name
                            rd.IsHoliday = True
                        Else
                            rd.Description = " "
                        End If

                        m_CalendarDays.Add(rd)
                    End If

                Next

            End If

            ' As in preview mode, non-working dates are not filtered against selected dates, so a
            ' selected non-working date appears both as a working day and as a blocked day.
            If m_NonWorkingDates.Count > 0 Then

                For Each nonworkdate In m_NonWorkingDates

                    Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                      .Date = nonworkdate,
                                                      .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                      .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}

                    If m_ListOfHoliDays.Contains(nonworkdate) Then
                        Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = nonworkdate).FirstOrDefault()
                        rd.Description = matchingDay.Name
                        rd.IsHoliday = True
                    Else
                        rd.Description = " "
                    End If

                    m_CalendarDays.Add(rd)

                Next

            End If

            If m_DefaultNonWorkingDates IsNot Nothing AndAlso m_DefaultNonWorkingDates.Count > 0 Then

                ' A default non-working date that the user selected is likewise skipped, leaving
                ' only its working-day entry.
                For Each nonwork In m_DefaultNonWorkingDates

                    If Not m_NonWorkingDates.Where(Function(c) c = nonwork).Any AndAlso Not m_SelectedDates.Where(Function(c) c = nonwork).Any Then
                        Dim rd As New ResourceDay() With {.IsBlockedDay = True,
                                                          .Date = nonwork,
                                                          .Resource = New CalendarResource() With {.Name = Tormevo.Model.Clinic.Current.ClinicName, .ResourceType = CalendarResourceType.Location},
                                                          .Group = New CalendarGroup() With {.ID = Me.m_CurrentClinicID}}


                        If m_ListOfHoliDays.Contains(nonwork) Then
                            Dim matchingDay = m_HoliDays.Where(Function(c) c.StartDate = nonwork).FirstOrDefault()
                            rd.Description = matchingDay.Name
                            rd.IsHoliday = True
                        Else
                            rd.Description = " "
                        End If

                        m_CalendarDays.Add(rd)

                    End If

                Next

            End If
        End If

        ' When no days were built, m_NodeList is replaced by an empty list. NodeList is
        ' still raised below.
        If m_CalendarDays.Count > 0 Then

            ' Old nodes have NodeDayCollection cleared so they no longer hold a day collection
            ' once m_NodeList is replaced.
            If m_NodeList IsNot Nothing AndAlso m_NodeList.Count > 0 Then
                For Each node As Node In Me.NodeList
                    node.NodeDayCollection = Nothing
                    node = Nothing
                Next
            End If

            m_NodeList = New ThreadSafeObservableCollection(Of Node)

            ' One node stands for the whole calendar. It is constructed from the first day added
            ' (the first working day if there is one, otherwise the first blocked day) and holds
            ' every day as its NodeDayCollection.
            Dim calendarNode As New Node(m_CalendarDays(0))

            calendarNode.NodeDayCollection = m_CalendarDays
            calendarNode.ShowNode = True
            m_NodeList.Add(calendarNode)

        Else

            m_NodeList = New ThreadSafeObservableCollection(Of Node)

        End If

        ' Raised on every call, so bindings refresh.
        RaisePropertyChanged("NodeList")

    End Sub

#End Region

End Class
