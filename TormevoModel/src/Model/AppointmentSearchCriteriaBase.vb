Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment search criteria base: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppointmentSearchCriteriaBase

        Public Property ClinicID As Integer
        Public Property EndDate As Date
        Public Property StartDate As Date

    End Class

End Namespace
