Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoring
        Inherits ModelBase

    End Class

End Namespace
