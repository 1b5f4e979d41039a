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
    End Class
End Namespace
