Namespace Tormevo.Model

    ''' <summary>
    ''' Appointment search criteria base: search criteria passed between the view models and the data services.
    ''' </summary>
    Public Class AppointmentSearchCriteriaBase

        Public Property ClinicID As Integer
        Public Property EndDate As Date
        Public Property StartDate As Date

        ''' <summary>Start of the searched range: the start of StartDate, as events' StartTime are compared with it.</summary>
        Public ReadOnly Property SearchStartTime As Date
            Get
                Return StartDate.Date
            End Get
        End Property

        ''' <summary>End of the searched range: the end of EndDate, so every event ending that day falls inside.</summary>
        Public ReadOnly Property SearchEndTime As Date
            Get
                Return EndDate.Date.AddDays(1)
            End Get
        End Property

    End Class

End Namespace
