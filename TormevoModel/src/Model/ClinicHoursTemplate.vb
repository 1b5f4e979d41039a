Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic hours template record, as the view models read it.
    ''' </summary>
    Public Class ClinicHoursTemplate
        Inherits ModelBase

    End Class

End Namespace
