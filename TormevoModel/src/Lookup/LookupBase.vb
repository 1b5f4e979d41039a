Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' A row of a code table: the fields every lookup wrapper in the view models reads.
    ''' </summary>
    Public Class LookupBase
        Inherits Tormevo.Model.ModelBase
        ' ID and the created/modified fields come from ModelBase (a code table row is a record too).
        Public Property Name As String
        Public Property DisplayOrder As Integer
        Public Property IsActive As Boolean
    End Class
End Namespace
