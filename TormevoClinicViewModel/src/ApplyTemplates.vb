' Converts clinic scheduling records (appointments, nutrition education classes, staff events,
' clinic hours and assets) into calendar objects and appends them to the ScheduledEvents,
' BlockedTimes or TimeSlots collections of the IResourceDay passed in. Each method builds one
' object, takes the calendar date from the record or from the resource day, and takes the time of
' day from TimeSpan fields. Blocked times are derived as the gaps around a day's clinic hours. The
' caller's IsConflicting flag is copied onto each object's slot type, and the resource day is the
' only state the methods touch.
Imports Tormevo.Core
Imports Tormevo.Core.Logging
Imports Tormevo.Framework.Utility.FrameworkUtilities
Imports Tormevo.Framework.ViewModels
Imports Tormevo.Framework
Imports Tormevo.Framework.Controls.Calendar.Enums
Imports Tormevo.Framework.Controls.Calendar.Interfaces
Imports Tormevo.Framework.Controls.Calendar.MVVM.Models
Imports Tormevo.Framework.Controls.Calendar.MVVM.ViewModels
Imports Tormevo.Framework.Enums
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Model
Imports Tormevo.Repository
Imports Tormevo.Service.Proxies
Imports Tormevo.Clinic.Helpers
Imports Tormevo.Service.Proxies.DataContracts
Imports Microsoft.Practices.Composite.Interfaces
Imports Tormevo.Framework.Controls.Calendar
Imports System.Security.Principal

Partial Public Class ApplyTemplates
	Inherits CalendarViewModelBase(Of ClinicCalendarTaskContext)
	Implements ISavable


#Region "Calendar View"





