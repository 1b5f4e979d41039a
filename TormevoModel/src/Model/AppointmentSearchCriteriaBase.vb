Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment search criteria base: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppointmentSearchCriteriaBase

    End Class

End Namespace
