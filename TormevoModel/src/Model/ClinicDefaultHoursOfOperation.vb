Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic default hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicDefaultHoursOfOperation
        Inherits ModelBase

        Public Property EndTime As TimeSpan
        Public Property StartTime As TimeSpan

    End Class

End Namespace
