Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment record, as the view models read it.
    ''' </summary>
    Public Class Appointment
        Inherits ModelBase

        ''' <summary>
        ''' Each related record is carried twice, as the loaded object and as its key, so code that
        ''' reads one of the pair should not assume the other is filled in.
        ''' </summary>
        Public Property AppointmentMadeType As AppointmentMadeType
        Public Property AppointmentMadeTypeID As Integer
        Public Property AppointmentRescheduleReason As Lookup.AppointmentRescheduleReason
        Public Property AppointmentRescheduleReasonID As Integer
        Public Property AppointmentStatus As AppointmentStatus
        Public Property AppointmentStatusID As Integer
        Public Property AppointmentType As AppointmentType
        Public Property AppointmentTypeID As Integer
        Public Property Assets As List(Of AppointmentAsset)
        Public Property CalendarResourceFamilyDetails As Object
        Public Property CalendarResourceIndividualDetails As Object
        Public Property ClinicID As Integer
        Public Property CreatedByAppUser As AppUser
        ''' <summary>
        ''' Nullable because an appointment can exist without a comment thread; AddOrUpdateCommentID
        ''' fills it in.
        ''' </summary>
        Public Property CommentThreadID As Integer?
        Public Property EndDate As Date
        Public Property FamilyID As Integer
        Public Property GenericStaffRole As GenericStaffRole
        Public Property GenericStaffRoleID As Integer?
        Public Property Individual As Individual
        Public Property IndividualID As Integer
        Public Property IsCancelled As Boolean
        Public Property IsHighRisk As Boolean
        Public Property IsRescheduledByOrRequestedByParticipant As Boolean
        Public Property IsWalkIn As Boolean
        Public Property LanguageSpokenID As Integer
        Public Property LastModifiedByAppUser As AppUser
        Public Property MasterCalendarSlotID As Integer?
        Public Property ScheduledDate As Date
        Public Property ScheduledEndTime As TimeSpan
        Public Property ScheduledStartTime As TimeSpan
        Public Property StartDate As Date
        Public Property WICStaff As WICStaff
        Public Property WICStaffID As Integer?

        ''' <summary>Links the saved comment thread to this saved appointment.</summary>
        Public Sub AddOrUpdateCommentID(CommentThreadID As Integer)
            ' The in-memory value is set before the data service writes the thread ID for this
            ' appointment's ID, so if that call throws, the object already holds the new thread.
            Me.CommentThreadID = CommentThreadID
            DataServicesFactory.GetAppointmentDataService().UpdateAppointmentCommentThreadID(ID, CommentThreadID)
        End Sub

        ''' <summary>Saves the family's walk-in appointments as walk-ins.</summary>
        Public Shared Sub CheckInWalkInAppointments(Appointments As List(Of Appointment))
            ' Every appointment in the list is flagged before the single save, so all of them are
            ' stored as walk-ins in one call; an empty list still reaches SaveAppointments.
            Appointments.ForEach(Sub(_A) _A.IsWalkIn = True)
            DataServicesFactory.GetAppointmentDataService().SaveAppointments(Appointments)
        End Sub

        ''' <summary>Only an appointment not cancelled and not yet past can be rescheduled.</summary>
        Public Function CanRescheduleAppointment(Param As Object) As Boolean
            ' Only the date parts are compared, with TormevoDate.Today as the clock: an
            ' appointment scheduled today at 08:00 can still be rescheduled at 17:00 today, but
            ' yesterday's cannot.
            Return Not IsCancelled AndAlso ScheduledDate.Date >= TormevoDate.Today.Date
        End Function

        ''' <summary>Only an appointment not cancelled and not yet past can be cancelled.</summary>
        Public Function CanCancelAppointment(Param As Object) As Boolean
            ' Cancelling reuses the rescheduling rule, so any change to CanRescheduleAppointment
            ' changes which appointments can be cancelled too.
            Return CanRescheduleAppointment(Param)
        End Function

    End Class

End Namespace
