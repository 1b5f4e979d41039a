Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment availability search criteria: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppointmentAvailabilitySearchCriteria

    End Class

End Namespace
