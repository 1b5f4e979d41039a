Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Monitoring Visit Status lookup value, as the view models read it.
    ''' </summary>
    Public Class MonitoringVisitStatus
        Inherits LookupBase
    End Class
End Namespace
