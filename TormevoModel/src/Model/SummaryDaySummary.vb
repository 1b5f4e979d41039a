Namespace Tormevo.Model
    ''' <summary>
    ''' Summary Day Summary record, as the view models read it.
    ''' </summary>
    Public Class SummaryDaySummary
        Public Property Items As List(Of Item)
        Public Property AppointmentAvailabilitySearchCriteria As AppointmentAvailabilitySearchCriteria
        Public Property NutritionEducationClassSearchCriteria As NutritionEducationClassSearchCriteria
        Public Property ScheduledAppointmentSearchCriteria As ScheduledAppointmentSearchCriteria
        Public Property ScheduledStaffEventSearchCriteria As String
    End Class
End Namespace
