Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Search Filter record, as the view models read it.
    ''' </summary>
    Public Class VendorSearchFilter
        Public Property Probationable As String
        Public Property StartRow As Integer
        Public Property RecordsPerPage As Integer
        Public Property SortFields As String
    End Class
End Namespace
