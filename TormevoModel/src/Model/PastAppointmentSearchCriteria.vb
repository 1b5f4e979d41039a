Namespace Tormevo.Model
    ''' <summary>
    ''' Past Appointment Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class PastAppointmentSearchCriteria
        Public Property StartDate As Date
        Public Property EndDate As Date
        Public Property AppointmentStatusIDs As List(Of Integer)
        Public Property ClinicID As Integer
        Public Property FamilyID As Integer
    End Class
End Namespace
