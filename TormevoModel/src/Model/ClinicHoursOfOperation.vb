Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours of operation record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursOfOperation
        Inherits ModelBase

    End Class

End Namespace
