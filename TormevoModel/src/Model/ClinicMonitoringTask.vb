Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring task record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoringTask
        Inherits ModelBase

    End Class

End Namespace
