Namespace Tormevo.Model

    ''' <summary>
    ''' Asset end date conflict details: result passed between the view models and the data services.
    ''' </summary>
    Public Class AssetEndDateConflictDetails

        ''' <summary>The appointment that uses the asset outside the new dates.</summary>
        Public Property AppointmentID As Integer
        ''' <summary>The day the appointment is scheduled.</summary>
        Public Property ScheduledDate As Date
        ''' <summary>The clinic of the appointment.</summary>
        Public Property ClinicID As Integer

    End Class

End Namespace
