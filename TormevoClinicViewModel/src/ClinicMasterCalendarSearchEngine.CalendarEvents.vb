' Turns scheduled records from the model (nutrition education classes, individual appointments and
' staff events) into calendar event objects and places them on the resource days of a summary day.
' A class or an appointment goes onto the given resource day. It also goes onto every other
' resource day in the summary day whose ResourceID matches the ID of one of its attached assets.
' Appointments on the given resource day are not added one by one: each is added to a family
' appointment event, which bundles every appointment that shares a grouping ID, and new family
' events take sequential IDs from a counter field shared across calls. Staff events go only onto
' the given resource day. Each method catches and logs any exception, so an event that fails
' partway can already sit on some asset days without ever reaching the given day.
Imports System.Collections.ObjectModel
Imports C = Tormevo.Model
Imports f = Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Framework
Imports System.Runtime.CompilerServices

Partial Public Class ClinicMasterCalendarSearchEngine


    ''' <summary>
    ''' Builds one CalendarClass from cls and adds that single instance to the resource day of each
    ''' attached asset and then to rd. Because the object is shared by reference, resources added
    ''' after it reaches an asset day still show up on that day.
    ''' </summary>
    Private Sub AddClassToResourceDay(ByVal sd As SummaryDay, ByVal rd As IResourceDay, ByVal cls As C.NutritionEducationClass)
        Try
            Dim classEvent As New CalendarClass
            ' Despite its name, this is the capacity shown after the slash in the subject, not a
            ' count of people.
            Dim attendeeCount As Integer = cls.ActualMaxCapacity

            With classEvent
                .ID = cls.ID
                .EventType = CalendarEventType.CalendarClass
                ' For every mode except PartiallyConducted, the subject counts distinct families
                ' among attendees who are not cancelled. For example, with live attendees in
                ' families 5, 5 and 9 and ActualMaxCapacity 10, the subject becomes "Topic ( 2/10
                ' )".
                If Not cls.ctNutritionEducationClassModeID = C.AppointmentModule.NutritionEducationClassMode.PartiallyConducted Then
                    Dim distinctFamilyCount As IEnumerable(Of Integer) =
                        From _item As C.NutritionEducationClassAttendee In cls.NutritionEducationClassAttendees
                        Where _item.ctNutritionEducationStatusID <> C.AppointmentModule.NutritionEducationClassAttendeeStatus.CancelledAttendee
                        Select _item.FamilyID
                    ' Distinct makes several members of one family count as one, so the number
                    ' counts families rather than people.
                    Dim distinctFamilies As List(Of Integer) = distinctFamilyCount.Distinct.ToList
                    .Subject = cls.NutritionEducationTopic.Subject & " ( " & distinctFamilies.Count & "/" & attendeeCount.ToString & " )"
                Else
                    .Subject = cls.NutritionEducationTopic.Subject & " ( Completed )"
                End If
                .Description = cls.NutritionEducationTopic.Subject
                .Location = Clinic.ClinicName
                ' The start and end take only the date of ScheduledDate and the hours, minutes and
                ' seconds of the scheduled TimeSpan, so any days part of the TimeSpan is dropped.
                ' An hour value outside 0 to 23 makes the DateTime constructor throw, which is
                ' caught and logged below.
                .StartTime = New DateTime(cls.ScheduledDate.Year, cls.ScheduledDate.Month, cls.ScheduledDate.Day, cls.ScheduledStartTime.Hours, cls.ScheduledStartTime.Minutes, cls.ScheduledStartTime.Seconds)
                .EndTime = New DateTime(cls.ScheduledDate.Year, cls.ScheduledDate.Month, cls.ScheduledDate.Day, cls.ScheduledEndTime.Hours, cls.ScheduledEndTime.Minutes, cls.ScheduledEndTime.Seconds)
                .Capacity = cls.ActualCapacity
                ' Overbooking is the gap between maximum and base capacity; for example,
                ' MaximumCapacity 12 and Capacity 10 give 2. Note that the Capacity set above
                ' comes from ActualCapacity, not from Capacity.
                .OverbookingCapacity = cls.MaximumCapacity - cls.Capacity
                .Group = New CalendarGroup With {.ID = cls.ClinicID}

                ' The status ID is always the class mode ID, but a name is filled in only for the
                ' four modes listed. Any other mode leaves the status name unset.
                .Status = New CalendarEventStatus With {.ID = cls.ctNutritionEducationClassModeID}
                Select Case cls.ctNutritionEducationClassModeID
                    Case C.AppointmentModule.NutritionEducationClassMode.Canceled
                        .Status.Name = C.AppointmentModule.NutritionEducationClassMode.Canceled.StringValue()
                    Case C.AppointmentModule.NutritionEducationClassMode.NoShow
                        .Status.Name = C.AppointmentModule.NutritionEducationClassMode.NoShow.StringValue()
                    Case C.AppointmentModule.NutritionEducationClassMode.PartiallyConducted
                        .Status.Name = C.AppointmentModule.NutritionEducationClassMode.PartiallyConducted.StringValue()
                    Case C.AppointmentModule.NutritionEducationClassMode.Complete
                        .Status.Name = C.AppointmentModule.NutritionEducationClassMode.Complete.StringValue()
                End Select

                ' The sub-type is keyed on the topic, so all classes on one topic share a sub-type
                ' ID.
                .EventSubType = New CalendarEventSubType With {.ID = cls.TopicID, .Name = cls.NutritionEducationTopic.Subject, .Description = cls.NutritionEducationTopic.Subject, .EventType = CalendarEventType.CalendarClass}

                If Not cls.CalendarResourceClassFamilyDetails Is Nothing AndAlso cls.CalendarResourceClassFamilyDetails.Count > 0 Then
                    ' Each contact carries the parent or guardian name, with the class ID as its
                    ' ID rather than a family or person ID.
                    For Each rcfd As C.CalendarResourceClassFamilyQuickInfo In cls.CalendarResourceClassFamilyDetails

                        .Attendees.Add(New CalendarContact With {
                                        .LastName = rcfd.ParentGuardianLastName,
                                        .FirstName = rcfd.ParentGuardianFirstName,
                                        .ID = cls.ID,
                                        .AttendeeType = CalendarContactType.Participant
                                        })
                    Next
                End If
                ' A staff resource is added only for a positive staff ID. A null, zero or negative
                ' ID adds no staff.
                If cls.WICStaffID.HasValue AndAlso cls.WICStaffID.Value > 0 Then
                    .Resources.Add(New CalendarResource With {
                                   .ID = cls.WICStaffID.Value,
                                   .Name = cls.WICStaff.Name,
                                   .Description = .Name,
                                   .ResourceType = CalendarResourceType.Staff
                                   })
                End If

                If Not cls.NutritionEducationClassAssets Is Nothing AndAlso cls.NutritionEducationClassAssets.Count > 0 Then
                    For Each curAssetExistOnClass As C.NutritionEducationClassAsset In cls.NutritionEducationClassAssets
                        Dim item As C.Asset = curAssetExistOnClass.Asset
                        Dim curAssetID As Integer = curAssetExistOnClass.AssetID

                        ' Takes the first resource day in sd whose ResourceID equals the asset ID.
                        ' If no day matches, the event is simply not placed there, but the asset
                        ' is still listed as a resource of the event.
                        Dim curResourceDay = (From _d As IResourceDay In sd.ResourceDays
                                              Where _d.ResourceID = curAssetID).FirstOrDefault
                        If Not curResourceDay Is Nothing Then
                            curResourceDay.ScheduledEvents.Add(classEvent)
                        End If

                        .Resources.Add(New CalendarResource With {
                                       .ID = curAssetID,
                                       .Name = item.Name,
                                       .Description = item.Name,
                                       .ResourceType = If(item.IsLocation, CalendarResourceType.Location, CalendarResourceType.Asset),
                                       .CalendarDayAssetID = curAssetExistOnClass.MasterCalendarDayAssetID,
                                       .EventResourceID = curAssetID
                                       })
                    Next
                End If

            End With ' classEvent
            ' This runs only if the whole With block succeeded. An exception earlier can leave the
            ' event on asset days but not on rd.
            rd.ScheduledEvents.Add(classEvent)
        Catch ex As Exception
            ' Exceptions are logged under the Appointments module and swallowed, so the caller
            ' keeps going with the next record.
            Logs.TormevoUnhandledException.Log(ex,
                                                  NavModules.Appointments)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a CalendarAppointment and adds it directly to the resource day of each attached
    ''' asset. On rd, it is added only inside a FamilyAppointmentEvent that collects all
    ''' appointments with the same family grouping ID.
    ''' </summary>
    Private Sub AddAppointmentToResourceDay(ByVal sd As SummaryDay, ByVal rd As IResourceDay, ByVal appt As C.Appointment)
        Try
            Dim ca As New CalendarAppointment
            Dim specialNeed As String = String.Empty
            ' The special need name is looked up in the current configuration. Single throws if
            ' there is no match or more than one, and then the whole appointment is skipped and
            ' only logged.
            If appt.CalendarResourceIndividualDetails.SpecialNeedID.HasValue AndAlso appt.CalendarResourceIndividualDetails.SpecialNeedID.Value > 0 Then
                Dim neeed As C.Lookup.SpecialNeed = (From sn As Tormevo.Model.Lookup.SpecialNeed In C.Configuration.Current.SpecialNeeds
                                                     Where sn.ID = appt.CalendarResourceIndividualDetails.SpecialNeedID.Value).Single
                specialNeed = neeed.Name
            End If
            Dim fullName As String = C.Individual.FormatName(appt.CalendarResourceIndividualDetails.IndividualFirstName,
                                                             appt.CalendarResourceIndividualDetails.IndividualMiddleName,
                                                             appt.CalendarResourceIndividualDetails.IndividualLastName)

            With ca
                .ID = appt.ID
                .EventType = CalendarEventType.CalendarAppointment
                ' With no slot ID, SlotID keeps its default.
                If appt.MasterCalendarSlotID.HasValue Then .SlotID = appt.MasterCalendarSlotID.Value

                .Attendees.Add(New CalendarContact() With {.LastName = appt.CalendarResourceIndividualDetails.IndividualLastName,
                               .FirstName = appt.CalendarResourceIndividualDetails.IndividualFirstName,
                               .ID = appt.IndividualID,
                               .AttendeeType = CalendarContactType.Participant})


                ' The description is the person's name, a dash and the type name, plus the need in
                ' quotes when there is one; for example, Name - Type (" Need").
                .Description = fullName & " - " & If(appt.AppointmentType IsNot Nothing, appt.AppointmentType.Name, String.Empty) &
                                If(Not String.IsNullOrEmpty(specialNeed), " (" & Chr(34) & " " & specialNeed & Chr(34) & ")", String.Empty)
                .Location = Clinic.ClinicName
                .StartTime = New DateTime(appt.ScheduledDate.Year, appt.ScheduledDate.Month, appt.ScheduledDate.Day, appt.ScheduledStartTime.Hours, appt.ScheduledStartTime.Minutes, appt.ScheduledStartTime.Seconds)
                .EndTime = New DateTime(appt.ScheduledDate.Year, appt.ScheduledDate.Month, appt.ScheduledDate.Day, appt.ScheduledEndTime.Hours, appt.ScheduledEndTime.Minutes, appt.ScheduledEndTime.Seconds)
                ' When AppointmentType is Nothing, the sub-type keeps only the type ID, with empty
                ' names.
                If appt.AppointmentType IsNot Nothing Then
                    .EventSubType = New CalendarEventSubType With {.ID = appt.AppointmentTypeID, .Name = appt.AppointmentType.Name,
                                .Description = appt.AppointmentType.Name,
                                .MinimumTime = appt.AppointmentType.MinimumTime,
                                .DefaultTime = appt.AppointmentType.DefaultTime,
                                .MaximumTime = appt.AppointmentType.MaximumTime,
                                .IncreamentalDuration = appt.AppointmentType.IncreamentalDuration,
                                .EventType = CalendarEventType.CalendarAppointment,
                                .ShortName = AppointmentModule.GetInitialsFromAppointmentName(appt.AppointmentType.Name, appt.AppointmentType.IsSystemDefined)
                    }
                Else
                    .EventSubType = New CalendarEventSubType With {.ID = appt.AppointmentTypeID, .Name = String.Empty, .Description = String.Empty, .ShortName = String.Empty, .EventType = CalendarEventType.CalendarAppointment}
                End If

                ' The subject is the description without the special-need suffix.
                .Subject = fullName & " - " & If(appt.AppointmentType IsNot Nothing, appt.AppointmentType.Name, String.Empty)
                .CommentThreadID = appt.CommentThreadID

                .CalendarEventMadeType = New CalendarEventMadeType With {.ID = appt.AppointmentMadeTypeID, .Name = appt.AppointmentMadeType.Name}
                .Status = New CalendarEventStatus With {.ID = appt.AppointmentStatusID, .Name = appt.AppointmentStatus.Name}
                ' The family ID becomes the grouping ID, and the family-event matching below
                ' depends on it.
                .GroupingID = appt.FamilyID
                .IsWalkIn = appt.IsWalkIn
                .Group = New CalendarGroup With {.ID = appt.ClinicID}

                ' A specific staff member takes priority. The generic staff role is used only when
                ' there is no positive staff ID, and both are typed Staff, so the resource ID can
                ' be either a staff ID or a role ID.
                If appt.WICStaffID.HasValue AndAlso appt.WICStaffID.Value > 0 Then
                    .Resources.Add(New CalendarResource() With {.ID = appt.WICStaffID.Value,
                                                                .Name = appt.WICStaff.Name,
                                                                .Description = .Name,
                                                                .ResourceType = CalendarResourceType.Staff
                                                                }
                            )
                ElseIf appt.GenericStaffRoleID.HasValue AndAlso appt.GenericStaffRoleID.Value > 0 Then
                    .Resources.Add(New CalendarResource() With {.ID = appt.GenericStaffRoleID.Value,
                                                                .Name = appt.GenericStaffRole.Name,
                                                                .Description = .Name,
                                                                .ResourceType = CalendarResourceType.Staff
                                                                }
                            )
                End If

                If Not appt.Assets Is Nothing AndAlso appt.Assets.Count > 0 Then
                    For Each rArea As C.AppointmentAsset In appt.Assets
                        Dim item As C.Asset = rArea.Asset
                        Dim curAssetID As Integer = rArea.AssetID

                        ' The appointment itself, not its family event, goes onto the resource
                        ' days of its assets.
                        Dim curResourceDay = (From _d As IResourceDay In sd.ResourceDays
                                              Where _d.ResourceID = curAssetID).FirstOrDefault
                        If Not curResourceDay Is Nothing Then
                            curResourceDay.ScheduledEvents.Add(ca)
                        End If

                        .Resources.Add(New CalendarResource With {
                                       .ID = curAssetID,
                                       .Name = item.Name,
                                       .Description = item.Name,
                                       .ResourceType = If(item.IsLocation, CalendarResourceType.Location, CalendarResourceType.Asset),
                                       .CalendarDayAssetID = rArea.MasterCalendarDayAssetID,
                                       .EventResourceID = curAssetID
                                       })
                    Next
                End If
            End With

            '--- check if an appointment with same family ID already exists
            Dim individualFamilyEvent As FamilyAppointmentEvent
            ' Only events on rd that are FamilyAppointmentEvents are considered. Other event types,
            ' such as classes or meetings, are skipped before the cast.
            Dim fe As ICalendarEvent = (From afe As ICalendarEvent In rd.ScheduledEvents
                                        Where (TypeOf afe Is FamilyAppointmentEvent AndAlso
                                            CType(afe, FamilyAppointmentEvent).Appointments IsNot Nothing AndAlso
                                            CType(afe, FamilyAppointmentEvent).Appointments.Count > 0 AndAlso
                                            CType(afe, FamilyAppointmentEvent).Appointments(0).GroupingID = ca.GroupingID)).FirstOrDefault

            ' When a family event for this grouping ID already sits on rd, the appointment joins
            ' it; otherwise a new family event is created.
            If fe IsNot Nothing Then
                With CType(fe, FamilyAppointmentEvent)
                    .Appointments.Add(ca)
                    ' The ID is recomputed after the add, as the grouping ID plus the sum of
                    ' member appointment IDs. For example, family 40 with appointments 100 and 105
                    ' gets 40 + 205 = 245, which replaces the counter-based ID the event was
                    ' created with.
                    .ID = CType(fe, FamilyAppointmentEvent).Appointments(0).GroupingID + CType(fe, FamilyAppointmentEvent).Appointments.Sum(Function(_A) _A.ID)
                    ' Re-sorting by start and then end keeps Appointments(0) the earliest
                    ' appointment. Every member has the same grouping ID, so matching on
                    ' Appointments(0) still works after the sort.
                    .Appointments = (From _A As CalendarAppointment In CType(fe, FamilyAppointmentEvent).Appointments
                                     Order By _A.StartTime Ascending, _A.EndTime Ascending).ToList
                End With
            Else
                ' The family event is labelled with the parent or guardian name, not the
                ' individual's name.
                Dim FirstName As String = C.Individual.FormatName(appt.CalendarResourceFamilyDetails.ParentGuardianFirstName,
                                                                  appt.CalendarResourceFamilyDetails.ParentGuardianMiddleName,
                                                                  appt.CalendarResourceFamilyDetails.ParentGuardianLastName)

                ' The counter persists across calls, so each new family event gets the next number
                ' until a second appointment joins it and its ID is recomputed.
                m_FamilyEventCounter += 1

                ' Every family event uses the same fixed sub-type, with ID -1 and short name FAE.
                individualFamilyEvent = New FamilyAppointmentEvent With {
                    .ID = m_FamilyEventCounter,
                    .GroupingID = ca.GroupingID,
                    .Appointments = (New CalendarAppointment() {ca}).ToList,
                    .Description = FirstName,
                    .Location = Clinic.ClinicName,
                    .Subject = FirstName,
                    .EventType = CalendarEventType.FamilyAppointment,
                    .EventSubType = New CalendarEventSubType With {.ID = -1, .EventType = CalendarEventType.FamilyAppointment, .ShortName = "FAE", .Description = "Family Appointment Event SubType", .Name = "Family Appointment Event SubType"}
                }

                rd.ScheduledEvents.Add(individualFamilyEvent)
            End If

        Catch ex As Exception
            Logs.TormevoUnhandledException.Log(ex,
                                                  NavModules.Appointments)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a Meeting from a staff event and adds it only to rd. Unlike classes and appointments,
    ''' it is never placed on the resource days of its assets.
    ''' </summary>
    Private Sub AddStaffEventToResourceDay(ByVal rd As IResourceDay, ByVal StaffEvent As C.StaffEvent)
        Try
            Dim s As New Meeting
            With s
                .ID = StaffEvent.ID
                .EventType = CalendarEventType.Meeting
                .Subject = StaffEvent.Title
                .Description = StaffEvent.Description

                .StartTime = New DateTime(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledStartTime.Hours, StaffEvent.ScheduledStartTime.Minutes, StaffEvent.ScheduledStartTime.Seconds)
                .EndTime = New DateTime(StaffEvent.ScheduledDate.Year, StaffEvent.ScheduledDate.Month, StaffEvent.ScheduledDate.Day, StaffEvent.ScheduledEndTime.Hours, StaffEvent.ScheduledEndTime.Minutes, StaffEvent.ScheduledEndTime.Seconds)

                .Capacity = StaffEvent.Capacity
                .OverbookingCapacity = StaffEvent.OverbookingCapacity

                ' When more than one location asset is attached, the first one gives the location.
                If StaffEvent.StaffEventAssets IsNot Nothing AndAlso
                        StaffEvent.StaffEventAssets.Count > 0 AndAlso
                        StaffEvent.StaffEventAssets.Any(Function(_A) _A.Asset.IsLocation) Then
                    ' The Any check in the condition guarantees that First finds a location asset
                    ' here.
                    Dim asset As C.Asset
                    asset = (From _item In StaffEvent.StaffEventAssets
                             Where _item.Asset.IsLocation
                             Select _selectedAsset = _item.Asset).First

                    .Location = asset.Name
                Else
                    .Location = StaffEvent.LocationText
                End If

                ' The group comes from the clinic first, then the local agency, then the state
                ' agency. When none of these is set, Group is left unset.
                If StaffEvent.ClinicID.HasValue Then
                    .Group = New CalendarGroup With {
                    .ID = StaffEvent.ClinicID.Value,
                    .GroupType = CalendarGroupType.Clinic}
                ElseIf StaffEvent.LocalAgencyID.HasValue Then
                    .Group = New CalendarGroup With {
                    .ID = StaffEvent.LocalAgencyID.Value,
                    .GroupType = CalendarGroupType.LocalAgency}
                ElseIf StaffEvent.StateAgencyID.HasValue Then
                    .Group = New CalendarGroup With {
                    .ID = StaffEvent.StateAgencyID.Value,
                    .GroupType = CalendarGroupType.StateAgency}
                End If

                .Status = New CalendarEventStatus With {.ID = StaffEvent.StaffEventStatusID, .Name = StaffEvent.StaffEventStatus.Name}
                ' The sub-type is keyed on the staff event's own ID, unlike classes (topic) and
                ' appointments (appointment type).
                .EventSubType = New CalendarEventSubType With {
                    .ID = StaffEvent.ID,
                    .Name = StaffEvent.Title,
                    .Description = StaffEvent.Description,
                    .EventType = CalendarEventType.Meeting
                }

                ' ===== Add a collection of Staff for this Event
                If Not StaffEvent.StaffEventStaffs Is Nothing AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then
                    ' Each staff member becomes a resource whose EventResourceID is the link row
                    ' ID, and the loop below also adds them as an attendee.
                    For Each staff In StaffEvent.StaffEventStaffs

                        .Resources.Add(New CalendarResource With {
                                        .ID = staff.WICStaffID,
                                        .Name = staff.WICStaff.Name,
                                        .Description = staff.WICStaff.Name,
                                        .ResourceType = CalendarResourceType.Staff,
                                        .EventResourceID = staff.ID
                        })
                    Next
                End If

                ' ===== Add Collection of Attendees to Meeting.
                If Not StaffEvent.StaffEventStaffs Is Nothing AndAlso StaffEvent.StaffEventStaffs.Count > 0 Then
                    ' Attendee contacts use the staff ID and the staff member's own first and last
                    ' names.
                    For Each staff In StaffEvent.StaffEventStaffs
                        .Attendees.Add(New CalendarContact With {
                                            .ID = staff.WICStaffID,
                                            .FirstName = staff.WICStaff.FirstName,
                                            .LastName = staff.WICStaff.LastName,
                                            .AttendeeType = CalendarContactType.WICStaff
                        })
                    Next
                End If

                If Not StaffEvent.StaffEventAssets Is Nothing AndAlso StaffEvent.StaffEventAssets.Count > 0 Then
                    For Each curAssetExistOnStaff As C.StaffEventAsset In StaffEvent.StaffEventAssets
                        ' Assets are added after the staff, so Resources lists staff first and
                        ' then assets in their stored order.
                        .Resources.Add(New CalendarResource With {
                                        .ID = curAssetExistOnStaff.AssetID,
                                        .Name = curAssetExistOnStaff.Asset.Name,
                                        .Description = curAssetExistOnStaff.Asset.Name,
                                        .ResourceType = If(curAssetExistOnStaff.Asset.IsLocation, CalendarResourceType.Location, CalendarResourceType.Asset),
                                        .EventResourceID = curAssetExistOnStaff.ID,
                                        .CalendarDayAssetID = If(curAssetExistOnStaff.MasterCalendarDayAssetID, -1)
                        })
                    Next
                End If
            End With
            ' Reached only when every step above succeeded. Otherwise the meeting is dropped and
            ' the exception is logged below.
            rd.ScheduledEvents.Add(s)
        Catch ex As Exception
            ' As in the other two methods, the error is logged and swallowed.
            Logs.TormevoUnhandledException.Log(ex,
                                                  NavModules.Appointments)
        End Try
    End Sub

End Class
