Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Filter record, as the view models read it.
    ''' </summary>
    Public Class SanctionFilter
        Public Property SanctionType As Sanction.SanctionType
        Public Property VendorName As String
        Public Property FirstName As String
        Public Property LastName As String
    End Class
End Namespace
