Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring to monitoring functional area to clinic monitoring task record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoringToMonitoringFunctionalAreaToClinicMonitoringTask
        Inherits ModelBase

    End Class

End Namespace
