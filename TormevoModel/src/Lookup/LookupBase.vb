Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' A row of a code table: the fields every lookup wrapper in the view models reads.
    ''' </summary>
    Public Class LookupBase
        Public Property ID As Integer
        Public Property Name As String
        Public Property DisplayOrder As Integer
        Public Property IsActive As Boolean
        Public Property CreatedDate As Date
        Public Property CreatedByAppUserID As Integer
        Public Property LastModifiedDate As Date
        Public Property LastModifiedByAppUserID As Integer
    End Class
End Namespace
