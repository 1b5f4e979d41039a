Namespace Tormevo.Model
    ''' <summary>
    ''' Scheduled Appointment Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class ScheduledAppointmentSearchCriteria
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property Groups As String
        Public Property Resources As String
        Public Property Attendees As String
        Public Property DaysOfWeek As String
        Public Property ScheduledEventSubTypes As String
        Public Property ClinicID As Integer
        Public Property ParticipantID As String
        Public Property WicID As String
        Public Property FirstName As String
        Public Property IsFirstNameExact As Boolean
        Public Property LastName As String
        Public Property IsLastNameExact As Boolean
        Public Property DateOfBirth As Date?
        ''' <summary>The staff member (or, for generic staff, the generic WIC staff) whose appointments are searched.</summary>
        Public Property WicStaffID As Integer?
        Public Property GenericWICStaffID As Integer?
        Public Property AppointmentSlotTypeID As Integer?
    End Class
End Namespace
