Namespace Tormevo.Model

    ''' <summary>
    ''' Audit details: result passed between the view models and the data services.
    ''' </summary>
    Public Class AuditDetails

        Public Property LastModifiedByAppUserID As Integer
        Public Property LastModifiedByUser As String
        Public Property LastModifiedDate As Date

    End Class

End Namespace
