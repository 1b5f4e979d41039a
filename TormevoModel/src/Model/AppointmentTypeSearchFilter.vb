Namespace Tormevo.Model

    ''' <summary>
    ''' One appointment type asked for in an availability search, with the time the family expects
    ''' it to take.
    ''' </summary>
    Public Class AppointmentTypeSearchFilter

        Public Property AppointmentTypeID As Integer
        Public Property ExpectedAppointmentTime As Integer
        Public Property IsHighRisk As Boolean

    End Class

End Namespace
