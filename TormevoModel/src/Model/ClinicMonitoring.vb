Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoring
        Inherits ModelBase

        Public Property ScheduledEndDate As Date?
        Public Property ScheduledStartDate As Date?

    End Class

End Namespace
