Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Clinic monitoring task assessment status lookup value, as the view models read it (ID and Name).
    ''' </summary>
    Public Class ClinicMonitoringTaskAssessmentStatus
        Inherits LookupBase
    End Class
End Namespace
