Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic monitoring to monitoring functional area to clinic monitoring task record, as the view models read it.
    ''' </summary>
    Public Class ClinicMonitoringToMonitoringFunctionalAreaToClinicMonitoringTask
        Inherits ModelBase

        ''' <summary>The task's assessment (ClinicMonitoringTaskAssessmentStatus lookup); Nothing until assessed.</summary>
        Public Property lkClinicMonitoringTaskAssessmentStatusID As Integer?
        Public Property ClosedByAppUserID As Integer?

    End Class

End Namespace
