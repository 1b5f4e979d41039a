Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Monitoring Visit Observation lookup value, as the view models read it.
    ''' </summary>
    Public Class MonitoringVisitObservation
        Inherits LookupBase
    End Class
End Namespace
