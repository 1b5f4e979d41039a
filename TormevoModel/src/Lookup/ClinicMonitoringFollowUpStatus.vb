Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Clinic monitoring follow-up status lookup value, as the view models read it (ID and Name).
    ''' </summary>
    Public Class ClinicMonitoringFollowUpStatus
        Inherits LookupBase
    End Class
End Namespace
