Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Monitoring Visit Type lookup value, as the view models read it.
    ''' </summary>
    Public Class MonitoringVisitType
        Inherits LookupBase
    End Class
End Namespace
