Namespace Tormevo.Model
    ''' <summary>
    ''' Sanction Filter record, as the view models read it.
    ''' </summary>
    Public Class SanctionFilter
        Public Property SanctionType As Sanction.SanctionType
        Public Property VendorName As String
        Public Property FirstName As String
        Public Property LastName As String
        ''' <summary>True lists every sanction; False only those with a balance still due.</summary>
        Public Property ViewAll As Boolean
        Public Property CaseNumber As String
    End Class
End Namespace
