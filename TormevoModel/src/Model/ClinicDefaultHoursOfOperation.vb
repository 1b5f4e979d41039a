Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic default hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicDefaultHoursOfOperation
        Inherits ModelBase

        Public Property EndTime As Date
        Public Property StartTime As Date

    End Class

End Namespace
