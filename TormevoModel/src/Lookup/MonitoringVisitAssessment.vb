Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Monitoring Visit Assessment lookup value, as the view models read it.
    ''' </summary>
    Public Class MonitoringVisitAssessment
        Inherits LookupBase
    End Class
End Namespace
