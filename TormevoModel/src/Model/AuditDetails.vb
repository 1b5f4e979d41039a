Namespace Tormevo.Model

    ''' <summary>
    ''' Audit details: result passed between the view models and the data services.
    ''' </summary>
    Public Class AuditDetails

        Public Property CreatedByAppUserID As Integer
        Public Property CreatedByUser As String
        Public Property CreatedDate As Date
        Public Property LastModifiedByAppUserID As Integer
        Public Property LastModifiedByUser As String
        Public Property LastModifiedDate As Date

    End Class

End Namespace
