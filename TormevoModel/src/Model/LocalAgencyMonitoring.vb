Namespace Tormevo.Model
    ''' <summary>
    ''' Local Agency Monitoring record, as the view models read it.
    ''' </summary>
    Public Class LocalAgencyMonitoring
    End Class
End Namespace
