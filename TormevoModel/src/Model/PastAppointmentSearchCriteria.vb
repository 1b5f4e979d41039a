Namespace Tormevo.Model
    ''' <summary>
    ''' Past Appointment Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class PastAppointmentSearchCriteria
        Inherits AppointmentSearchCriteriaBase

        Public Property AppointmentStatusIDs As List(Of Integer)
        Public Property FamilyID As Integer
    End Class
End Namespace
