Namespace Tormevo.Model

    ''' <summary>
    ''' Audit details: result passed between the view models and the data services.
    ''' </summary>
    Public Class AuditDetails

    End Class

End Namespace
