Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic default hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicDefaultHoursOfOperation
        Inherits ModelBase

    End Class

End Namespace