#Region "Do Not Need"

	''' <summary>
	''' Individual.Family, AppointmentMadeType and AppointmentStatus are dereferenced without
	''' checks, so they must be loaded and non-null or this throws; only AppointmentType and
	''' PrimaryTelephone are guarded.
	''' </summary>
	Private Sub AddAppointmentToResourceDay(ByVal rd As IResourceDay, ByVal appt As Tormevo.Model.Appointment, ByVal IsConflicting As Boolean)

		Dim calApp As New CalendarAppointment


		With calApp
			.ID = appt.ID
			' When the family has no primary telephone the attendee's phone number is String.Empty
			' rather than Nothing.
			.Attendees.Add(New CalendarContact With {.LastName = appt.Individual.LastName, .FirstName = appt.Individual.FirstName, .ID = appt.Individual.ID, .Address = appt.Individual.Family.MailingAddress, .AttendeeType = CalendarContactType.Participant, .Email = appt.Individual.Family.EmailAddress, .PhoneNumber = If(appt.Individual.Family.PrimaryTelephone IsNot Nothing, appt.Individual.Family.PrimaryTelephone.Number, String.Empty)})
			' With a type, this gives e.g. "Jane Doe - Certification"; without one the text still
			' ends in " - ".
			.Description = appt.Individual.FullName & " - " & If(appt.AppointmentType IsNot Nothing, appt.AppointmentType.Name, String.Empty)

			' Only the date part of ScheduledDate is kept and combined with the Hours, Minutes and
			' Seconds components of the TimeSpan, so milliseconds and any whole-day part of the
			' span are dropped; 09:30:00 becomes 09:30:00 on the scheduled day.
			.StartTime = New DateTime(appt.ScheduledDate.Year, appt.ScheduledDate.Month, appt.ScheduledDate.Day,
			  appt.ScheduledStartTime.Hours, appt.ScheduledStartTime.Minutes, appt.ScheduledStartTime.Seconds)
			.EndTime = New DateTime(appt.ScheduledDate.Year, appt.ScheduledDate.Month, appt.ScheduledDate.Day,
				appt.ScheduledEndTime.Hours, appt.ScheduledEndTime.Minutes, appt.ScheduledEndTime.Seconds)

			' Duration limits are copied only when the type is loaded; otherwise the subtype keeps
			' the AppointmentTypeID but has empty names and default durations.
			If appt.AppointmentType IsNot Nothing Then
				.EventSubType = New CalendarEventSubType With {.ID = appt.AppointmentTypeID, .Name = appt.AppointmentType.Name, .ShortName = appt.AppointmentType.Name, .MinimumTime = appt.AppointmentType.MinimumTime, .DefaultTime = appt.AppointmentType.DefaultTime, .MaximumTime = appt.AppointmentType.MaximumTime, .IncreamentalDuration = appt.AppointmentType.IncreamentalDuration, .EventType = CalendarEventType.CalendarAppointment}
			Else
				.EventSubType = New CalendarEventSubType With {.ID = appt.AppointmentTypeID, .Name = String.Empty, .ShortName = String.Empty, .EventType = CalendarEventType.CalendarAppointment}
			End If
			' Subject reuses the description built above rather than recomputing it.
			.Subject = calApp.Description

			.CommentThreadID = appt.CommentThreadID
			.CalendarEventMadeType = New CalendarEventMadeType With {.ID = appt.AppointmentMadeTypeID, .Name = appt.AppointmentMadeType.Name}
			.Status = New CalendarEventStatus With {.ID = appt.AppointmentStatusID, .Name = appt.AppointmentStatus.Name}
			' Keyed by FamilyID, so appointments for members of one family share a grouping.
			.GroupingID = appt.FamilyID
			.IsWalkIn = appt.IsWalkIn
			.Group = New CalendarGroup With {.ID = appt.ClinicID}
			.SlotType = New CalendarSlotType With {.IsConflictingTimeslot = IsConflicting}
			' A specific staff member takes precedence over a generic staff role; IDs of zero or
			' less are treated as absent, and if neither is set the appointment gets no resource.
			If appt.WICStaffID.HasValue AndAlso appt.WICStaffID.Value > 0 Then
				.Resources.Add(New CalendarResource With {.ID = appt.WICStaffID.Value, .Name = appt.WICStaff.Name, .ResourceType = CalendarResourceType.Staff})
			ElseIf appt.GenericStaffRoleID.HasValue AndAlso appt.GenericStaffRoleID.Value > 0 Then
				.Resources.Add(New CalendarResource With {.ID = appt.GenericStaffRoleID.Value, .Name = appt.GenericStaffRole.Name, .ResourceType = CalendarResourceType.Staff})
			End If

		End With
		rd.ScheduledEvents.Add(CType(calApp, ICalendarEvent))
	End Sub

	''' <summary>
	''' NutritionEducationTopic must be loaded, since it supplies both the subject and the subtype
	''' names.
	''' </summary>
	Private Sub AddClassToResourceDay(ByVal rd As IResourceDay, ByVal cls As Tormevo.Model.NutritionEducationClass, ByVal IsConflicting As Boolean)

		Dim calClass As New CalendarClass
		With calClass
			.ID = cls.ID
			.Subject = cls.NutritionEducationTopic.Subject
			.StartTime = New DateTime(cls.ScheduledDate.Year, cls.ScheduledDate.Month, cls.ScheduledDate.Day, cls.ScheduledStartTime.Hours, cls.ScheduledStartTime.Minutes, cls.ScheduledStartTime.Seconds)
			.EndTime = New DateTime(cls.ScheduledDate.Year, cls.ScheduledDate.Month, cls.ScheduledDate.Day, cls.ScheduledEndTime.Hours, cls.ScheduledEndTime.Minutes, cls.ScheduledEndTime.Seconds)
			.Capacity = cls.Capacity
			.SlotType = New CalendarSlotType With {.IsConflictingTimeslot = IsConflicting}
			.Group = New CalendarGroup With {.ID = cls.ClinicID}
			.EventSubType = New CalendarEventSubType With {.ID = cls.TopicID, .Name = cls.NutritionEducationTopic.Subject, .ShortName = cls.NutritionEducationTopic.Subject, .EventType = CalendarEventType.CalendarClass}
		End With
		rd.ScheduledEvents.Add(CType(calClass, ICalendarEvent))
	End Sub

	''' <summary>
	''' Staff events reuse the CalendarClass shape but are tagged with the Meeting event type so
	''' they can be told apart from classes.
	''' </summary>
	Private Sub AddStaffEventToResourceDay(ByVal rd As IResourceDay, ByVal SE As Tormevo.Model.StaffEvent, ByVal IsConflicting As Boolean)

		Dim calEvent As New CalendarClass
		With calEvent
			.ID = SE.ID
			.Subject = SE.Title
			.StartTime = New DateTime(SE.ScheduledDate.Year, SE.ScheduledDate.Month, SE.ScheduledDate.Day, SE.ScheduledStartTime.Hours, SE.ScheduledStartTime.Minutes, SE.ScheduledStartTime.Seconds)
			.EndTime = New DateTime(SE.ScheduledDate.Year, SE.ScheduledDate.Month, SE.ScheduledDate.Day, SE.ScheduledEndTime.Hours, SE.ScheduledEndTime.Minutes, SE.ScheduledEndTime.Seconds)
			.Capacity = SE.Capacity
			.SlotType = New CalendarSlotType With {.IsConflictingTimeslot = IsConflicting}
			' These assignments overwrite one another, so the state agency wins over the local
			' agency, which wins over the clinic; if none has a value Group stays at the object's
			' default.
			If SE.ClinicID.HasValue Then .Group = New CalendarGroup With {.ID = SE.ClinicID.Value}
			If SE.LocalAgencyID.HasValue Then .Group = New CalendarGroup With {.ID = SE.LocalAgencyID.Value}
			If SE.StateAgencyID.HasValue Then .Group = New CalendarGroup With {.ID = SE.StateAgencyID.Value}
			' The subtype ID is the event's own ID, not a type or topic ID.
			.EventSubType = New CalendarEventSubType With {.ID = SE.ID, .Name = SE.Title, .ShortName = SE.Title, .EventType = CalendarEventType.Meeting}
		End With
		rd.ScheduledEvents.Add(CType(calEvent, ICalendarEvent))
	End Sub

	''' <summary>
	''' The list is used in the order given, and at least one entry is required because index 0 is
	''' read unconditionally. Hours of 08:00–12:00 and 13:00–17:00 produce blocks 00:00:00–07:59:59,
	''' 12:00:00–12:59:59 and 17:00:00–23:59:59.
	''' </summary>
	Private Sub AddBlockedTimesToResourceDay(ByVal rd As IResourceDay, ByVal MasterCalendarDayClinicHours As List(Of MasterCalendarDayClinicHour))
		With MasterCalendarDayClinicHours
			Dim aCount As Integer = .Count
			aCount = MasterCalendarDayClinicHours.Count
			' blocked to start
			CreateBlockedTimeAndAddToResourceDay(rd, New TimeSpan(0, 0, 0), MasterCalendarDayClinicHours(0).StartTime.Add(-New TimeSpan(0, 0, 1)))
			' blocked whatever is between
			For i = 1 To aCount - 1
				' Each gap runs from the previous period's end to one second before the next
				' period's start, so the blocks never share a boundary second with open hours.
				CreateBlockedTimeAndAddToResourceDay(rd, MasterCalendarDayClinicHours(i - 1).EndTime, MasterCalendarDayClinicHours(i).StartTime.Add(-New TimeSpan(0, 0, 1)))
			Next
			' blocked to end
			CreateBlockedTimeAndAddToResourceDay(rd, MasterCalendarDayClinicHours(aCount - 1).EndTime, New TimeSpan(23, 59, 59))
		End With
	End Sub

	''' <summary>
	''' Times are placed on rd.Date. The slot type carries the BlockedTime precedence and is flagged
	''' as affecting the availability panel and never as conflicting.
	''' </summary>
	Private Sub CreateBlockedTimeAndAddToResourceDay(ByVal rd As IResourceDay, ByVal startTime As TimeSpan, ByVal endTime As TimeSpan)
		Dim bt As New BlockedTime
		With bt
			.StartTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, startTime.Hours, startTime.Minutes, startTime.Seconds)
			.EndTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, endTime.Hours, endTime.Minutes, endTime.Seconds)
			.SlotType = New CalendarSlotType With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.BlockedTime), .Name = AppointmentModule.TimeSlotType.BlockedTime.StringValue,
			.EffectsAvailabilityPanel = True, .IsAvailable = True, .IsConflictingTimeslot = False
			}
		End With
		rd.BlockedTimes.Add(bt)
	End Sub


	''' <summary>
	''' SlotID is the day-asset record's ID while the subtype ID is the underlying AssetID;
	''' CalendarTimeSlot.Asset must be loaded for the names.
	''' </summary>
	Private Sub AddAvailableAssetTimeSlotsToResourceDay(ByVal rd As IResourceDay, ByVal CalendarTimeSlot As MasterCalendarDayAsset, ByVal IsConflicting As Boolean)
		Dim ts As TimeSlot = New TimeSlot With {.SlotID = CalendarTimeSlot.ID,
			.SlotType = New CalendarSlotType With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.Asset), .Name = AppointmentModule.TimeSlotType.Asset.StringValue, .IsAvailable = True, .EffectsAvailabilityPanel = True, .IsConflictingTimeslot = IsConflicting}, ' default priority for time slots is 4 - asset
		.StartTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, CalendarTimeSlot.StartTime.Hours, CalendarTimeSlot.StartTime.Minutes, CalendarTimeSlot.StartTime.Seconds),
		.EndTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, CalendarTimeSlot.EndTime.Hours, CalendarTimeSlot.EndTime.Minutes, CalendarTimeSlot.EndTime.Seconds),
		.Description = "Default",
			.EventSubType = New CalendarEventSubType With {.ID = CalendarTimeSlot.AssetID, .Name = CalendarTimeSlot.Asset.Name,
			.ShortName = CalendarTimeSlot.Asset.Name, .Description = "Default"}
		}

		rd.TimeSlots.Add(ts)
	End Sub

	''' <summary>
	''' Unlike the day-asset version, this slot spans a fixed 06:00 to 18:00 on rd.Date, and both
	''' SlotID and the subtype ID are the asset's own ID.
	''' </summary>
	Private Sub AddConflictingAssetsToResourceDay(ByVal rd As IResourceDay, ByVal Asset As Asset, ByVal IsConflicting As Boolean)
		Dim ts As TimeSlot = New TimeSlot With {.SlotID = Asset.ID,
			.SlotType = New CalendarSlotType With {.PrecedenceID = CInt(AppointmentModule.TimeSlotType.Asset), .Name = AppointmentModule.TimeSlotType.Asset.StringValue, .IsAvailable = True, .EffectsAvailabilityPanel = True, .IsConflictingTimeslot = IsConflicting}, ' precedence of asset 4 as it is created programmatically
		    .StartTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, 6, 0, 0),
		    .EndTime = New DateTime(rd.Date.Year, rd.Date.Month, rd.Date.Day, 18, 0, 0),
		    .Description = "Default",
		    .EventSubType = New CalendarEventSubType With {.ID = Asset.ID, .Name = Asset.Name, .ShortName = Asset.Name, .Description = "Default"}
		}

		rd.TimeSlots.Add(ts)
	End Sub

#End Region
#End Region

End Class
