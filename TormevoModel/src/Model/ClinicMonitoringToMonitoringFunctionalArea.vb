Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring to monitoring functional area record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoringToMonitoringFunctionalArea
        Inherits ModelBase

    End Class

End Namespace
