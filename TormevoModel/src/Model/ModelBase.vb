Namespace Tormevo.Model
    ''' <summary>
    ''' Base of the saved records: the key and the audit stamps that AuditedViewModelBase and
    ''' AuditDetails show.
    ''' </summary>
    Public Class ModelBase
        Public Property ID As Integer
        Public Property CreatedDate As Date
        Public Property CreatedByAppUserID As Integer
        Public Property LastModifiedDate As Date
        Public Property LastModifiedByAppUserID As Integer
        ''' <summary>Display name of the user who created the record.</summary>
        Public Property CreatedBy As String
        ''' <summary>Display name of the user who last changed the record.</summary>
        Public Property LastModifiedBy As String
    End Class
End Namespace
